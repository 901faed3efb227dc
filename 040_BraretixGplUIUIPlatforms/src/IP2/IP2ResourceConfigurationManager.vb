' Builds the IP2 resource tree and wires import-from-device actions and delete warnings onto its
' nodes. Importable resource types are registered with a lazily created ImportHelper before the
' base tree initialization runs, so the later per-object check in OnObjectAdded can find them.
' Each node added to the tree passes through SetupImportFromDeviceActionIfApplicable, which
' attaches a remote-object import action to the remote device and network value groups, or a
' generic import action to any resource group whose resolved type is importable. Deleting network
' policies that network values still use asks the user to confirm first.
' ResourceImportSelectionForm supplies the number, name and description columns and the title for
' the default import dialog.
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Import
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.Runtime

Namespace IP2

Partial Public Class IP2ResourceConfigurationManager
   Inherits Braretix.Gpl.UI.UIPlatforms.IP.IPResourceConfigurationManager
   '---------------------------------------------------------------------------
   Private Const ImportFromDeviceActionText As String = "Import From Device..."
   ''' <summary>
   ''' Action keys are used both to create the actions and to look them up, so an existing action is
   ''' found and not added twice.
   ''' </summary>
   Private Const ImportFromDeviceActionKey As String = "ImportFromDevice"
   '
   Private Const ImportRemoteObjectActionText As String = "Import Remote Objects From Device..."
   ''' <summary>
   ''' Key of the remote-object import action shown on the remote device and network value groups.
   ''' </summary>
   Private Const ImportRemoteObjectActionKey As String = "ImportRemoteObjectFromDevice"
   '
   Private m_ImportHelper As ImportHelper
   '---------------------------------------------------------------------------
   Public ReadOnly Property ImportHelper As ImportHelper
      Get
         ' Created on first access and then kept, so registrations made during tree initialization
         ' are seen by the later importability checks and by the import dialogs.
         If m_ImportHelper Is Nothing Then
            m_ImportHelper = New ImportHelper(Me.Application)
         End If
         '
         Return m_ImportHelper
      End Get
   End Property

   '---------------------------------------------------------------------------
   Public Sub New(application As GplApplication)
      MyBase.New(application)
   End Sub
   '
   Protected Overrides Sub InitializeResourceTree()
      ' Registration must come before the base tree build: if nodes are added while the tree is
      ' built, OnObjectAdded asks ImportHelper.IsImportableObjectType, which returns false for any
      ' type not yet registered.
      RegisterImportableObjectTypes()
      MyBase.InitializeResourceTree()
   End Sub
   '
   Protected Overrides Sub RegisterTreeInitializationMethods()
      ' Each registered method receives the tree list and appends its own top-level groups to it.
      RegisterTreeInitializationMethod(AddressOf InitializeTreeObjectValues)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeIOs)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeLightAndSunblind)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeNetworkObjects)
      RegisterTreeInitializationMethod(AddressOf InitializeTreePidLoops)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeTimers)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeScheduleAndCalendars)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeVAV)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeLCD)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeControlVariables)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeComSensors)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeTrendLogs)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeNotificationClasses)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeMultiSensors)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeModbus)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeSubnetExtensions)
      RegisterTreeInitializationMethod(AddressOf InitializeTreeConfigurationVariables)
      RegisterTreeInitializationMethod(AddressOf InitializeInternalSensors)
   End Sub

   '---------------------------------------------------------------------------
   Protected Overrides Sub InitializeTreeNetworkObjects(tree As IList(Of IDisplayableObject))
      ' Builds one "Network Objects" group holding three child groups: policies, network values
      ' and remote devices.
      Dim networkObjectsGroup As DisplayableObjectGroup
      Dim policiesGroup As IPDisplayableResourceGroup
      Dim valuesGroup As BacnetIPDisplayableNetworkValueResourceGroup
      Dim remoteDevicesGroup As BacnetIPDisplayableRemoteDeviceResourceGroup
      '
      Dim resourceManger As ResourceManager = Me.Application.ProjectManager.Project.ResourceManager
      networkObjectsGroup = New DisplayableObjectGroup(Me, "Network Objects")
      tree.Add(networkObjectsGroup)

      policiesGroup = New IPDisplayableResourceGroup(Me, "Policies", GetType(IP2BacnetNetworkPolicyResource), resourceManger)
      ' The returned resource is discarded; the call is made for its effect on the resource
      ' manager.
      IP2BacnetNetworkPolicyResource.GetOrCreateFirstNetworkPolicyResource(resourceManger)
      '
      valuesGroup = New BacnetIPDisplayableNetworkValueResourceGroup(Me, "Values", GetType(IP2BacnetNetworkValueResource), resourceManger)
      ' The values group and the devices group share the OnDiscoverRemoteObjects handler but use
      ' different action keys.
      valuesGroup.Actions.Add(New DisplayableObjectAction("DiscoverDynamicRemoteObjects", "Discover Remote Objects...", GplApplication.GetApplicationImage("Zoom"), AddressOf OnDiscoverRemoteObjects))
      '
      remoteDevicesGroup = New BacnetIPDisplayableRemoteDeviceResourceGroup(Me, "Devices", GetType(IP2BacnetRemoteDeviceResource), resourceManger)
      remoteDevicesGroup.Actions.Add(New DisplayableObjectAction("DiscoverStaticRemoteObjects", "Discover Remote Objects...", GplApplication.GetApplicationImage("Zoom"), AddressOf OnDiscoverRemoteObjects))
      '
      networkObjectsGroup.DisplayableObjects.Add(policiesGroup)
      networkObjectsGroup.DisplayableObjects.Add(valuesGroup)
      networkObjectsGroup.DisplayableObjects.Add(remoteDevicesGroup)
   End Sub

   '---------------------------------------------------------------------------
   Protected Overridable Sub InitializeTreeControlVariables(tree As IList(Of IDisplayableObject))
      Dim controlVariable As IPDisplayableResourceGroup
      ' The group lists control numeric variable resources from the project's resource manager.
      controlVariable = New IPDisplayableResourceGroup(Me, "Control Variables", GetType(IP2ControlNumericVariableResource), Me.Application.ProjectManager.Project.ResourceManager)
      '
      tree.Add(controlVariable)
   End Sub
   '
   Protected Overridable Sub InitializeInternalSensors(tree As IList(Of IDisplayableObject))
      Dim supportedDefinitions As List(Of IIP2InternalSensorDefinitionInfo)
      ' TryCast yields Nothing when the device platform is not an IP2Platform, and that Nothing is
      ' what gets passed on.
      supportedDefinitions = IP2InternalSensorsManager.GetSupportedDefintitions(TryCast(Me.Application.DevicePlatform, Braretix.Gpl.Model.Platforms.IP2.IP2Platform))
      ' With a null list, ?.Count gives Nothing, the comparison gives Nothing and the If treats it
      ' as False. The group is therefore shown only for two or more definitions: 2 adds it, while
      ' 1, 0 or Nothing skip it.
      If supportedDefinitions?.Count > 1 Then
         Dim rootGroup As IPDisplayableResourceGroup
         rootGroup = New IPDisplayableResourceGroup(Me, "Internal Sensors", GetType(IP2InternalSensorsResource), Me.Application.ProjectManager.Project.ResourceManager)
         ' The internal sensors group is view-only: adding, adding several and renumbering are all
         ' disabled.
         rootGroup.SupportsAdd = False
         rootGroup.SupportsAddMultiple = False
         rootGroup.SupportsRenumber = False
         tree.Add(rootGroup)
      End If
   End Sub

#Region " Framework Overrides "
   '---------------------------------------------------------------------------
   Protected Overrides Sub OnObjectAdded(e As DisplayableObjectEventArgs)
      MyBase.OnObjectAdded(e)
      ' Every added object is offered the import action; the Boolean result is not needed here.
      SetupImportFromDeviceActionIfApplicable(e.Object)
   End Sub

#End Region

#Region " DisplayableObjects UI Setup "
   Protected Overrides Sub RegisterDisplayableObjectSetupMethods()
      ' The base registrations come first; the network policy setup is then added on top of them.
      MyBase.RegisterDisplayableObjectSetupMethods()
      '
      RegisterDisplayableObjectSetupMethod(GetType(IP2BacnetNetworkPolicyResource), AddressOf SetupNetworkPolicyObject)
   End Sub
   '
   Protected Overrides Sub SetupNotificationClassObject(displayableResource As DisplayableResource)
      ' Notification classes can be removed, but their format cannot be changed.
      displayableResource.SupportsRemove = True
      displayableResource.SupportsChangeFormat = False
      '
      If displayableResource.SupportsSubObjects Then
         Dim recipientsGroup As DisplayablePropertyContainerCollectionGroup(Of Braretix.Gpl.Model.Configuration.IP.BacnetIPNotificationRecipient)
         ' The assignment converts Resource to the notification class type at run time, so the
         ' resource must be that type or the conversion throws.
         Dim notificationClassResource As Braretix.Gpl.Model.Configuration.IP.BacnetIPNotificationClassResource = displayableResource.Resource
         ' Recipients are shown as a sub-group bound to the live Recipients collection value.
         recipientsGroup = New DisplayablePropertyContainerCollectionGroup(Of Braretix.Gpl.Model.Configuration.IP.BacnetIPNotificationRecipient)(displayableResource, "Recipients", notificationClassResource.Recipients.Value)
         displayableResource.DisplayableObjects.Add(recipientsGroup)
      End If
   End Sub
   '
   Protected Overridable Sub SetupNetworkPolicyObject(displayableResource As DisplayableResource)
      Dim networkPolicy As IP2BacnetNetworkPolicyResource = displayableResource.Resource
      ' Policies are removable; OnActionInvoking asks for confirmation when a policy being deleted
      ' is still used by a network value.
      displayableResource.SupportsRemove = True
      '
   End Sub
#End Region

#Region " Dynamic UI "
   Public Overrides Sub RegisterDynamicUICustomizationHandlers(dynamicUIControl As PropertyContainerDynamicUI)
      MyBase.RegisterDynamicUICustomizationHandlers(dynamicUIControl)
      '
      dynamicUIControl.UICustomizationHandlers.Add(New Braretix.Gpl.UI.UIPlatforms.IP.IP2DynamicUIObjectPropertyContainerIdentityKeyValidationCustomizationHandler(dynamicUIControl))
      dynamicUIControl.UICustomizationHandlers.Add(New IP2DynamicUINetworkPolicyAddAndConfigureCustomizationHandler(dynamicUIControl))
      dynamicUIControl.UICustomizationHandlers.Add(New IP2DynamicUILightAndSunblindDaliControlGearCustomizationHandler(dynamicUIControl))
      dynamicUIControl.UICustomizationHandlers.Add(New Braretix.Gpl.UI.UIPlatforms.IP.IP2DynamicUINetworkValueTargetValidationCustomizationHandler(dynamicUIControl))
      dynamicUIControl.UICustomizationHandlers.Add(New Braretix.Gpl.UI.UIPlatforms.IP.IP2DynamicUINetworkValuePropertyIDValidationCustomizationHandler(dynamicUIControl))
      '
      dynamicUIControl.UICustomizationHandlers.Add(New Braretix.Gpl.UI.UIPlatforms.IP.IP2DynamicUINetworkValuePolicyValidationCustomizationHandler(dynamicUIControl))

      ' Finds the first network value handler already in the collection, including one added by
      ' the base class. When none is present, both rebuild flags stay untouched.
      Dim networkValueCustomizationHandler As Braretix.Gpl.UI.UIPlatforms.IP.IPDynamicUINetworkValueCustomizationHandler = dynamicUIControl.UICustomizationHandlers.OfType(Of Braretix.Gpl.UI.UIPlatforms.IP.IPDynamicUINetworkValueCustomizationHandler).FirstOrDefault
      If networkValueCustomizationHandler IsNot Nothing Then
         networkValueCustomizationHandler.RebuildUIOnOperationChange = False
         networkValueCustomizationHandler.RebuildUIOnTargetObjectTypeChange = False
      End If

   End Sub
   '
   Protected Overrides Sub RegisterModbusDynamicUICustomizationHandlers(dynamicUIControl As PropertyContainerDynamicUI)
      ' No Modbus for IP2 Yet
   End Sub
#End Region   '

#Region " Actions "
   '---------------------------------------------------------------------------
   Protected Overrides Sub OnActionInvoking(e As ActionInvokingEventArgs)
      ' The base runs first and may cancel; the policy check then applies only to a non-cancelled
      ' "Delete" action.
      MyBase.OnActionInvoking(e)
      '
      If Not e.Cancel AndAlso e.Action.Key.Equals("Delete") Then
         Dim netPolicyResourcesBeingDeleted As New List(Of IP2BacnetNetworkPolicyResource)()
         ' Collects the policy resources affected by deleting e.Object into the list.
         FillIP2NetworkPolicyResources(e.Object, netPolicyResourcesBeingDeleted)
         '
         If netPolicyResourcesBeingDeleted.Count Then
            Dim networkValuesUsingNetworkPolicies As New List(Of IP2BacnetNetworkValueResource)()
            Dim networkPoliciesUsedByNetworkValues As New List(Of IP2BacnetNetworkPolicyResource)
            '
            For Each netPolicy As IP2BacnetNetworkPolicyResource In netPolicyResourcesBeingDeleted
               ' Only "Uses" relations coming from network values count. Both lists skip
               ' duplicates, so a value using two deleted policies is listed once, and a policy
               ' used by three values is listed once.
               For Each relation As ResourceRelationship In Me.Application.ProjectManager.Project.ResourceManager.GetRelationsAsTarget(netPolicy)
                  If relation.Type = ResourceRelationshipType.Uses AndAlso TypeOf relation.FromResource Is IP2BacnetNetworkValueResource Then
                     Dim networkValue As IP2BacnetNetworkValueResource = relation.FromResource
                     If Not networkValuesUsingNetworkPolicies.Contains(networkValue) Then
                        networkValuesUsingNetworkPolicies.Add(networkValue)
                     End If
                     '
                     If Not networkPoliciesUsedByNetworkValues.Contains(netPolicy) Then
                        networkPoliciesUsedByNetworkValues.Add(netPolicy)
                     End If
                  End If
               Next
            Next
            '
            If networkValuesUsingNetworkPolicies.Count Then
               Dim multipleNetworkPoliciesPluralModifier As String
               Dim multipleNetworkPoliciesNameModifier As String
               Dim firstResourceName As String
               Dim ellipsis As String
               '
               Dim isAreModifier As String
               Dim firstNetworkValueName As String
               Dim firstNetworkValueNameEllipsis As String
               '
               Dim objectsPluralModifier As String
               '
               multipleNetworkPoliciesPluralModifier = $"{If(networkPoliciesUsedByNetworkValues.Count > 1, "Some", "The")}"
               multipleNetworkPoliciesNameModifier = $"{If(networkPoliciesUsedByNetworkValues.Count > 1, "s", "")}"
               firstResourceName = $"{networkPoliciesUsedByNetworkValues(0).Name}"
               ellipsis = $"{If(networkPoliciesUsedByNetworkValues.Count > 1, "...", "")}"
               '
               isAreModifier = $"{If(networkPoliciesUsedByNetworkValues.Count > 1, "are", "is")}"
               firstNetworkValueName = $"{networkValuesUsingNetworkPolicies(0).Name}"
               firstNetworkValueNameEllipsis = $"{If(networkValuesUsingNetworkPolicies.Count > 1, "...", "")}"
               '
               objectsPluralModifier = $"{If(netPolicyResourcesBeingDeleted.Count > 1, "s", "")}"
               '
               If DialogResult.Cancel = MessageBox.Show($"{multipleNetworkPoliciesPluralModifier} object{multipleNetworkPoliciesNameModifier} '{firstResourceName}'{ellipsis} {isAreModifier} referenced by '{firstNetworkValueName}'{firstNetworkValueNameEllipsis}:{Environment.NewLine}{Environment.NewLine}" &
                                                        $"     Click 'OK' to delete the object{objectsPluralModifier};{Environment.NewLine}{Environment.NewLine}" &
                                                        $"     Click 'Cancel' to cancel the delete.", ApplicationInformation.ApplicationName, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) Then
                  ' Only Cancel stops the delete; OK leaves e.Cancel as it was, so the delete goes
                  ' ahead.
                  e.Cancel = True
               End If
            End If
         End If
      End If
   End Sub
#End Region

#Region " Import "
   '---------------------------------------------------------------------------
   Private Sub RegisterImportableObjectTypes()
      ' Generic resource types are registered first. The network value type is then registered
      ' twice, once for each import context, and both use the same selection form.
      RegisterImportableResourceTypes()
      Me.ImportHelper.RegisterImportableObjectType(GetType(IP2BacnetNetworkValueResource), "RemoteObject", GetType(IP2NetworkValueRemoteObjectImportSelectionForm))
      Me.ImportHelper.RegisterImportableObjectType(GetType(IP2BacnetNetworkValueResource), "DeviceRemoteObject", GetType(IP2NetworkValueRemoteObjectImportSelectionForm))
   End Sub
   '
   Private Sub RegisterImportableResourceTypes()
      ' Every resource type of the device platform is checked, whether or not it appears in the
      ' tree.
      For Each resourceType As Type In Me.Application.DevicePlatform.GetAllResourceTypes()
         ' We need to verify that this is a top level resource, this currently means that the
         ' default import form is used.
         If Global.Braretix.Gpl.Model.Configuration.Import.ImportHandler.HasImportHandler(resourceType) AndAlso Not Global.Braretix.Gpl.Model.Configuration.Import.ImportHandler.HasImportContexts(resourceType) Then
            Me.ImportHelper.RegisterImportableObjectType(resourceType, GetType(ResourceImportSelectionForm))
         End If
      Next
   End Sub
   '
   Private Function SetupImportFromDeviceActionIfApplicable(obj As DisplayableObject) As Boolean
      ' Select Case True takes the first case that evaluates to True. The second case calls a
      ' function that may add an action while it is being evaluated.
      Select Case True
         Case TypeOf obj Is BacnetIPDisplayableRemoteDeviceResourceGroup, TypeOf obj Is BacnetIPDisplayableNetworkValueResourceGroup
            ' An existing action still counts as set up, so the result is True whether the action
            ' was just added or was already there.
            If obj.Actions.GetActionByKey(ImportRemoteObjectActionKey) IsNot Nothing Then
               Return True
            Else
               obj.Actions.Add(New DisplayableObjectAction(ImportRemoteObjectActionKey, ImportRemoteObjectActionText, GplApplication.GetApplicationImage("Open"), AddressOf OnImportRemoteObjectFromDevice) With {.BeginGroup = True})
               Return True
            End If


         ' This case is evaluated only for objects that are not remote device or network value
         ' groups, so those groups never also receive the generic import action.
         Case SetupResourceImportFromDeviceActionIfApplicable(obj)
            Return True

      End Select
      '
      ' Nothing was setup
      '
      Return False
   End Function
   '
   Private Function SetupResourceImportFromDeviceActionIfApplicable(obj As DisplayableObject) As Boolean
      ' Only resource groups carry a resource type; any other object leaves it Nothing and gets no
      ' action.
      Dim resourceType As Type = Nothing
      '
      If TypeOf obj Is DisplayableResourceGroup Then
         resourceType = CType(obj, Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResourceGroup).ResourceType
      End If

      If resourceType Is Nothing Then
         Return False
      Else
         ' The type is resolved through the platform's surrogate resolver before the importability
         ' lookup, so the check is made against the resolved type.
         resourceType = Me.Application.DevicePlatform.InheritedTypesSurrogateResolver.Resolve(resourceType)

         If Me.ImportHelper.IsImportableObjectType(resourceType) Then
            ' The action is added once per object; later calls find it by key and leave it alone.
            If obj.Actions.GetActionByKey(ImportFromDeviceActionKey) Is Nothing Then
               obj.Actions.Add(New DisplayableObjectAction(ImportFromDeviceActionKey, ImportFromDeviceActionText, GplApplication.GetApplicationImage("Open"), AddressOf OnImportResourceFromDevice) With {.BeginGroup = True})
            End If
            Return True
         Else
            Return False
         End If
      End If
   End Function
   '
   Private Sub OnImportResourceFromDevice(action As DisplayableObjectAction, obj As IDisplayableObject)
      ' Same resolution as in SetupResourceImportFromDeviceActionIfApplicable, so the dialog opens
      ' for the type whose importability earned the action.
      Dim resourceType As Type = Nothing
      '
      If TypeOf obj Is DisplayableResourceGroup Then
         resourceType = CType(obj, DisplayableResourceGroup).ResourceType
      End If
      '
      If resourceType IsNot Nothing Then
         resourceType = Me.Application.DevicePlatform.InheritedTypesSurrogateResolver.Resolve(resourceType)
         ' The import dialog is shown for the resolved type, with the resources tree displayer
         ' passed along.
         Me.ImportHelper.ShowImportDialog(resourceType, Me.Application.UIPlatform.ResourcesTreeDisplayer)
      End If
   End Sub
   '
   Private Sub OnImportRemoteObjectFromDevice(action As DisplayableObjectAction, obj As IDisplayableObject)
      Dim importContext As String = Nothing

      ' Maps the group class to one of the two context names registered in
      ' RegisterImportableObjectTypes.
      Select Case True
         Case TypeOf obj Is BacnetIPDisplayableRemoteDeviceResourceGroup
            importContext = "DeviceRemoteObject"

         Case TypeOf obj Is BacnetIPDisplayableNetworkValueResourceGroup
            importContext = "RemoteObject"

         Case Else

      End Select

      ' Any other object leaves the context empty, and the handler throws instead of opening a
      ' dialog without a context.
      If String.IsNullOrEmpty(importContext) Then
         Throw New InvalidOperationException("The import context could not be determined.")
      End If
      '
      Me.ImportHelper.ShowImportDialog(GetType(IP2BacnetNetworkValueResource), importContext, Me.Application.UIPlatform.ResourcesTreeDisplayer)
   End Sub
#End Region

End Class
   '
   '---------------------------------------------------------------------------
   Public Class ResourceImportSelectionForm
      Inherits ImportSelectionForm
      '---------------------------------------------------------------------------
      Protected Const NumberColumnKey As String = "mumber"
      ''' <summary>
      ''' Column keys identify the column definitions created in SetupResourceColumns.
      ''' </summary>
      Protected Const NameColumnKey As String = "name"
      Protected Const DescriptionColumnKey As String = "desc"
      '---------------------------------------------------------------------------
      Public Sub New()
         MyBase.New()
      End Sub
      '
      Protected Overrides Sub InternalInitializeColumns()
         ' The base drives column setup and calls SetupResourceColumns back with the collection to
         ' fill.
         MyBase.PerformImportColumnsInitialization(AddressOf SetupResourceColumns)
      End Sub
      '
      Protected Overridable Sub SetupResourceColumns(columnDefinitions As ObjectSelectionColumnDefinitionCollection)
         ' The number column is added only when the import info type implements
         ' INumberBasedIdentification; name and description columns are always added.
         If GetType(Global.Braretix.Shared.Identity.INumberBasedIdentification).IsAssignableFrom(MyBase.ImportHandler.ImportInfoType) Then
            Dim numberColumnDefinition As New ObjectSelectionColumnDefinition(NumberColumnKey) With {.Text = "Number", .PreferedWidth = 150, .SortComparer = New Global.Braretix.Shared.Tools.NumericTextComparer()}
            ' The number text comes from a callback run for each import info, not from a member
            ' binding.
            numberColumnDefinition.BindingInfos.Add(New ObjectSelectionColumnCallbackBindingInfo(MyBase.ImportHandler.ImportInfoType, Function(info) GetResourceDisplayableNumber(info)))
            columnDefinitions.Add(numberColumnDefinition)
         End If
         '
         Dim nameColumnDefinition As New ObjectSelectionColumnDefinition(NameColumnKey) With {.Text = "Name", .PreferedWidth = 150, .SortComparer = New Global.Braretix.Shared.Tools.NumericTextComparer()}
         ' Name and description are bound by member name on the import info type.
         nameColumnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(MyBase.ImportHandler.ImportInfoType, NameOf(Global.Braretix.Shared.Identity.ISimpleIdentification.Name)))
         columnDefinitions.Add(nameColumnDefinition)
         '
         Dim descriptionColumnDefinition As New ObjectSelectionColumnDefinition(DescriptionColumnKey) With {.Text = "Description", .PreferedWidth = 150}
         descriptionColumnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(MyBase.ImportHandler.ImportInfoType, NameOf(IResourceImportInfo.Description)))
         columnDefinitions.Add(descriptionColumnDefinition)
      End Sub
      '
      Private Function GetResourceDisplayableNumber(res As ResourceImportInfo) As String
         ' Example: an info with Number 5, for a type whose display name is "Timer", shows "Timer
         ' 5". An info that is not number-based shows "N/A".
         Dim numerableObject As Global.Braretix.Shared.Identity.INumberBasedIdentification = TryCast(res, Global.Braretix.Shared.Identity.INumberBasedIdentification)
         '
         If numerableObject Is Nothing Then
            Return "N/A"
         Else
            Dim resourceName As String = Global.Braretix.Gpl.Model.Configuration.ResourceManager.GetResourceDisplayName(MyBase.ImportHandler.ImportedObjectType)
            Return $"{resourceName} {numerableObject.Number}"
         End If
      End Function
      '
      Protected Overrides Sub Form_OnLoad(sender As Object, e As EventArgs)
         MyBase.Form_OnLoad(sender, e)
         '
         If MyBase.IsFirstLoad Then
            ' The title is set only on the first load, from the display name of the imported
            ' object type.
            Dim resourceTypeName As String = Global.Braretix.Gpl.Model.Configuration.ResourceManager.GetResourceDisplayName(MyBase.ImportHandler.ImportedObjectType)
            '
            Me.Text = $"Import {resourceTypeName} From Device"
         End If
      End Sub

   End Class
   '
End Namespace
