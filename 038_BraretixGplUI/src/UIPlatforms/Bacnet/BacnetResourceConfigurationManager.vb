' Supplies the BACnet behaviour of the resource configuration manager. It picks an editor control
' for each BACnet resource type, decides which resources the user may add, and checks that light
' and sunblind modules have distinct addresses. It also adds a Learn action for modules. Learn
' runs through OnLearnLightAndSunblindModules, which asks for confirmation when modules already
' exist. It then deletes every module, creates new ones from the extensions the platform reports
' as available, and raises OnLearnFinished.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Projects
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms.Common

Namespace UIPlatforms.Bacnet
Public Class BacnetResourceConfigurationManager
   Inherits ResourceConfiguratorManager

#Region "Constructors"

   ''' <summary>
   ''' Build a new Configuration Manager
   ''' </summary>
   Public Sub New(application As GplApplication)
      MyBase.New(application)
   End Sub

#End Region

#Region "Public Methods"

   ''' <inheritdoc/>
   Public Overrides Function GetResourceControl(resource As ResourceUsageInfo) As Control
      Dim res As Control

      ' Select Case True compares the exact runtime type with Is, so a subclass of one of these
      ' types falls to Case Else. Only the module input configurator also receives the
      ' application.
      Select Case True
         Case resource.GetType Is GetType(BacnetLightAndSunblindModuleResource)
            res = New LightAndSunblindModuleConfigurator With {.Resource = resource, .Dock = DockStyle.Fill}

         Case resource.GetType Is GetType(BacnetLightAndSunblindModuleInputResource)
            res = New LightAndSunblindModuleInputConfigurator With {.Application = Me.Application, .Resource = resource, .Dock = DockStyle.Fill}

         Case resource.GetType Is GetType(BacnetLightOutputResource)
            res = New LightOutputConfigurator With {.Resource = resource, .Dock = DockStyle.Fill}

         Case resource.GetType Is GetType(BacnetSunblindOutputResource)
            res = New SunblindOutputConfigurator With {.Resource = resource, .Dock = DockStyle.Fill}

         Case Else
            ' Nothing means no BACnet configurator exists here for this resource type.
            res = Nothing

      End Select

      Return res
   End Function

   ''' <inheritdoc/>
   Public Overrides Sub RegisterSpecialGroupActions(resourceActions As Common.ResourceActionCollection, configurableType As Type)
      ' The base class registers its actions before the Learn action is considered.
      MyBase.RegisterSpecialGroupActions(resourceActions, configurableType)

      ' Only the module type gets Learn. Its handler compares the object it receives with this
      ' same type before doing anything.
      If configurableType Is GetType(BacnetLightAndSunblindModuleResource) Then
         Dim action As New Model.ObjectActionInfo("Learn", GplApplication.GetApplicationImage("LearnLightSunblindModules"), AddressOf OnLearnLightAndSunblindModules, String.Empty, 0)
         resourceActions.RegisterAction(action)
      End If
   End Sub


   ''' <inheritdoc/>
   Public Overrides Function IsResourceAddedEligible(resource As ResourceUsageInfo) As Boolean
      ' Object-level outputs, module inputs and state texts return False. Every other resource
      ' type returns True.
      Return Not TypeOf (resource) Is BacnetLightOutputObjectResource AndAlso _
         Not TypeOf (resource) Is BacnetSunblindOutputRotationObjectResource AndAlso _
         Not TypeOf (resource) Is BacnetSunblindOutputTranslationObjectResource AndAlso _
         Not TypeOf (resource) Is BacnetLightAndSunblindModuleInputObjectResource AndAlso _
         Not TypeOf (resource) Is StateTextResource
   End Function


   ''' <summary>
   ''' Validate the configuration. This methods checks that no address is used by 2 resources
   ''' </summary>
   Public Overrides Function ValidationConfiguration() As Boolean

      Dim addresses As New List(Of Integer)
      Dim modules As List(Of ResourceUsageInfo) = Application.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetLightAndSunblindModuleResource), True)
      For Each module_info As BacnetLightAndSunblindModuleResource In modules
         ' Modules in DeletedResources are skipped, so they never count toward a clash. Example:
         ' numbers 1, 2, 1 fail at the third module with an error message, but if that third
         ' module is in DeletedResources, validation returns True.
         If Not DeletedResources.Contains(module_info) Then
            ' The same CInt conversion is used for both the check and the stored value, so numbers
            ' are compared as integers.
            If addresses.Contains(CInt(module_info.Number.Value)) Then
               MessageBox.Show("More than one light and sunblind module shares the same address.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
               Return False
            Else
               addresses.Add(CInt(module_info.Number.Value))
            End If
         End If
      Next

      Return True
   End Function

#End Region

#Region "Primary Events"

   ''' <summary>
   ''' Handle the popup menu action
   ''' </summary>
   Private Sub OnLearnLightAndSunblindModules(action As Model.ObjectActionInfo, obj As Object)
      If obj.Equals(GetType(BacnetLightAndSunblindModuleResource)) Then
         '1. Display warning message to user -- will delete all modules
         Dim accepted As Boolean = True
         ' The question only appears when modules already exist; with none, accepted stays True
         ' and learning starts at once. The default button is No, so pressing Enter cancels.
         If Application.ProjectManager.Project.ResourceManager.GetResources(obj, True).Count > 0 Then
            accepted = MessageBox.Show("The learn action will cause any existing modules to be deleted." + System.Environment.NewLine +
                                       "Do you want to continue?",
                                       ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo,
                                       MessageBoxIcon.Question,
                                       MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes
         End If


         ' OnLearnFinished is raised only after learning has run, and only if the user accepted.
         If accepted Then
            LearnLightAndSunblindModules()
            OnLearnFinished(EventArgs.Empty)
         End If

      End If
   End Sub

#End Region

#Region "private Methods"

   ''' <summary>
   ''' Learn the modules. Delete all modules first
   ''' </summary>
   Private Sub LearnLightAndSunblindModules()
      ' The default cursor is restored in Finally even if deleting or learning throws.
      Cursor.Current = Cursors.WaitCursor
      Try
         'Delete all existing modules
         Dim existing_modules As List(Of ResourceUsageInfo) = Application.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetLightAndSunblindModuleResource), True)
         ' Every existing module is deleted before learning, so the learned modules replace them
         ' rather than adding to them.
         For Each module_info As ResourceUsageInfo In existing_modules
            module_info.Delete()
         Next

         'Learn the modules
         Dim module_infos As List(Of Model.Platforms.Common.DeviceExtensionInfo) = New Model.Platforms.Bacnet.BacnetDeviceExtensionInfoManager(CType(Application.DevicePlatform, Model.Platforms.Bacnet.BacnetPlatform)).GetDeviceExtensionInfo(Model.Platforms.Common.DeviceExtensionType.LightAndSunblind)
         For Each ext_info As Model.Platforms.Common.DeviceExtensionInfo In module_infos
            ' Unavailable extensions are skipped. Each available one becomes a new module whose
            ' identifier is the device type and whose number is the extension's index, which is
            ' the address ValidationConfiguration checks.
            If ext_info.IsDeviceAvailable Then
               Dim res As BacnetLightAndSunblindModuleResource = CreateResource(GetType(BacnetLightAndSunblindModuleResource))
               res.ModuleIdentifier.Value = ext_info.DeviceType
               res.Number.Value = ext_info.Index
            End If
         Next
      Finally
         Cursor.Current = Cursors.Default
      End Try
   End Sub

#End Region

End Class
End Namespace
