' While the tree displayer form is open, it listens for resources added to the project and starts
' device configuration for new BACnet object, multi-sensor and light-and-sunblind module
' resources. The handler is attached after the base Shown logic runs and detached before the base
' FormClosed logic runs. Resources added while a config file is loading are skipped. So are four
' input and output object types.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms.Common

Namespace UIPlatforms.Bacnet
Public Class BacnetObjectTreeDisplayer
    Inherits CommonObjectTreeDisplayer
    Protected Overrides Sub ObjectTreeDisplayer_Shown(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.ObjectTreeDisplayer_Shown(sender, e)

        ' CType throws InvalidCastException if TreeManager is not a
        ' BacnetResourceConfigurationTreeManager.
        AddHandler CType(TreeManager, BacnetResourceConfigurationTreeManager).Application.ProjectManager.Project.ResourceManager.ResourceAdded, AddressOf OnResourceAdded
    End Sub
    Protected Overrides Sub ObjectTreeDisplayer_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        ' The handler must be the same one added in Shown so the resource manager drops its
        ' reference to this form.
        RemoveHandler CType(TreeManager, BacnetResourceConfigurationTreeManager).Application.ProjectManager.Project.ResourceManager.ResourceAdded, AddressOf OnResourceAdded

        MyBase.ObjectTreeDisplayer_FormClosed(sender, e)
    End Sub
    Private Sub OnResourceAdded(ByVal sender As Object, ByVal e As ResourceEventArgs)
        ' The filter runs first, so the four excluded types never reach the Select below.
        If e.Context = ResourceEventContext.ConfigFileLoading OrElse IsFilteredObjectResource(e.Resource) Then Return

        ' Only the first matching TypeOf branch runs, and resources of any other type are ignored.
        Select Case True
            Case TypeOf e.Resource Is BacnetObjectResource
                With CType(e.Resource, BacnetObjectResource)
                    ' The call is not awaited, so the handler returns before configuration
                    ' finishes.
                    .ConfigureDeviceAsync(e.Resource.DevicePlatform)
                End With
            Case TypeOf e.Resource Is BacnetMultiSensorResource
                With CType(e.Resource, BacnetMultiSensorResource)
                    .ConfigureDeviceAsync(e.Resource.DevicePlatform)
                End With
            Case TypeOf e.Resource Is BacnetLightAndSunblindModuleResource
                With CType(e.Resource, BacnetLightAndSunblindModuleResource)
                    .ConfigureDeviceAsync(e.Resource.DevicePlatform)
                End With
        End Select
    End Sub
    ''' <summary>
    ''' Returns True only for the four listed types; any other resource yields False.
    ''' </summary>
    Private Function IsFilteredObjectResource(ByVal resource As ResourceUsageInfo) As Boolean
        Select Case True
            Case TypeOf resource Is BacnetLightAndSunblindModuleInputObjectResource,
                 TypeOf resource Is BacnetLightOutputObjectResource,
                 TypeOf resource Is BacnetSunblindOutputRotationObjectResource,
                 TypeOf resource Is BacnetSunblindOutputTranslationObjectResource
                Return True
            Case Else
                Return False
        End Select
    End Function
End Class
End Namespace
