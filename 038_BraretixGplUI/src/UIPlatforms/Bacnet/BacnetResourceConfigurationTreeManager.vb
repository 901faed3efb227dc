' Builds and runs the BACnet resource configuration tree. The constructor lays out the fixed
' top-level groups and adds the optional ones only when the device platform or its template
' supports them. Every node added to the tree passes through OnObjectAdded. For a group, it
' replaces the add-with-options action. For a resource, it finds a per-type setup method in
' m_SetupMethods, which sets the remove, format and rename flags and adds extra actions.
' GetDisplayControl picks a summary or a property editor wired with customization handlers. Action
' handlers open dialogs, create resources in batches, and ask before deleting notification classes
' that enabled alarms still reference.
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet.Configuration.ViewModel
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet.Configuration
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration
Imports Braretix.Gpl.UI.UIPlatforms
Imports System.Linq
Imports Braretix.Gpl.Model.Configuration.Models
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Plugin
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Tools
Imports System.Windows.Forms
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Gpl.Model.Configuration.Common.Variables
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Network.Win.Runtime

Namespace UIPlatforms.Bacnet
''' <summary>
''' Extension of the generic configuration treeView controller to support the BACnet Resource type.
''' </summary>
''' <remarks></remarks>
Public Class BacnetResourceConfigurationTreeManager
	Inherits DisplayableResourceManager
	Implements IDisplayControlProvider

	''' <summary>
	''' Action key shared by SetupBacnetObjectResource, which adds the create-live-variable action,
	''' and SupportsToCreateLiveVariable, which reports support by searching a node's actions for
	''' this same key.
	''' </summary>
	Private Const CreateLiveVariableActionKey As String = "AddNewLiveVariable"

	''' <summary>
	''' Maps a resource type, base type or interface to the routine that configures its tree node.
	''' RegisterSetupMethods fills it once, and GetSetupMethodForDisplayableObject resolves lookups
	''' through the type hierarchy. The routines take a DisplayableResource and are invoked with
	''' one, although they are stored as Action(Of IDisplayableObject).
	''' </summary>
	Private m_SetupMethods As Dictionary(Of Type, Action(Of IDisplayableObject)) = New Dictionary(Of Type, Action(Of IDisplayableObject))()

#Region "Overrides..."

	Public Overrides ReadOnly Property DisplayName() As String
		Get
			Return "Resources Configuration"
		End Get
	End Property

	''' <summary>
	''' This manager has no image: the getter always returns Nothing and assigned values are
	''' discarded.
	''' </summary>
	Public Overrides Property Image() As Image
		Get
			Return Nothing
		End Get
		Set(ByVal value As Image)
		End Set
	End Property

	Public Sub New(ByVal application As GplApplication)
		MyBase.New(application)

		' The setup map must be filled before any group or resource node is created or added,
		' because OnObjectAdded looks up setup methods as nodes arrive; nodes added earlier would
		' get no per-type configuration.
		RegisterSetupMethods()

		Dim objectValues As DisplayableObjectGroup = New DisplayableObjectGroup(Me, "Object Values")

		' All three value groups share the "Object Values" parent and the project's resource
		' manager. Each lists only resources of the type it is given.
		Dim analogValueGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(objectValues, "Analog Values", GetType(BacnetAnalogValueResource), application.ProjectManager.Project.ResourceManager)
		Dim binaryValueGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(objectValues, "Binary Values", GetType(BacnetBinaryValueResource), application.ProjectManager.Project.ResourceManager)
		Dim multiStateValueGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(objectValues, "Multi State Values", GetType(BacnetMultiStateValueResource), application.ProjectManager.Project.ResourceManager)

		' Hardware outputs and inputs are fixed device slots, so one resource per free index is
		' created up front. The IO groups built next then list every physical point even if the
		' project never configured it.
		Me.CreateResources(Me.Application.ProjectManager.Project.ResourceManager, GetType(BacnetHardwareOutputResource))
		Me.CreateResources(Me.Application.ProjectManager.Project.ResourceManager, GetType(BacnetHardwareInputResource))

		Dim ioResources As DisplayableObjectGroup = New DisplayableObjectGroup(Me, "IO")
		Dim hardwareInputsGroup As BacnetDisplayableResourceGroup
		' This one group lists hardware outputs and also floating output resources, so the
		' floating pairs appear beside the outputs they are built from.
		Dim hopGroup As BacnetDisplayableMultipleTypeResourceGroup = New BacnetDisplayableMultipleTypeResourceGroup(ioResources, "Hardware Outputs", GetType(BacnetHardwareOutputResource), application.ProjectManager.Project.ResourceManager, New Type() {GetType(BacnetFloatingOutputResource)})

		hardwareInputsGroup = New BacnetDisplayableResourceGroup(ioResources, "Hardware Inputs", GetType(BacnetHardwareInputResource), application.ProjectManager.Project.ResourceManager)

		' The order of Add calls sets the order of the top-level nodes in the tree: object values
		' first, then IO, then the optional and fixed groups below.
		Me.DisplayableObjects.Add(objectValues)
		objectValues.DisplayableObjects.AddRange(New IDisplayableObject() {analogValueGroup, binaryValueGroup, multiStateValueGroup})

		Me.DisplayableObjects.Add(ioResources)
		ioResources.DisplayableObjects.AddRange(New IDisplayableObject() {hardwareInputsGroup, hopGroup})

		' The floating-pair action is enabled through OnQueryAddIOModuleFloatingOutputs, so the
		' menu item stays disabled until the platform reports a hardware output free to pair.
		hopGroup.SupportsAdd = True
		hopGroup.Actions.Add(New DisplayableObjectAction("AddFloatingPair", "Add Floating Pair", GplApplication.GetApplicationImage("Plus"), AddressOf OnAddIOModuleFloatingOutputs, AddressOf OnQueryAddIOModuleFloatingOutputs))

		' The light and sunblind group, with its Learn action, exists only when the device
		' template declares that component. Its resources are created by
		' LearnLightAndSunblindModules rather than added one at a time.
		If DirectCast(Me.Application.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent("LightAndSunblindModule") IsNot Nothing Then
			' Lights/Sunblind modules support.
			Dim lightAndSunblindGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "Light Sunblind Modules", GetType(BacnetLightAndSunblindModuleResource), application.ProjectManager.Project.ResourceManager)
			' SupportsAddMultiple is read later by the enabled-state query that
			' SetupDisplayableResourceGroup attaches to "AddWithOptions". Setting it after
			' construction still disables that action for this group.
			lightAndSunblindGroup.SupportsAddMultiple = False
			lightAndSunblindGroup.Actions.Add(New DisplayableObjectAction("LearnLightAndSunblindModules", "Learn", GplApplication.GetApplicationImage("LearnLightSunblindModules"), AddressOf OnLearnLightAndSunblindModules))
			Me.DisplayableObjects.Add(lightAndSunblindGroup)
		End If

		Dim externalPointGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "Network Values", GetType(BacnetExternalPointResource), application.ProjectManager.Project.ResourceManager)
		Me.DisplayableObjects.Add(externalPointGroup)

		Dim pidLoopGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "Pid Loops", GetType(BacnetPidResource), application.ProjectManager.Project.ResourceManager)
		Me.DisplayableObjects.Add(pidLoopGroup)

		Dim timerGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "Timers", GetType(BacnetTimerResource), application.ProjectManager.Project.ResourceManager)
		Me.DisplayableObjects.Add(timerGroup)

		Dim Calendars As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "Calendars", GetType(BacnetCalendarResource), application.ProjectManager.Project.ResourceManager)
		Me.DisplayableObjects.Add(Calendars)

		Dim Schedules As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "Schedules", GetType(BacnetScheduleResource), application.ProjectManager.Project.ResourceManager)
		Me.DisplayableObjects.Add(Schedules)

		'VAV
		If Me.Application.DevicePlatform.SupportsRequirement("VAV") Then
			' Both VAV resource types get an inactive resource at index 0 before the group is
			' built, so the group has its actuator and pressure entries from the start.
			Me.Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(BacnetVavActuatorResource), 0)
			Me.Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(BacnetVavDiffPressureResource), 0)
			Dim MultiVavGroup As BacnetDisplayableMultipleTypeResourceGroup = New BacnetDisplayableMultipleTypeResourceGroup(Me, "VAV", GetType(BacnetVavActuatorResource), application.ProjectManager.Project.ResourceManager, New Type() {GetType(BacnetVavDiffPressureResource)})
			MultiVavGroup.SupportsAddMultiple = False
			Me.DisplayableObjects.Add(MultiVavGroup)
		End If

		'RTC
		If Me.Application.DevicePlatform.SupportsRequirement("Template:RTC") Then
			' The real-time clock is a single device object: an inactive resource at index 0 is
			' created, and adding more through the options dialog is disabled.
			Me.Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(BacnetRealTimeClockResource), 0)
			Dim rtcGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "System", GetType(BacnetRealTimeClockResource), application.ProjectManager.Project.ResourceManager)
			rtcGroup.SupportsAddMultiple = False
			Me.DisplayableObjects.Add(rtcGroup)
		End If

		'LCD Screen
		If Me.Application.DevicePlatform.SupportsRequirement("Template:LcdCustomConfig") Then
			Dim lcdScreens As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "LCD", GetType(BacnetLcdScreenResource), application.ProjectManager.Project.ResourceManager)
			lcdScreens.SupportsAddMultiple = False
			Me.DisplayableObjects.Add(lcdScreens)
		End If

		' Wireless
		If Me.Application.DevicePlatform.SupportsRequirement("Template:WirelessSensor") Then
			Dim wirelessGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "Wireless", GetType(BacnetWirelessModuleResource), application.ProjectManager.Project.ResourceManager)
			Me.DisplayableObjects.Add(wirelessGroup)
		End If

		Dim intVariablesGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "Internal Variables", GetType(InternalVariableResource), application.ProjectManager.Project.ResourceManager)
		Me.DisplayableObjects.Add(intVariablesGroup)

		If Me.Application.DevicePlatform.SupportsRequirement("ComSensor") Then
			Dim smartVueGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "ComSensors", GetType(BacnetSmartVueModuleResource), application.ProjectManager.Project.ResourceManager)
			Me.DisplayableObjects.Add(smartVueGroup)
		End If

		' Notification Class
		If DirectCast(application.DevicePlatform, BacnetPlatform).GetMaximumNumberOfResource(GetType(BacnetNotificationClassResource)) > 0 Then

			Dim ncGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "Notification Classes", GetType(BacnetNotificationClassResource), application.ProjectManager.Project.ResourceManager)
			Me.DisplayableObjects.Add(ncGroup)
		End If

		' Multi Sensor
		If Me.Application.DevicePlatform.SupportsRequirement("Template:MultiSensor") Then
			Dim multiSensorGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "Multi Sensors", GetType(BacnetMultiSensorResource), application.ProjectManager.Project.ResourceManager)
			Me.DisplayableObjects.Add(multiSensorGroup)
		End If

		' Generic Extension
		If Me.Application.DevicePlatform.SupportsRequirement("Template:GenericExtension") Then
			Dim genExtGroup As BacnetDisplayableResourceGroup = New BacnetDisplayableResourceGroup(Me, "Subnet Extensions", GetType(BacnetGenericExtensionResource), application.ProjectManager.Project.ResourceManager)
			Me.DisplayableObjects.Add(genExtGroup)
		End If

		' Configuration Variables
		Dim configVarContainer As DisplayableVariableTreeContainer = New DisplayableVariableTreeContainer(Me, application.ProjectManager.Project.VariableManager, "Configuration Variables", GetType(LiveBacnetVariable))
		' The configuration variable container is initialized before it is attached, so it is
		' already populated when OnObjectAdded sees it.
		configVarContainer.Initialize()
		Me.DisplayableObjects.Add(configVarContainer)

	End Sub

#End Region

#Region "Object creation Methods"

	''' <summary>
	''' The entries cover concrete types, base classes and interface types. A lookup for a type with
	''' no entry of its own falls back to its interfaces and ancestors, so one base entry configures
	''' all derived resources. The three multi-sensor sub-object types share a single routine.
	''' Dictionary.Add throws on a duplicate key, so each type may be registered only once.
	''' </summary>
	Private Sub RegisterSetupMethods()
		Me.m_SetupMethods.Add(GetType(BacnetObjectValueResource), AddressOf SetupValueObjects)
		Me.m_SetupMethods.Add(GetType(BacnetHardwareInputResource), AddressOf SetupHardwareInputObject)
		Me.m_SetupMethods.Add(GetType(BacnetHardwareOutputResource), AddressOf SetupHardwareOutputObject)
		Me.m_SetupMethods.Add(GetType(BacnetFloatingOutputResource), AddressOf SetupFloatingOutputObject)
		Me.m_SetupMethods.Add(GetType(BacnetExternalPointResource), AddressOf SetupNetworkValueObject)
		Me.m_SetupMethods.Add(GetType(BacnetPidResource), AddressOf SetupPidLoopObject)
		Me.m_SetupMethods.Add(GetType(BacnetTimerResource), AddressOf SetupTimerObject)
		Me.m_SetupMethods.Add(GetType(BacnetRealTimeClockResource), AddressOf SetupRealTimeClockObject)
		Me.m_SetupMethods.Add(GetType(BacnetCalendarResource), AddressOf SetupCalendarObject)
		Me.m_SetupMethods.Add(GetType(BacnetScheduleResource), AddressOf SetupScheduleObject)
		Me.m_SetupMethods.Add(GetType(InternalVariableResource), AddressOf SetupInternalVariableObject)
		Me.m_SetupMethods.Add(GetType(BacnetSmartVueModuleResource), AddressOf SetupSmartVueModuleObject)
		Me.m_SetupMethods.Add(GetType(BacnetNotificationClassResource), AddressOf SetupNotificationClassObject)
		Me.m_SetupMethods.Add(GetType(BacnetMultiSensorResource), AddressOf SetupMultiSensor)
		Me.m_SetupMethods.Add(GetType(BacnetMultiSensorIlluminanceObjectResource), AddressOf SetupMultiSensorObject)
		Me.m_SetupMethods.Add(GetType(BacnetMultiSensorTemperatureObjectResource), AddressOf SetupMultiSensorObject)
		Me.m_SetupMethods.Add(GetType(BacnetMultiSensorRemoteTemperatureObjectResource), AddressOf SetupMultiSensorObject)
		Me.m_SetupMethods.Add(GetType(BacnetLightAndSunblindModuleResource), AddressOf SetupLightAndSunblindModuleObject)
		Me.m_SetupMethods.Add(GetType(BacnetGenericExtensionResource), AddressOf SetupGenericExtensionObject)
		Me.m_SetupMethods.Add(GetType(BacnetLcdScreenResource), AddressOf SetupLcdScreenObject)
		Me.m_SetupMethods.Add(GetType(BacnetWirelessModuleResource), AddressOf SetupWirelessObject)
		Me.m_SetupMethods.Add(GetType(BacnetWirelessInputResource), AddressOf SetupBacnetObjectResource)
	End Sub

#End Region

	''' <summary>
	''' Manage the custom creation of the display control for property containers and BACnet resources.
	''' </summary>
	''' <param name="obj"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetDisplayControl(ByVal obj As IDisplayableObject) As Control Implements IDisplayControlProvider.GetDisplayControl
		' Any group node gets a summary control. All other nodes, single resources and multiple
		' selections alike, get a property editor.
		If TypeOf obj Is DisplayableObjectGroup Then
			Return New BacnetResourcesSummary(Application, obj)
		End If

		Return Me.GetDynamicUIDisplayControl(obj)
	End Function

	Private Function GetDynamicUIDisplayControl(ByVal obj As IDisplayableObject) As PropertyContainerDynamicUI
		Dim dynamicUI As PropertyContainerDynamicUI = Nothing
		Dim bacnetConfig As BacnetMultiplePropertyContainerConfiguration = Nothing

		' For a multiple selection, the property containers of every selected node are gathered
		' into one editor, so shared properties can be edited together. Selected nodes that are
		' not property container objects are skipped by OfType.
		If TypeOf obj Is MultiplePropertyContainerDisplayableObjects Then
			bacnetConfig = New BacnetMultiplePropertyContainerConfiguration(Me.Application)
			bacnetConfig.PropertyContainers.AddRange(CType(obj, MultiplePropertyContainerDisplayableObjects).DisplayableObjects.OfType(Of PropertyContainerDisplayableObject)().Select(Function(o) o.Container))
			dynamicUI = bacnetConfig

		ElseIf TypeOf obj Is DisplayableResource Then
			Dim resource As DisplayableResource = DirectCast(obj, DisplayableResource)
			' The cases are tested top to bottom and the first true one wins. A resource type that
			' derives from a type listed earlier therefore gets the earlier view, so a subtype
			' must come before its base to get its own.
			Select Case True
				Case TypeOf resource.Resource Is BacnetHardwareInputResource
					dynamicUI = New BacnetHardwareInputViewModelConfiguration(Me.Application)
				Case TypeOf resource.Resource Is BacnetHardwareOutputResource
					dynamicUI = New BacnetHardwareOutputViewModelConfiguration(Me.Application)
				Case TypeOf resource.Resource Is BacnetLightOutputResource
					dynamicUI = New BacnetLightOutputViewModelConfiguration(Me.Application)
				Case TypeOf resource.Resource Is BacnetFloatingOutputResource
					dynamicUI = New BacnetFloatingOutputViewModelConfiguration(Me.Application)
				Case TypeOf resource.Resource Is BacnetLightAndSunblindModuleResource
					dynamicUI = New BacnetLightAndSunblindModuleConfiguration(Me.Application)
			End Select
		End If

		' Resources without a dedicated view, and nodes that are neither resources nor multiple
		' selections, fall back to the generic property editor, so the method never returns
		' Nothing.
		If dynamicUI Is Nothing Then
			dynamicUI = New PropertyContainerDynamicUI()
		End If

		' Handlers are registered on every editor returned, whether dedicated or generic, so
		' validation and custom links apply to all of them.
		Me.RegisterDynamicUICustomizationHandlers(dynamicUI)
		Return dynamicUI
	End Function

	''' <summary>
	''' Each handler receives the control it customizes. The last one also gets the UI platform's
	''' recent-unit manager, which lets unit pickers offer recently used units.
	''' </summary>
	Private Sub RegisterDynamicUICustomizationHandlers(ByVal dynamicUIControl As PropertyContainerDynamicUI)
		dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUICovPropertiesValidationCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New BacnetDynamicUIAlarmConfigureLinkCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New BacnetDynamicUIAlarmPropertiesValidationCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New BacnetDynamicUILookupTableCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New BacnetDynamicUIWirelessModuleCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New BacnetDynamicUIFormatLinkCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New BacnetDynamicUINetworkValueConfigCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New BacnetDynamicUIRealTimeClockCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUILcdLineEditorCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New BacnetDynamicUILcdGroupCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New BacnetDynamicUISmartVueModuleCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New BacnetDynamicUIWirelessCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUISimpleVariableCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUIPowerListMemberChangingCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUIObjectUnitRecentUnitsConfigCustomizationHandler(dynamicUIControl, Me.Application.UIPlatform.RecentUnitManager))
	End Sub

#Region "Actions adding and setup..."

	''' <summary>
	''' The base handler runs first. Groups and single resources are then told apart with TryCast,
	''' and any other node type is left as the base configured it.
	''' </summary>
	Protected Overrides Sub OnObjectAdded(ByVal e As DisplayableObjectEventArgs)
		MyBase.OnObjectAdded(e)
		Dim resourceGroup As DisplayableResourceGroup = TryCast(e.Object, DisplayableResourceGroup)
		If resourceGroup IsNot Nothing Then
			Me.SetupDisplayableResourceGroup(resourceGroup)
		Else
			Dim resourceObject As DisplayableResource = TryCast(e.Object, DisplayableResource)
			If resourceObject IsNot Nothing Then
				Me.SetupDisplayableResource(resourceObject)
			End If
		End If
	End Sub

	''' <summary>
	''' Walks from the given type up through its base types and stops at the first match. At each
	''' level the exact type is tried first, then every interface it implements. Type.GetInterfaces
	''' also returns inherited interfaces, so a registered interface is found on the derived type
	''' before the base class's own entry is checked. The result is Nothing when nothing in the
	''' hierarchy is registered.
	''' </summary>
	Private Function GetSetupMethodForDisplayableObject(ByVal setupMethodAssociatedType As Type) As Action(Of IDisplayableObject)
		Dim currentType As Type = setupMethodAssociatedType
		Dim setupMethod As Action(Of IDisplayableObject) = Nothing

		While currentType IsNot Nothing AndAlso setupMethod Is Nothing
			If Not Me.m_SetupMethods.TryGetValue(currentType, setupMethod) Then
				' Look in the properties's interfaces
				For Each interfaceType As Type In currentType.GetInterfaces()
					If Me.m_SetupMethods.TryGetValue(interfaceType, setupMethod) Then
						Exit For
					End If
				Next
			End If

			currentType = currentType.BaseType
		End While

		Return setupMethod
	End Function

	''' <summary>
	''' Swaps the base "AddWithOptions" action for a BACnet version at the same index, keeping the
	''' menu order. The new one opens the BACnet add dialog and is enabled only while the group's
	''' SupportsAddMultiple is True. Groups without that action are left unchanged.
	''' </summary>
	Private Sub SetupDisplayableResourceGroup(ByVal resourceGroup As DisplayableResourceGroup)
		Dim action = resourceGroup.Actions.GetActionByKey("AddWithOptions")
		If action IsNot Nothing Then
			Dim index As Integer = resourceGroup.Actions.IndexOf(action)
			resourceGroup.Actions.RemoveAt(index)
			resourceGroup.Actions.Insert(index, New DisplayableObjectAction("AddWithOptions", "Add With Options...", GplApplication.GetApplicationImage("AddMultiple"), AddressOf OnAddMultipleBacnetObjectValueResources, Function(actionToVerify, obj) resourceGroup.SupportsAddMultiple) With {.Shortcut = Shortcut.ShiftIns})
		End If
	End Sub

	''' <summary>
	''' Local AddResource handler to resolve the desired number of resource to add.
	''' </summary>
	''' <param name="action">Not used.</param>
	''' <param name="obj"></param>
	''' <remarks></remarks>
	Private Sub OnAddMultipleBacnetObjectValueResources(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		' Adds a user-chosen range of resources of the group's type and selects the first one in
		' that range.
		Dim manager As ResourceManager = Me.Application.ProjectManager.Project.ResourceManager
		Dim resourceType As Type = DirectCast(obj, DisplayableResourceGroup).ResourceType

		Using options As BacnetAddResourcesOptions = New BacnetAddResourcesOptions()

			options.ResourceManager = manager
			options.ResourceType = resourceType

			If options.ShowDialog() = DialogResult.OK Then
				Try
					Me.NotifyBatchUpdateStarted(EventArgs.Empty)
					' StartNumber is 1-based and resource indexes are 0-based. For StartNumber 5
					' and QuantityToAdd 3, the loop runs over indexes 4, 5 and 6 (5 + 3 - 2 = 6).
					' Indexes already in use are skipped rather than overwritten.
					For index As Integer = options.StartNumber - 1 To options.StartNumber + options.QuantityToAdd - 2
						If Not manager.IsResourceIndexUsed(resourceType, index, True) Then
							manager.AddResourceInfo(manager.Project.DevicePlatform.CreateResource(resourceType, index))
						End If
					Next

				Catch e As ArgumentOutOfRangeException
					MessageBox.Show(e.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Finally
					Me.NotifyBatchUpdateFinished(EventArgs.Empty)
				End Try

				' Uses the same 0-based range as the loop. For StartNumber 5 and QuantityToAdd 3,
				' it keeps indexes 4 to 6 (at least 4 and below 7). A resource that already
				' existed in that range also matches.
				Dim createdResources As IEnumerable(Of IDisplayableObject) = obj.DisplayableObjects.Where(Function(item As IDisplayableObject) As Boolean
					Return TypeOf item Is DisplayableResource AndAlso CType(CType(item, DisplayableResource).Resource, ResourceUsageInfo).Index >= (options.StartNumber - 1) AndAlso CType(CType(item, DisplayableResource).Resource, ResourceUsageInfo).Index < (options.StartNumber + options.QuantityToAdd - 1)
				End Function)

				If createdResources IsNot Nothing AndAlso createdResources.Count > 0 Then
					Me.RequestSelection(New IDisplayableObject() {createdResources(0)})
				End If
			End If
		End Using
	End Sub

	''' <summary>
	''' Chooses the setup routine from the runtime type of the underlying resource, not from the
	''' node type. Resources with no registered routine keep the defaults set by the base class.
	''' </summary>
	Private Sub SetupDisplayableResource(ByVal resourceObject As DisplayableResource)
		Dim setupMethod As Action(Of IDisplayableObject) = Nothing

		If TypeOf resourceObject Is DisplayableResource Then
			setupMethod = Me.GetSetupMethodForDisplayableObject(resourceObject.Resource.GetType())
		End If

		If setupMethod IsNot Nothing Then
			setupMethod.Invoke(resourceObject)
		End If
	End Sub

	''' <summary>
	''' Places the live-variable action just before the bind-to-configuration-variable-group action
	''' when that exists, otherwise at the end. BeginGroup draws a separator above it. Its presence
	''' is what SupportsToCreateLiveVariable checks.
	''' </summary>
	Private Sub SetupBacnetObjectResource(ByVal resourceObject As DisplayableResource)
		Dim index As Integer = resourceObject.Actions.Count
		Dim action = resourceObject.Actions.GetActionByKey(BindToNewConfigurationVariableGroupActionName)
		If action IsNot Nothing Then
			index = resourceObject.Actions.IndexOf(action)
		End If

		resourceObject.Actions.Insert(index, New DisplayableObjectAction(CreateLiveVariableActionKey, "Create Live Configuration Variable...", ResourceImageManager.GetResourceImage("AddLiveVariable"), AddressOf OnAddNewLiveVariable) With {.BeginGroup = True})
	End Sub

	Private Sub SetupValueObjects(ByVal resourceObject As DisplayableResource)

		resourceObject.SupportsRemove = True
		resourceObject.SupportsChangeFormat = True

		SetupBacnetObjectResource(resourceObject)

	End Sub

	''' <summary>
	''' Hardware inputs and outputs map to fixed device slots pre-created in the constructor, so
	''' removing them is turned off while format changes stay allowed.
	''' </summary>
	Private Sub SetupHardwareInputObject(ByVal resourceObject As DisplayableResource)

		resourceObject.SupportsRemove = False
		resourceObject.SupportsChangeFormat = True

		SetupBacnetObjectResource(resourceObject)
	End Sub

	Private Sub SetupHardwareOutputObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = False
		resourceObject.SupportsChangeFormat = True

		SetupBacnetObjectResource(resourceObject)
	End Sub

	''' <summary>
	''' Floating outputs can be removed but get no live-variable action, so
	''' SupportsToCreateLiveVariable returns False for them.
	''' </summary>
	Private Sub SetupFloatingOutputObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True
		resourceObject.SupportsChangeFormat = True
	End Sub

	Private Sub SetupNetworkValueObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True
		resourceObject.SupportsChangeFormat = True
		' Duplicate goes first in the node's menu and runs the same handler as the
		' multiple-selection Duplicate action.
		resourceObject.Actions.Insert(0, New DisplayableObjectAction("Duplicate", "Duplicate...", GplApplication.GetApplicationImage("Copy"), AddressOf OnDuplicateNetWorkValue))
	End Sub

	Private Sub SetupPidLoopObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True
		resourceObject.SupportsChangeFormat = True
	End Sub

	Private Sub SetupWirelessObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True
		resourceObject.SupportsChangeFormat = False
	End Sub

	Private Sub SetupPidAnalogValueObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = False
		resourceObject.SupportsChangeFormat = False
	End Sub

	Private Sub SetupTimerObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True
		resourceObject.SupportsChangeFormat = True
	End Sub

	''' <summary>
	''' The clock node cannot be removed, reformatted or renamed. When sub-objects are shown, two
	''' child groups expose the device view model's time-sync and UTC time-sync recipient
	''' collections.
	''' </summary>
	Private Sub SetupRealTimeClockObject(ByVal resourceObject As DisplayableResource)

		resourceObject.SupportsRemove = False
		resourceObject.SupportsChangeFormat = False
		resourceObject.AllowRename = False

		If resourceObject.SupportsSubObjects AndAlso DirectCast(resourceObject.Container, BacnetDeviceResourceViewModel).TimeSyncRecipients IsNot Nothing Then
			Dim timeSyncRecipientsGroup = New BacnetDisplayablePropertyContainerCollectionGroup(Of BacnetRecipientViewModel)(resourceObject, "Time Sync Recipients", DirectCast(resourceObject.Container, BacnetDeviceResourceViewModel).TimeSyncRecipients.Value)
			Dim UTCtimeSyncRecipientsGroup = New BacnetDisplayablePropertyContainerCollectionGroup(Of BacnetRecipientViewModel)(resourceObject, "UTC Time Sync Recipients", DirectCast(resourceObject.Container, BacnetDeviceResourceViewModel).UtcTimeSyncRecipients.Value)
			UTCtimeSyncRecipientsGroup.AllowRename = False
			timeSyncRecipientsGroup.AllowRename = False
			resourceObject.DisplayableObjects.Add(timeSyncRecipientsGroup)
			resourceObject.DisplayableObjects.Add(UTCtimeSyncRecipientsGroup)
			' Renaming is turned off for each recipient node that exists when the group is built.
			For Each TimeSync As DisplayableObject In timeSyncRecipientsGroup.DisplayableObjects
				TimeSync.AllowRename = False
			Next

			For Each Utctimesync As DisplayableObject In UTCtimeSyncRecipientsGroup.DisplayableObjects
				Utctimesync.AllowRename = False
			Next
		End If
	End Sub

	Private Sub SetupCalendarObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True
		resourceObject.SupportsChangeFormat = True

		' The build action is added only when sub-objects are shown. It is inserted at index 0,
		' and the action that was first moves to index 1, where BeginGroup separates it from the
		' new entry.
		If resourceObject.SupportsSubObjects Then
			resourceObject.Actions.Insert(0, New DisplayableObjectAction("ConfigureCalendar", "Build Calendar...", CType(resourceObject.Resource, BacnetCalendarResource).GetImage(), AddressOf OnConfigureSchedulesAndCalendars))
			resourceObject.Actions(1).BeginGroup = True
		End If

		SetupBacnetObjectResource(resourceObject)
	End Sub

	Private Sub SetupScheduleObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True
		resourceObject.SupportsChangeFormat = True

		If (resourceObject.SupportsSubObjects) Then
			' Same layout as calendars: Build Schedule goes first, and a separator is drawn above
			' the action that used to lead the menu.
			resourceObject.Actions.Insert(0, New DisplayableObjectAction("ConfigureSchedule", "Build Schedule...", CType(resourceObject.Resource, BacnetScheduleResource).GetImage(), AddressOf OnConfigureSchedulesAndCalendars))
			resourceObject.Actions(1).BeginGroup = True
		End If

		SetupBacnetObjectResource(resourceObject)
	End Sub

	Private Sub SetupInternalVariableObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True
		resourceObject.SupportsChangeFormat = True
	End Sub

	Private Sub SetupTrendLogObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = False
		resourceObject.SupportsChangeFormat = False
	End Sub

	Private Sub SetupSmartVueModuleObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True

		If resourceObject.SupportsSubObjects Then
			' A block instance is created only to get its image, which is converted to the
			' resource color scheme for the Configure Scenes icon.
			Dim smartVueModule As Object = Activator.CreateInstance(GetType(Braretix.Gpl.Model.Shapes.Blocks.Bacnet.BacnetSmartVueModule))
			resourceObject.Actions.Insert(0, New DisplayableObjectAction("ConfigureScenes", "Configure Scenes...", ResourceUsageInfo.ConvertImageToResourceColorScheme(smartVueModule.GetImage(), smartVueModule.GetType()), AddressOf OnConfigureSmartVueScenes))
		End If
	End Sub

	Private Sub SetupNotificationClassObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True
		resourceObject.SupportsChangeFormat = False

		If resourceObject.SupportsSubObjects Then
			' The recipients group is bound to the notification class view model's recipient
			' collection, so it lists that class's recipients as child nodes.
			Dim recipientsGroup As BacnetDisplayablePropertyContainerCollectionGroup(Of BacnetNotificationRecipientViewModel) = New BacnetDisplayablePropertyContainerCollectionGroup(Of BacnetNotificationRecipientViewModel)(resourceObject, "Recipients", DirectCast(resourceObject.Container, BacnetNotificationClassViewModel).Recipients.Value)
			resourceObject.DisplayableObjects.Add(recipientsGroup)
		End If
	End Sub

	Private Sub SetupSmartVueBacnetObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = False
		resourceObject.SupportsChangeFormat = True
	End Sub

	Private Sub SetupMultiSensor(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True
		resourceObject.SupportsChangeFormat = False
	End Sub

	Private Sub SetupMultiSensorObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = False
		resourceObject.SupportsChangeFormat = True
	End Sub

	Private Sub SetupLightAndSunblindModuleObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True
	End Sub

	Private Sub SetupGenericExtensionObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True
	End Sub

	Private Sub SetupLcdScreenObject(ByVal resourceObject As DisplayableResource)
		resourceObject.SupportsRemove = True
		resourceObject.SupportsChangeFormat = False
	End Sub

	Protected Overrides Function IsMultiSelectable(ByVal obj As IDisplayableObject) As Boolean
		If MyBase.IsMultiSelectable(obj) Then
			Return True
		End If

		Return False
	End Function

	''' <summary>
	''' Creates a list of actions that can be applied to the selected objects 
	''' </summary>
	''' <param name="selectedObjects"></param>
	''' <returns></returns>
	Public Overrides Function CreateMultipleSelectionObject(ByVal selectedObjects As List(Of IDisplayableObject)) As MultipleDisplayableObject
		' Starts from the base multiple-selection object and adds Duplicate only when every
		' selected node is a resource backed by a BACnet external point. With an empty list the
		' flag stays True.
		Dim msdo As MultipleDisplayableObject = MyBase.CreateMultipleSelectionObject(selectedObjects)
		Dim allSelectedAreBacnetExternalPoint As Boolean = True

		For Each selectedObject In selectedObjects
			If Not TypeOf selectedObject Is DisplayableResource OrElse Not TypeOf CType(selectedObject, DisplayableResource).Resource Is BacnetExternalPointResource Then
				allSelectedAreBacnetExternalPoint = False
				Exit For
			End If
		Next selectedObject
		If allSelectedAreBacnetExternalPoint Then
			msdo.Actions.Insert(0, New DisplayableObjectAction("DuplicateNetworkValue", "Duplicate...", GplApplication.GetApplicationImage("Copy"), AddressOf Me.OnDuplicateNetWorkValue))
		End If

		' The actions are sorted by weight after the insert, so Duplicate ends up where its weight
		' puts it, not necessarily first.
		msdo.Actions.Sort(AddressOf DisplayableObjectActionCollection.OnSortActionsByWeight)

		Return msdo
	End Function

	''' <summary> Update the objects in the TreeView when the model is modified (When making changes through a configuration File load for instance)</summary>
	Protected Overrides Sub OnResourceAdded(ByVal sender As Object, ByVal e As ResourceEventArgs)
		MyBase.OnResourceAdded(sender, e)

		' Only notification class additions need more work here; every other resource type is
		' fully handled by the base class.
		Dim notificationClass As BacnetNotificationClassResource = TryCast(e.Resource, BacnetNotificationClassResource)

		If notificationClass IsNot Nothing Then
			' A notification class resource was added. Send a request to all resources supporting alarm 
			' parameters (i.e. alarm related resources). Resources that use an alarm parameter will pick-up
			' their custom notification class resource if they are bound to the newly created notification
			' class resource.
			For Each resource As ConfigurableResource In Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(IBacnetAlarmParametersProvider), True)
				Dim parametersProvider As IBacnetAlarmParametersProvider = TryCast(resource, IBacnetAlarmParametersProvider)

				' NotificationClassInstance is 1-based and resource indexes are 0-based, so a
				' class at index 2 matches providers whose instance value is 3. Only providers
				' with alarms enabled are reconfigured on the device.
				If parametersProvider IsNot Nothing AndAlso parametersProvider.AlarmEnableValue AndAlso parametersProvider.AlarmParameters.NotificationClassInstance.Value = notificationClass.Index + 1 Then
					resource.ConfigureDeviceAsync(resource.DevicePlatform)
				End If

			Next
		End If
	End Sub

#End Region


#Region "Specific action when there is a connection and disconnection on the TreeView."

	Private Function OnQueryAddIOModuleFloatingOutputs(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject) As Boolean
		' Enabled-state query for the floating-pair action: it defers to the BACnet UI platform's
		' check for a hardware output still free to join a pair.
		Return DirectCast(Me.Application.UIPlatform, BacnetUIPlatform).IsHardwareOutputAvailableForCreatingFloatingPair(False)
	End Function

	Private Sub OnAddIOModuleFloatingOutputs(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		' The new floating output is created after the first index reported for that type, and the
		' group's last child is then selected.
		Dim firstResource As Integer = Me.Application.ProjectManager.Project.ResourceManager.GetFirstResourceIndex(GetType(BacnetFloatingOutputResource), True)


		Me.Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetFloatingOutputResource), Nothing, String.Empty, True, 0, firstResource)

		If obj.DisplayableObjects.Count > 0 Then
			Me.RequestSelection(New IDisplayableObject() {obj.DisplayableObjects(obj.DisplayableObjects.Count - 1)})
		End If
	End Sub

	Private Sub OnCreateFloatingPair(ByVal action As DisplayableObjectAction, ByVal obj As MultiplePropertyContainerDisplayableObjects)
	End Sub

	''' <summary>
	''' Returns whether to go on building the floating pair and, when it can, writes the output's
	''' index into the given property. An output already in a pair only asks whether to continue
	''' without it: Yes returns True and assigns nothing. A 0-10 V output is assigned directly. For
	''' any other signal type, Yes switches the output to 0-10 V and assigns it, No returns True
	''' without assigning, and Cancel returns False.
	''' </summary>
	Private Function AssociateOutputToFloatingPair(ByVal output As BacnetHardwareOutputResource, ByVal floatingOutputProperty As ObjectProperty) As Boolean
		If output.SignalType.Value = OutputSignalType.Floating Then
			Return MessageBox.Show(String.Format("The output '{0}' is already member of a floating pair.{1}Do you want to create the floating pair without this output?", output.Name, Environment.NewLine), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes

		ElseIf output.SignalType.Value = OutputSignalType.Analog0To10Volts Then
			floatingOutputProperty.Value = output.Index
			Return True
		Else
			Dim signalType As String = EnumTools.GetEnumMemberDescription(GetType(OutputSignalType), output.SignalType.Value)
			Dim result As DialogResult = MessageBox.Show(String.Format("The output '{0}' is configured in '{1}'.{2}Do you still want to use it in a floating pair?", output.Name, signalType, Environment.NewLine), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

			If result = DialogResult.Yes Then
				output.SignalType.Value = OutputSignalType.Analog0To10Volts
				floatingOutputProperty.Value = output.Index
			End If

			Return result <> DialogResult.Cancel
		End If
	End Function

#End Region

#Region "Specific action for multiple Bacnet External Points Selected..."
	Private Sub OnDuplicateNetWorkValue(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)

		Using generator As New ExternalPointGenerator
			generator.Application = Me.Application

			' For a multiple selection, tree updates are suspended while external points are
			' gathered and the dialog is open. Finally resumes them even if the dialog throws.
			' Non-external-point resources in the selection are ignored.
			If TypeOf obj Is MultiplePropertyContainerDisplayableObjects Then
				CType(obj, MultiplePropertyContainerDisplayableObjects).SuspendUpdate()
				Try
					For Each resourceObject In CType(obj, MultipleDisplayableObject).DisplayableObjects.OfType(Of DisplayableResource)()
						If TypeOf resourceObject.Resource Is BacnetExternalPointResource Then
							generator.PointsToDuplicate.Add(CType(resourceObject.Resource, BacnetExternalPointResource))
						End If
					Next

					generator.ShowDialog()
				Finally
					CType(obj, MultiplePropertyContainerDisplayableObjects).ResumeUpdate()
				End Try
			Else
				' A single node is duplicated only when it is backed by an external point;
				' otherwise no dialog opens.
				If TypeOf CType(obj, DisplayableResource).Resource Is BacnetExternalPointResource Then
					generator.PointsToDuplicate.Add(CType(CType(obj, DisplayableResource).Resource, BacnetExternalPointResource))
					generator.ShowDialog()
				End If
			End If
		End Using
	End Sub
#End Region

#Region "Smart Vue Module custom form launch"
	''' <summary>
	''' Shared by the calendar and schedule Build actions: the UI platform's builder receives the
	''' node's resource, whichever of the two it is.
	''' </summary>
	Private Sub OnConfigureSchedulesAndCalendars(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		Dim schedule As ResourceUsageInfo = DirectCast(obj, DisplayableResource).Resource
		CType(Me.Application.UIPlatform, BacnetUIPlatform).BuildScheduleOrCalendar(schedule)
	End Sub

	Private Sub OnConfigureSmartVueScenes(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		Using bsc As New BacnetSmartVueConfiguration
			bsc.Application = Me.Application
			bsc.Resource = DirectCast(obj, DisplayableResource).Resource
			bsc.ShowDialog()
		End Using
	End Sub

	Private Sub OnLearnLightAndSunblindModules(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		' Learning reads modules from the device itself, so it stops early with an error while the
		' device is offline.
		If Not Me.Application.DevicePlatform.DeviceIsOnline Then
			MessageBox.Show("The device must be online to perform this operation.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return
		End If

		Dim confirm As Boolean = True

		' Learning deletes every existing module. When there are any, the user must confirm, and
		' the dialog defaults to No (Button2).
		If Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetLightAndSunblindModuleResource), True).Count > 0 Then
			confirm = MessageBox.Show("The learn action will cause any existing modules to be deleted." + Environment.NewLine + "Do you want to continue?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
		End If

		If confirm Then
			Me.LearnLightAndSunblindModules()
		End If
	End Sub

	''' <summary>
	''' Replaces every light and sunblind module in the project with one resource per extension the
	''' device reports as available. The module identifier and number are copied from the device.
	''' The wait cursor and the batch-update notification are both undone in Finally, even if
	''' deleting or reading fails.
	''' </summary>
	Private Sub LearnLightAndSunblindModules()
		Cursor.Current = Cursors.WaitCursor
		Me.NotifyBatchUpdateStarted(EventArgs.Empty)
		Try
			Dim existingLsm As List(Of ResourceUsageInfo) = Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetLightAndSunblindModuleResource), True)
			For Each lsm As ResourceUsageInfo In existingLsm
				lsm.Delete()
			Next

			Dim deviceExtensionInfoList As List(Of DeviceExtensionInfo) = New BacnetDeviceExtensionInfoManager(CType(Me.Application.DevicePlatform, BacnetPlatform)).GetDeviceExtensionInfo(DeviceExtensionType.LightAndSunblind)

			For Each deviceExtension As DeviceExtensionInfo In deviceExtensionInfoList
				If deviceExtension.IsDeviceAvailable Then
					' Each module is created at the next free index and then added. Its identifier
					' and number are set after it is in the manager.
					Dim lsm As BacnetLightAndSunblindModuleResource = DirectCast(Me.Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetLightAndSunblindModuleResource), Nothing, String.Empty, True), BacnetLightAndSunblindModuleResource)
					Me.Application.ProjectManager.Project.ResourceManager.AddResourceInfo(lsm)
					lsm.ModuleIdentifier.Value = deviceExtension.DeviceType
					lsm.Number.Value = deviceExtension.Index
				End If
			Next
		Finally
			Cursor.Current = Cursors.Default
			Me.NotifyBatchUpdateFinished(EventArgs.Empty)
		End Try
	End Sub

#End Region


	''' <summary>
	''' Proposes a variable name from the resource and stops if the dialog is not confirmed.
	''' Otherwise it creates a live variable bound to the resource, adds it to the group chosen in
	''' the dialog, and saves it.
	''' </summary>
	Protected Overrides Sub OnAddNewLiveVariable(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		Using lvcf As New VariableCreatorForm(Me.Application.ProjectManager.Project.VariableManager)
			Dim resource As ResourceUsageInfo = CType(obj, BacnetDisplayableResource).Resource

			lvcf.VariableName = LiveBacnetVariableCreationHelper.GetVariableNameFromResource(resource)
			If lvcf.ShowDialog() <> DialogResult.OK Then : Exit Sub : End If

			Dim lv As LiveBacnetVariable = LiveBacnetVariableCreationHelper.CreateVariableFromResource(resource, lvcf.VariableName)

			lvcf.SelectedVariableGroup.ChildNodes.Add(lv)
			lv.Save()
		End Using
	End Sub

	''' <summary>
	''' Looks for the action that SetupBacnetObjectResource adds, so only resource types whose setup
	''' calls that routine support live variable creation.
	''' </summary>
	Protected Overrides Function SupportsToCreateLiveVariable(ByVal obj As DisplayableObject) As Boolean

		If TypeOf obj Is DisplayableResource Then
			For Each action In DirectCast(obj, DisplayableResource).Actions
				If CreateLiveVariableActionKey.Equals(action.Key) Then
					Return True
				End If
			Next
		End If

		Return False

	End Function

	''' <summary>
	''' Every resource node is created as a BacnetDisplayableResource. OnAddNewLiveVariable and
	''' FillNotificationClassResources rely on this when they cast or test for that type.
	''' </summary>
	Protected Overrides Function CreateDisplayableResource(ByVal parent As IDisplayableObject, ByVal resource As AdvancedConfigurableResource) As DisplayableResource
		Return New BacnetDisplayableResource(parent, resource)
	End Function

#Region "Object Before Delete"
	''' <summary>
	''' Runs before any action. Only Delete is inspected, and deletion goes ahead silently unless
	''' the target holds notification classes referenced by enabled alarms.
	''' </summary>
	Protected Overrides Sub OnActionInvoking(ByVal e As ActionInvokingEventArgs)
		MyBase.OnActionInvoking(e)
		If Not "Delete".Equals(e.Action.Key) Then
			Exit Sub
		End If

		' Check if resource is already referenced by objects such as alarms
		Dim notificationResources As List(Of BacnetNotificationClassResource) = New List(Of BacnetNotificationClassResource)
		FillNotificationClassResources(e.Object, notificationResources)

		If notificationResources.Count = 0 Then
			Return
		End If

		' Check the notification classes to see if they are used -  Validate that they are going to be deleted
		Dim parametersProviders As List(Of IBacnetAlarmParametersProvider) = Me.Application.ProjectManager.Project.ResourceManager.GetResources(Of IBacnetAlarmParametersProvider)(True)
		Dim parametersProvidersToDisabled As List(Of IBacnetAlarmParametersProvider) = New List(Of IBacnetAlarmParametersProvider)
		Dim notificationsUsed As List(Of BacnetNotificationClassResource) = New List(Of BacnetNotificationClassResource)

		' An enabled provider is linked to a class when its 1-based instance minus 1 equals the
		' class's 0-based index. Each provider and each referenced class is recorded once, even if
		' it matches several times.
		For Each parametersProvider As IBacnetAlarmParametersProvider In parametersProviders
			For Each notificationClassResource As BacnetNotificationClassResource In notificationResources
				If parametersProvider.AlarmEnable IsNot Nothing AndAlso parametersProvider.AlarmEnable.Value AndAlso parametersProvider.AlarmParameters IsNot Nothing AndAlso parametersProvider.AlarmParameters.NotificationClassInstance.Value - 1 = notificationClassResource.Index Then

					If Not parametersProvidersToDisabled.Contains(parametersProvider) Then
						parametersProvidersToDisabled.Add(parametersProvider)
					End If

					If Not notificationsUsed.Contains(notificationClassResource) Then
						notificationsUsed.Add(notificationClassResource)
					End If
				End If
			Next
		Next

		If parametersProvidersToDisabled.Count = 0 Then
			Return
		End If

		' Build a message and ask the user's confirmation for the deletion
		Dim message1 = String.Format("{0}", If(notificationsUsed.Count > 1, "Some", "The"))
		Dim message2 = String.Format("{0}", If(notificationsUsed.Count > 1, "s", ""))
		Dim message3 = String.Format("{0}", notificationsUsed(0).Name)
		Dim message4 = String.Format("{0}", If(notificationsUsed.Count > 1, "...", ""))
		Dim message5 = String.Format("{0}", If(notificationsUsed.Count > 1, "are", "is"))
		Dim message6 = String.Format("{0}", DirectCast(parametersProvidersToDisabled(0), AdvancedConfigurableResource).Name)
		Dim message7 = String.Format("{0}", If(parametersProvidersToDisabled.Count > 1, "...", ""))
		Dim message8 = String.Format("{0}", If(notificationResources.Count > 1, "s", ""))

		Dim result As DialogResult = MessageBox.Show(String.Format("{0} object{1} '{2}'{3} {4} referenced by '{6}'{7}:{5}{5}     Click 'OK' to delete the object{8} and disable all the{5}     alarm references to the object{1};{5}{5}     Click 'Cancel' to cancel the delete.", message1, message2, message3, message4, message5, Environment.NewLine, message6, message7, message8), ApplicationInformation.ApplicationName, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)

		' If continuing, disable all the notifications in the alarm parameters before deleting the notification class
		If result = DialogResult.OK Then
			' Alarms that point at a deleted class are disabled rather than left referencing a
			' missing notification class.
			For Each parametersProvider As IBacnetAlarmParametersProvider In parametersProvidersToDisabled
				parametersProvider.AlarmEnable.Value = False
			Next
		Else
			' The user does not want to delete the notification class resource(s), cancel the delete notifications
			CType(e, ActionInvokingEventArgs).Cancel = True
		End If

	End Sub

	''' <summary>
	''' Collects notification class resources at or below the given node. A resource node ends the
	''' recursion, and its own children are not searched. Groups and other containers are searched
	''' through all descendants, so deleting a group gathers every class it lists.
	''' </summary>
	Private Sub FillNotificationClassResources(ByVal source As IDisplayableObject, ByVal list As List(Of BacnetNotificationClassResource))
		If TypeOf source Is BacnetDisplayableResource Then
			If TypeOf CType(source, BacnetDisplayableResource).Resource Is BacnetNotificationClassResource Then
				list.Add(DirectCast(CType(source, BacnetDisplayableResource).Resource, BacnetNotificationClassResource))
			End If
			Return
		End If

		For Each obj As IDisplayableObject In source.DisplayableObjects
			FillNotificationClassResources(obj, list)
		Next
	End Sub
#End Region

	''' <summary>
	''' Looks up the view model that the project's view model manager holds for the resource and
	''' returns it as a property container.
	''' </summary>
	Public Function GetBindingResourceView(ByVal resource As AdvancedConfigurableResource) As IObjectPropertyContainer
		Return DirectCast(resource.Project.ViewModelManager.GetViewModelObject(resource), IObjectPropertyContainer)
	End Function

	''' <summary>
	''' Decides which resource relationships become child nodes in the tree. A relationship is shown
	''' only if its target is an AdvancedConfigurableResource and is either one of the listed
	''' sub-object types, or comes from a sunblind output or a light and sunblind module. Every
	''' other relationship is hidden.
	''' </summary>
	Friend Overrides Function CanAddResourceToDisplayableObjects(ByVal relation As ResourceRelationship) As Boolean
		If TypeOf relation.ToResource IsNot AdvancedConfigurableResource Then
			Return False
		End If

		Select Case True
			Case TypeOf relation.ToResource Is BacnetMultiSensorTemperatureObjectResource, _
				TypeOf relation.ToResource Is BacnetMultiSensorIlluminanceObjectResource, _
				TypeOf relation.ToResource Is BacnetMultiSensorRemoteTemperatureObjectResource, _
				TypeOf relation.ToResource Is BacnetSunblindOutputRotationObjectResource, _
				TypeOf relation.ToResource Is BacnetSunblindOutputTranslationObjectResource, _
				TypeOf relation.ToResource Is BacnetWirelessInputResource, _
				TypeOf relation.FromResource Is BacnetSunblindOutputResource, _
				TypeOf relation.FromResource Is BacnetLightAndSunblindModuleResource

				Return True

			Case Else
				Return False
		End Select
	End Function

	''' <summary>
	''' Creates a resource for every index from 0 to the platform maximum minus 1 that is not yet in
	''' use. A maximum of 0 creates nothing. Existing resources are kept.
	''' </summary>
	Private Sub CreateResources(ByVal manager As ResourceManager, ByVal resourceType As Type)
		Try
			Me.NotifyBatchUpdateStarted(EventArgs.Empty)
			For i As Integer = 0 To Me.Application.DevicePlatform.GetMaximumNumberOfResource(resourceType) - 1
				If Not manager.IsResourceIndexUsed(resourceType, i, True) Then
					manager.AddResourceInfo(manager.Project.DevicePlatform.CreateResource(resourceType, i))
				End If
			Next

		Catch ae As ArgumentOutOfRangeException
		Finally
			Me.NotifyBatchUpdateFinished(EventArgs.Empty)
		End Try

	End Sub
End Class

End Namespace
