' Supplies the ShortStack platform's resource configuration behaviour on top of
' ResourceConfiguratorManager. GetResourceControl maps each exact resource type to a docked
' configurator control. A "Learn" group action is registered for light and sunblind modules. When
' triggered, it confirms with the user, deletes every existing module resource, and creates one
' resource per available device reported by ShortStackDeviceExtensionInfoManager. Validation
' rejects the configuration when two modules that are not marked deleted share a number. Network
' variable status resources are never eligible to be added.
Imports Braretix.Common
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI.UIPlatforms.ShortStack
Imports Braretix.Gpl.UI.UIPlatforms.ShortStack.Configurators
Imports Braretix.Gpl.UI.UIPlatforms.Common

Namespace UIPlatforms.ShortStack
Partial Public Class ShortStackResourceConfigurationManager
	Inherits ResourceConfiguratorManager

    Public Sub New(ByVal application As GplApplication)
        MyBase.New(application)
    End Sub

    ''' <summary>
    ''' Matching uses exact runtime types, so a subclass of a listed resource falls to Case Else and
    ''' gets Nothing. Only the module configurator is given this manager as its ConfiguratorManager.
    ''' </summary>
    Public Overloads Overrides Function GetResourceControl(ByVal resource As ResourceUsageInfo) As System.Windows.Forms.Control
        Select Case True
            Case resource.GetType() Is GetType(ShortStackLightAndSunblindModuleResource)
                Return New LightAndSunblindModuleConfigurator() With {.Resource = DirectCast(resource, ShortStackLightAndSunblindModuleResource), .ConfiguratorManager = Me, .Dock = System.Windows.Forms.DockStyle.Fill}
            Case resource.GetType() Is GetType(ShortStackLightAndSunblindModuleInputResource)
                Return New LightAndSunblindModuleInputConfigurator() With {.Resource = DirectCast(resource, ShortStackLightAndSunblindModuleInputResource), .Dock = System.Windows.Forms.DockStyle.Fill}

            Case resource.GetType() Is GetType(ShortStackLightOutputResource)
                Return New LightOutputConfigurator() With {.Resource = DirectCast(resource, ShortStackLightOutputResource), .Dock = System.Windows.Forms.DockStyle.Fill}
            Case resource.GetType() Is GetType(ShortStackSunblindOutputResource)
                Return New SunblindOutputConfigurator() With {.Resource = DirectCast(resource, ShortStackSunblindOutputResource), .Dock = System.Windows.Forms.DockStyle.Fill}
            Case Else
                Return Nothing
        End Select
    End Function

    Public Overrides Sub RegisterSpecialGroupActions(ByVal resourceActions As ResourceActionCollection, ByVal configurableType As Type)
        MyBase.RegisterSpecialGroupActions(resourceActions, configurableType)

        ' The Learn action is added only for the module resource type, after the base class has
        ' registered its own actions.
        If (configurableType Is GetType(ShortStackLightAndSunblindModuleResource)) Then
            resourceActions.RegisterAction(New ObjectActionInfo("Learn", GplApplication.GetApplicationImage("LearnLightSunblindModules"), AddressOf OnLearnLightAndSunblindModules, String.Empty, 0))
        End If
    End Sub

    Public Overrides Function IsResourceAddedEligible(ByVal resource As ResourceUsageInfo) As Boolean
        ' Every other resource type stays eligible.
        Return Not (TypeOf resource Is ShortStackNetworkVariableStatusResource)
    End Function

    Public Overrides Function ValidationConfiguration() As Boolean
        ' Each number is converted with CInt, so numbers such as 1.0 and 1.4 both become 1 and are
        ' treated as the same address.
        Dim moduleIndexes As New List(Of Integer)
        Dim lightResources As List(Of ResourceUsageInfo) = Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(ShortStackLightAndSunblindModuleResource), True)
        For Each moduleResource As ShortStackLightAndSunblindModuleResource In lightResources
            ' Modules already marked for deletion are skipped, so deleting one of two clashing
            ' modules lets validation pass.
            If (Not Me.DeletedResources.Contains(moduleResource)) Then
                ' For modules numbered 1, 2, 1, the third one finds 1 in the list, and validation
                ' reports an error and stops.
                If (moduleIndexes.Contains(CInt(moduleResource.Number.Value))) Then
                    MessageBox.Show("More than one light and sunblind module shares the same address.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                Else
                    moduleIndexes.Add(CInt(moduleResource.Number.Value))
                End If
            End If
        Next

        Return True
    End Function
    Private Sub OnLearnLightAndSunblindModules(ByVal action As ObjectActionInfo, ByVal obj As System.Object)
        ' The action's object is compared against the module Type itself, so the handler does
        ' nothing for any other object.
        If (obj.Equals(GetType(ShortStackLightAndSunblindModuleResource))) Then

            Dim proceed As Boolean = True
            ' The user is asked only when modules already exist, and the default button is No, so
            ' pressing Enter cancels.
            If (Me.Application.ProjectManager.Project.ResourceManager.GetResources(obj, True).Count > 0) Then
                proceed = MessageBox.Show("The learn action will cause any existing modules to be deleted." & Environment.NewLine & "Do you want to continue?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes
            End If

            If (proceed) Then
                Me.LearnLightAndSunblindModules()
                ' The learn-finished notification is raised only after learning ran, not when the
                ' user declined.
                Me.OnLearnFinished(EventArgs.Empty)
            End If

        End If
    End Sub

    Private Sub LearnLightAndSunblindModules()
        ' The wait cursor is restored in the Finally block even if deletion or device discovery
        ' throws.
        Cursor.Current = Cursors.WaitCursor

        Try

            ' All existing modules are deleted before discovery, so a failure partway through can
            ' leave fewer modules than before.
            Dim resourcesToDelete As List(Of ResourceUsageInfo) = Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(ShortStackLightAndSunblindModuleResource), True)
            For Each res As ResourceUsageInfo In resourcesToDelete
                res.Delete()
            Next

            Dim shortStackDeviceExtensionInfoManager As New ShortStackDeviceExtensionInfoManager(DirectCast(Me.Application.DevicePlatform, ShortStackPlatform))
            Dim modules As List(Of DeviceExtensionInfo) = shortStackDeviceExtensionInfoManager.GetDeviceExtensionInfo(DeviceExtensionType.LightAndSunblind)
            For Each mod1 As DeviceExtensionInfo In modules
                ' Devices reported as unavailable are skipped and get no resource.
                If (mod1.IsDeviceAvailable) Then
                    Dim shortSTackModuleResource As ShortStackLightAndSunblindModuleResource = DirectCast(CreateResource(GetType(ShortStackLightAndSunblindModuleResource)), ShortStackLightAndSunblindModuleResource)
                    ' The reported device type and index are stored as Double values in the new
                    ' resource's identifier and number.
                    shortSTackModuleResource.ModuleIdentifier.Value = CDbl(mod1.DeviceType)
                    shortSTackModuleResource.Number.Value = CDbl(mod1.Index)
                End If
            Next


        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

End Class
End Namespace
