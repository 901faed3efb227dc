' Builds and runs the resource configuration tree for an IP device platform. A list of
' tree-building delegates fills the top-level nodes, and a table keyed by type holds setup
' delegates that adjust each displayable object as it is added. The constructor fills both tables
' from overridable registration methods before the tree is built, so all registrations must be in
' place before InitializeResourceTree runs. When a node is selected, GetDisplayControl returns a
' summary grid for a group or a property editor chosen by resource type, with customization
' handlers attached. Action handlers then create, duplicate, discover, remove or template
' resources through the project's ResourceManager, usually behind message boxes that let the user
' back out.
Imports System.Security.Permissions
Imports System.Net.Mail
Imports System.Text
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.Variables
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Info

Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.TemplateManagement
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Data
Imports Braretix.Shared
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Tools
Imports NLog

''' <summary>
''' As an IDisplayControlProvider it supplies the control shown for each tree selection. As a
''' DisplayableResourceManager subclass it overrides the hooks for object addition, multiple
''' selection, action invocation, live variables and resource removal.
''' </summary>
Public Class IPResourceConfigurationManager
	Inherits DisplayableResourceManager
	Implements Braretix.Network.Win.ObjectTree.IDisplayControlProvider

	''' <summary>
	''' Key of the action that SetupBacnetObjectResource adds. SupportsToCreateLiveVariable searches
	''' an object's actions for this same key, so both places must keep using the constant.
	''' </summary>
	Private Const CreateLiveVariableActionKey As String = "AddNewLiveVariable"

	''' <summary>
	''' The public action names also serve as keys. FilterOutUnapplicableMultipleSelectionActions
	''' removes actions by name, and InsertAfter/InsertBefore place other actions relative to names,
	''' so renaming one changes which actions are found.
	''' </summary>
	Public Const RemoveLogicalTreeFoldersActionName As String = "RemoveLogicalTreeFolders"
	Public Const RemoveLogicalTreeFoldersActionText As String = "Remove"
	Public Const RemoveLogicalTreeReferencesActionName As String = "RemoveLogicalTreeReferences"
	Public Const RemoveLogicalTreeReferencesActionText As String = "Remove Reference"
	Public Const RemoveLogicalTreeUnknownReferencesActionName As String = "RemoveLogicalTreeUnknownReferences"
	Public Const RemoveLogicalTreeUnknownReferencesActionText As String = "Remove Unknown References"
	''' <summary>
	''' The dynamic and static names share one text and one handler. OnDiscoverRemoteObjects
	''' compares the invoked key with the static name to decide whether discovered objects get
	''' remote device resources.
	''' </summary>
	Public Const DiscoverDynamicRemoteObjectsActionName As String = "DiscoverDynamicRemoteObjects"
	Public Const DiscoverStaticRemoteObjectsActionName As String = "DiscoverStaticRemoteObjects"
	Public Const DiscoverRemoteObjectsActionText As String = "Discover Remote Objects..."
	Public Const AddRemoteObjectActionName As String = "AddRemoteObject"
	Public Const AddRemoteObjectActionText As String = "Add Remote Object"
	Public Const LoadRemoteDeviceTemplateActionName As String = "LoadRemoteDeviceTemplate"
	Public Const LoadRemoteDeviceTemplateActionText As String = "Load Device Template..."
	Public Const SaveAsRemoteDeviceTemplateActionName As String = "SaveAsRemoteDeviceTemplate"
	Public Const SaveAsRemoteDeviceTemplateActionText As String = "Save As Device Template..."

	''' <summary>
	''' Tree-building delegates, run in list order by InitializeResourceTree. Each one receives the
	''' top-level node list and appends to it.
	''' </summary>
	Private m_InitializationMethods As List(Of Action(Of IList(Of IDisplayableObject)))
	''' <summary>
	''' Maps a resource or container type, or an interface, to its setup delegate.
	''' GetSetupMethodForDisplayableObject looks types up here along a type's base chain.
	''' </summary>
	Private m_SetupMethods As Dictionary(Of Type, Action(Of IDisplayableObject))

	Public Overrides ReadOnly Property DisplayName() As String
		Get
			Return "Resources Configuration"
		End Get
	End Property


	''' <summary>
	''' The order matters: both tables are created, then filled, then used to build the tree. The
	''' registration methods and InitializeResourceTree are overridable and run inside this
	''' constructor. A derived class's overrides therefore execute before that class's own field
	''' initializers and constructor body have run.
	''' </summary>
	Public Sub New(application As GplApplication)
		MyBase.New(application)
		m_InitializationMethods = New List(Of Action(Of IList(Of IDisplayableObject)))()
		m_SetupMethods = New Dictionary(Of Type, Action(Of IDisplayableObject))()
		RegisterTreeInitializationMethods()
		RegisterDisplayableObjectSetupMethods()
		InitializeResourceTree()
	End Sub

	#Region "Resource tree initialization"

	''' <summary>
	''' Registration order becomes the order of the top-level nodes, because every delegate appends
	''' to the same list. An override can call the base and then RegisterTreeInitializationMethod to
	''' add nodes after these, or skip the base to replace the whole set.
	''' </summary>
	Protected Overridable Sub RegisterTreeInitializationMethods()
		RegisterTreeInitializationMethod(AddressOf InitializeTreeObjectValues)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeIOs)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeLightAndSunblind)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeNetworkObjects)
		RegisterTreeInitializationMethod(AddressOf InitializeTreePidLoops)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeTimers)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeScheduleAndCalendars)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeVAV)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeSystem)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeLCD)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeInternalVariables)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeComSensors)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeTrendLogs)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeNotificationClasses)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeEmailAccounts)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeMultiSensors)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeModbus)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeSubnetExtensions)
		RegisterTreeInitializationMethod(AddressOf InitializeTreePreConfigurations)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeConfigurationVariables)
		RegisterTreeInitializationMethod(AddressOf InitializeTreeENVYSIONDataTree)
	End Sub

	''' <summary>
	''' Appends without checking. The list accepts duplicates, so registering the same delegate
	''' twice builds its nodes twice.
	''' </summary>
	Protected Sub RegisterTreeInitializationMethod(ByVal method As Action(Of IList(Of IDisplayableObject)))
		m_InitializationMethods.Add(method)
	End Sub

	''' <summary>
	''' Passes the inherited DisplayableObjects list to each registered delegate in turn. A delegate
	''' that adds nothing, such as InitializeTreePreConfigurations, leaves the list unchanged.
	''' </summary>
	Protected Overridable Sub InitializeResourceTree()
		For Each Init As Action(Of IList(Of IDisplayableObject)) In m_InitializationMethods
			Init(DisplayableObjects)
		Next Init
	End Sub

	''' <summary>
	''' Object Values is a plain folder holding three resource groups, one for each value resource
	''' type. Each group is tied to the project's ResourceManager together with its resource type.
	''' </summary>
	Protected Overridable Sub InitializeTreeObjectValues(ByVal tree As IList(Of IDisplayableObject))
		Dim objectValues As DisplayableObjectGroup = New DisplayableObjectGroup(Me, "Object Values")
		Dim analogValues As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(objectValues, "Analog Values", GetType(BacnetIPAnalogValueResource), Application.ProjectManager.Project.ResourceManager)
		Dim binaryValues As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(objectValues, "Binary Values", GetType(BacnetIPBinaryValueResource), Application.ProjectManager.Project.ResourceManager)
		Dim multiStatevalues As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(objectValues, "Multi State Values", GetType(BacnetIPMultiStateValueResource), Application.ProjectManager.Project.ResourceManager)

		' The folder enters the tree before its children are attached. The three groups take the
		' folder, not Me, as parent.
		tree.Add(objectValues)
		objectValues.DisplayableObjects.AddRange({analogValues, binaryValues, multiStatevalues})
	End Sub

	''' <summary>
	''' The IO component comes from the device template of the IP platform, and the cast assumes
	''' DevicePlatform is an IPPlatform. When the template has no IO component, no IO Modules node
	''' appears at all.
	''' </summary>
	Protected Overridable Sub InitializeTreeIOs(ByVal tree As IList(Of IDisplayableObject))
		Dim IOModuleComponent As IIOModuleComponent = CType(CType(Application.DevicePlatform, IPPlatform).DeviceTemplate.GetComponent(GetType(IIOModuleComponent)), IIOModuleComponent)

		If IOModuleComponent IsNot Nothing Then
			If IOModuleComponent.HasInternalModule Then
				' When the template has an internal module, an inactive IO module resource at
				' index 0 is requested, given the template's internal module id and saved.
				' SetupHardwareIOModuleObject later compares against the same id to block removal
				' of that module.
				Dim internalModule As BacnetIPIOModuleResource = CType(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(BacnetIPIOModuleResource), 0), BacnetIPIOModuleResource)

				internalModule.ModuleId.Value = IOModuleComponent.InternalModuleId
				internalModule.Save()
			End If

			Dim ioModules As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "IO Modules", GetType(BacnetIPIOModuleResource), Application.ProjectManager.Project.ResourceManager)

			' Adding is offered only when the template is not internal-only, and then for one
			' module at a time, since adding several at once is turned off.
			ioModules.SupportsAdd = Not IOModuleComponent.InternalOnly
			ioModules.SupportsAddMultiple = False
			tree.Add(ioModules)
		End If
	End Sub

	Protected Overridable Sub InitializeTreeLightAndSunblind(ByVal tree As IList(Of IDisplayableObject))
		' The component is looked up by name rather than by interface type. A missing component
		' leaves the node out of the tree.
		Dim lightAndSunblindComponent As DeviceTemplateComponent = CType(Application.DevicePlatform, IPPlatform).DeviceTemplate.GetComponent("BacnetLightAndSunblindModule")

		If lightAndSunblindComponent IsNot Nothing Then
			Dim lightAndSunblind As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "Light Sunblind Modules", GetType(BacnetIPLightAndSunblindModuleResource), Application.ProjectManager.Project.ResourceManager)

			lightAndSunblind.SupportsAddMultiple = False
			tree.Add(lightAndSunblind)
		End If
	End Sub

	''' <summary>
	''' Network Objects holds two groups over network value resources: Values and Devices. Each
	''' group gets a discovery action under a different key, and GetDisplayControl later splits the
	''' same network values between them by whether they have a remote device.
	''' </summary>
	Protected Overridable Sub InitializeTreeNetworkObjects(ByVal tree As IList(Of IDisplayableObject))
		Dim networkObject As DisplayableObjectGroup = New DisplayableObjectGroup(Me, "Network Objects")

		tree.Add(networkObject)

		Dim networkValues As BacnetIPDisplayableNetworkValueResourceGroup = New BacnetIPDisplayableNetworkValueResourceGroup(Me, "Values", GetType(BacnetIPNetworkValueResource), Application.ProjectManager.Project.ResourceManager)

		' The dynamic key makes OnDiscoverRemoteObjects add the discovered objects without
		' creating remote device resources.
		networkValues.Actions.Add(New DisplayableObjectAction(DiscoverDynamicRemoteObjectsActionName, DiscoverRemoteObjectsActionText, GplApplication.GetApplicationImage("Zoom"), AddressOf OnDiscoverRemoteObjects))

		Dim devices As BacnetIPDisplayableRemoteDeviceResourceGroup = New BacnetIPDisplayableRemoteDeviceResourceGroup(Me, "Devices", GetType(BacnetIPRemoteDeviceResource), Application.ProjectManager.Project.ResourceManager)


		' The static key makes discovered objects attach to a remote device resource, which is
		' reused or created for each device instance.
		devices.Actions.Add(New DisplayableObjectAction(DiscoverStaticRemoteObjectsActionName, DiscoverRemoteObjectsActionText, GplApplication.GetApplicationImage("Zoom"), AddressOf OnDiscoverRemoteObjects))

		networkObject.DisplayableObjects.Add(networkValues)
		networkObject.DisplayableObjects.Add(devices)
	End Sub

	Protected Overridable Sub InitializeTreePidLoops(ByVal tree As IList(Of IDisplayableObject))
		Dim pidLoops As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "Pid Loops", GetType(BacnetIPPidResource), Application.ProjectManager.Project.ResourceManager)

		tree.Add(pidLoops)
	End Sub

	Protected Overridable Sub InitializeTreeTimers(ByVal tree As IList(Of IDisplayableObject))
		Dim timers As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "Timers", GetType(BacnetIPTimerResource), Application.ProjectManager.Project.ResourceManager)

		tree.Add(timers)
	End Sub

	''' <summary>
	''' Calendars are added before Schedules, which fixes their order in the tree.
	''' </summary>
	Protected Overridable Sub InitializeTreeScheduleAndCalendars(ByVal tree As IList(Of IDisplayableObject))
		Dim calendars As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "Calendars", GetType(BacnetIPCalendarResource), Application.ProjectManager.Project.ResourceManager)

		tree.Add(calendars)

		Dim schedules As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "Schedules", GetType(BacnetIPScheduleResource), Application.ProjectManager.Project.ResourceManager)

		tree.Add(schedules)
	End Sub

	Protected Overridable Sub InitializeTreeVAV(ByVal tree As IList(Of IDisplayableObject))
		' The VAV folder appears only when the platform reports the VAV requirement. Unlike the
		' other sections, it shows three individual resources rather than resource groups.
		If Application.DevicePlatform.SupportsRequirement("VAV") Then

			Dim VAV As DisplayableObjectGroup = New DisplayableObjectGroup(Me, "VAV")
			' Each of the three VAV nodes reuses the project's existing resource, and one is
			' created only when none exists yet.
			Dim resources As ResourceManager = Application.ProjectManager.Project.ResourceManager
			Dim existingOrNew As Func(Of Type, ResourceUsageInfo) = Function(resourceType) If(resources.GetResources(resourceType, True).FirstOrDefault(), resources.CreateNextResource(resourceType, Nothing))
			' Each IPDisplayableResource wraps its resource with the VAV folder as parent. They
			' are attached in position, command, pressure order.
			Dim actuatorPosition As IPDisplayableResource = New IPDisplayableResource(VAV, existingOrNew(GetType(BacnetIPVavActuatorPositionResource)))
			Dim actuatorCommand As IPDisplayableResource = New IPDisplayableResource(VAV, existingOrNew(GetType(BacnetIPVavActuatorCommandResource)))
			Dim pressureDiffResource As IPDisplayableResource = New IPDisplayableResource(VAV, existingOrNew(GetType(BacnetIPVavDiffPressureResource)))

			VAV.DisplayableObjects.AddRange({actuatorPosition, actuatorCommand, pressureDiffResource})
			tree.Add(VAV)
		End If
	End Sub

	Protected Overridable Sub InitializeTreeSystem(ByVal tree As IList(Of IDisplayableObject))
		' Requests the inactive device resource at index 0 before building the System group.
		' SetupDeviceObject then makes that device object impossible to remove, reformat or
		' rename.
		Me.Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(BacnetIPDeviceResource), 0)
		Dim systemGroup As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "System", GetType(BacnetIPDeviceResource), Application.ProjectManager.Project.ResourceManager)
		tree.Add(systemGroup)
	End Sub

	Protected Overridable Sub InitializeTreeLCD(ByVal tree As IList(Of IDisplayableObject))
		Dim LCDComponent As DeviceTemplateComponent = CType(Application.DevicePlatform, IPPlatform).DeviceTemplate.GetComponent("Lcd")
		If LCDComponent IsNot Nothing Then
			' The LCD group allows one item at a time, like the IO modules group, and appears only
			' when the template has an Lcd component.
			Dim LCDResourceGroup As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "LCD", GetType(IPLcdScreenResource), Application.ProjectManager.Project.ResourceManager)
			LCDResourceGroup.SupportsAddMultiple = False
			tree.Add(LCDResourceGroup)
		End If
	End Sub


	Protected Overridable Sub InitializeTreeInternalVariables(ByVal tree As IList(Of IDisplayableObject))
		Dim internalVariables As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "Internal Variables", GetType(InternalVariableResource), Application.ProjectManager.Project.ResourceManager)

		tree.Add(internalVariables)
	End Sub



	Protected Overridable Sub InitializeTreeComSensors(ByVal tree As IList(Of IDisplayableObject))
		Dim smartVueComponent As DeviceTemplateComponent = CType(Application.DevicePlatform, IPPlatform).DeviceTemplate.GetComponent("SmartVueModule")

		If smartVueComponent IsNot Nothing Then
			' The ComSensors group holds SmartVue module resources and depends on a SmartVueModule
			' component in the template.
			Dim ComSensorResourceGroup As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "ComSensors", GetType(IPSmartVueModuleResource), Application.ProjectManager.Project.ResourceManager)
			tree.Add(ComSensorResourceGroup)
		End If
	End Sub

	Protected Overridable Sub InitializeTreeTrendLogs(ByVal tree As IList(Of IDisplayableObject))
		Dim trendLogs As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "Trend Logs", GetType(BacnetIPTrendLogResource), Application.ProjectManager.Project.ResourceManager)

		' Trend logs cannot be added from this group. SetupTrendLogObject also blocks removing or
		' reformatting each log.
		trendLogs.SupportsAdd = False
		tree.Add(trendLogs)
	End Sub

	Protected Overridable Sub InitializeTreeNotificationClasses(ByVal tree As IList(Of IDisplayableObject))
		Dim notificationClasses As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "Notification Classes", GetType(BacnetIPNotificationClassResource), Application.ProjectManager.Project.ResourceManager)

		tree.Add(notificationClasses)
	End Sub

	Protected Overridable Sub InitializeTreeEmailAccounts(ByVal tree As IList(Of IDisplayableObject))
		Dim emailAccounts As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "Email Accounts", GetType(IPEmailAccountResource), Application.ProjectManager.Project.ResourceManager)
		tree.Add(emailAccounts)
	End Sub

	Protected Overridable Sub InitializeTreeMultiSensors(ByVal tree As IList(Of IDisplayableObject))
		Dim multiSensorComponent As DeviceTemplateComponent = CType(Application.DevicePlatform, IPPlatform).DeviceTemplate.GetComponent("MultiSensor")

		If multiSensorComponent IsNot Nothing Then
			' The group appears only when the template has a MultiSensor component.
			Dim multiSensorResourceGroup As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "Multi Sensors", GetType(IPMultiSensorResource), Application.ProjectManager.Project.ResourceManager)
			tree.Add(multiSensorResourceGroup)
		End If
	End Sub

	Protected Overridable Sub InitializeTreeModbus(ByVal tree As IList(Of IDisplayableObject))
		' Modbus support is decided by IPModbusDeviceResource for the IP platform, not by a named
		' template component. The folder is added to the tree first, then the RS-485 networks
		' group and the devices group, in that order.
		If IPModbusDeviceResource.IsSupportedByPlatform(CType(Application.DevicePlatform, IPPlatform)) Then

			Dim modbusObject As DisplayableObjectGroup = New DisplayableObjectGroup(Me, "Modbus")
			tree.Add(modbusObject)

			Dim modbusRS485Networks As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "RS-485 Networks", GetType(IPModbusRS485NetworkResource), Application.ProjectManager.Project.ResourceManager)

			modbusObject.DisplayableObjects.Add(modbusRS485Networks)

			Dim modbusDevices As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(modbusObject, "Devices", GetType(IPModbusDeviceResource), Application.ProjectManager.Project.ResourceManager)

			modbusObject.DisplayableObjects.Add(modbusDevices)
		End If
	End Sub

	Protected Overridable Sub InitializeTreeSubnetExtensions(ByVal tree As IList(Of IDisplayableObject))
		Dim extensionComponent As DeviceTemplateComponent = CType(Application.DevicePlatform, IPPlatform).DeviceTemplate.GetComponent("GenericExtension")

		If extensionComponent IsNot Nothing Then
			' Subnet extensions allow one item at a time and depend on the GenericExtension
			' component.
			Dim extensionResourceGroup As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(Me, "Subnet Extensions", GetType(IPGenericExtensionResource), Application.ProjectManager.Project.ResourceManager)

			extensionResourceGroup.SupportsAddMultiple = False
			tree.Add(extensionResourceGroup)
		End If
	End Sub

	''' <summary>
	''' Adds nothing here. Because it is registered between subnet extensions and configuration
	''' variables, any nodes an override adds land at that position in the tree.
	''' </summary>
	Protected Overridable Sub InitializeTreePreConfigurations(tree As IList(Of IDisplayableObject))
	End Sub

	Protected Overridable Sub InitializeTreeConfigurationVariables(ByVal tree As IList(Of IDisplayableObject))
		' The variable container shows variables of type LiveBacnetVariable from the project's
		' VariableManager, the same type OnAddNewLiveVariable creates. It is initialized before it
		' enters the tree.
		Dim configurationVariables As DisplayableVariableTreeContainer = New DisplayableVariableTreeContainer(Me, Application.ProjectManager.Project.VariableManager, "Configuration Variables", GetType(LiveBacnetVariable))
		configurationVariables.Initialize()
		tree.Add(configurationVariables)

	End Sub

	Protected Overridable Sub InitializeTreeENVYSIONDataTree(ByVal tree As IList(Of IDisplayableObject))
		Dim ENVYSIONDatatreeComponent As DeviceTemplateComponent = CType(Application.DevicePlatform, IPPlatform).DeviceTemplate.GetComponent("LogicalTree")

		If ENVYSIONDatatreeComponent IsNot Nothing Then
			' With a LogicalTree component, the inactive LogicalTreeResource at index 0 is
			' requested and wrapped in one logical tree node. The logical tree multi-selection
			' actions and ShouldRemoveDisplayableResourceOnResourceRemoval act on objects beneath
			' this node.
			Dim logicalTreeManager As LogicalTreeResource = CType(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(LogicalTreeResource), 0), LogicalTreeResource)
			Dim logicalTreeNode As IPDisplayableLogicalTree = New IPDisplayableLogicalTree(Me, "ECLYPSE Designer Data Tree", logicalTreeManager)

			tree.Add(logicalTreeNode)
		End If

	End Sub
#End Region

	#Region "Displayable object setup"

	''' <summary>
	''' Keys are exact types or interfaces. A type registered here wins over a registration for one
	''' of its base types, because lookup tries the most derived type first. The four light and
	''' sunblind types share one delegate, which decides by container type. Each delegate's
	''' parameter is narrower than IDisplayableObject, so the conversion casts on call, and a
	''' delegate must only be reached with objects of its parameter type.
	''' </summary>
	Protected Overridable Sub RegisterDisplayableObjectSetupMethods()
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPPidAnalogValueResource), AddressOf SetupPidAnalogValueObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPObjectValueResource), AddressOf SetupValueObjects)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPHardwareInputResource), AddressOf SetupHardwareInputObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPHardwareOutputResource), AddressOf SetupHardwareOutputObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPFloatingOutputResource), AddressOf SetupFloatingOutputObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPIOModuleResource), AddressOf SetupHardwareIOModuleObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPNetworkValueResource), AddressOf SetupNetworkValueObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPRemoteDeviceResource), AddressOf SetupRemoteDeviceObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPPidResource), AddressOf SetupPidLoopObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPTimerResource), AddressOf SetupTimerObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPCalendarResource), AddressOf SetupCalendarObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPScheduleResource), AddressOf SetupScheduleObject)
		RegisterDisplayableObjectSetupMethod(GetType(InternalVariableResource), AddressOf SetupInternalVariableObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPTrendLogResource), AddressOf SetupTrendLogObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPNotificationClassResource), AddressOf SetupNotificationClassObject)
		RegisterDisplayableObjectSetupMethod(GetType(IPModbusDeviceResource), AddressOf SetupModbusDeviceObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPDeviceResource), AddressOf SetupDeviceObject)
		RegisterDisplayableObjectSetupMethod(GetType(IPSmartVueModuleResource), AddressOf SetupSmartVueModuleObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPSmartVueObjectResource), AddressOf SetupSmartVueBacnetObject)
		RegisterDisplayableObjectSetupMethod(GetType(IPEmailAccountResource), AddressOf SetupEmailAcount)
		RegisterDisplayableObjectSetupMethod(GetType(IPMultiSensorResource), AddressOf SetupMultiSensor)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPMultiSensorObjectResource), AddressOf SetupMultiSensorObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPSunblindOutputObjectResource), AddressOf SetupSunblindOutputObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPLightAndSunblindModuleResource), AddressOf SetupLightAndSunblindModuleObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPLightOutputResource), AddressOf SetupLightAndSunblindModuleObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPSunblindOutputResource), AddressOf SetupLightAndSunblindModuleObject)
		RegisterDisplayableObjectSetupMethod(GetType(BacnetIPLightAndSunblindModuleInputResource), AddressOf SetupLightAndSunblindModuleObject)
		RegisterDisplayableObjectSetupMethod(GetType(IPGenericExtensionResource), AddressOf SetupGenericExtensionObject)
		RegisterDisplayableObjectSetupMethod(GetType(IPLcdScreenResource), AddressOf SetupLcdScreenObject)
		RegisterDisplayableObjectSetupMethod(GetType(IPModbusRS485NetworkResource), AddressOf SetupModbusRS485NetworkObject)
		RegisterDisplayableObjectSetupMethod(GetType(PreConfiguration), AddressOf SetupPreConfigurationObject)

	End Sub

	''' <summary>
	''' Dictionary.Add throws ArgumentException on a duplicate key, so each type can be registered
	''' only once. A derived class that extends RegisterDisplayableObjectSetupMethods must not
	''' register a type the base already registered.
	''' </summary>
	Public Sub RegisterDisplayableObjectSetupMethod(ByVal objectType As Type, ByVal setupMethod As Action(Of IDisplayableObject))
		m_SetupMethods.Add(objectType, setupMethod)
	End Sub
#End Region

	#Region "Property editor management"

	Private Function IDisplayControlProvider_GetDisplayControl(ByVal obj As Braretix.Network.Win.ObjectTree.IDisplayableObject) As System.Windows.Forms.Control Implements Braretix.Network.Win.ObjectTree.IDisplayControlProvider.GetDisplayControl
		' Any DisplayableObjectGroup, whether a resource group or a plain folder, gets a summary
		' grid. Everything else gets a property editor.
		If TypeOf obj Is DisplayableObjectGroup Then
			Dim summary As BacnetIPResourcesSummary = New BacnetIPResourcesSummary(Application, obj)

			If TypeOf obj Is BacnetIPDisplayableNetworkValueResourceGroup Then
				' The Values summary lists only network values with no remote device.
				summary.FilterDelegate = Function(resource) TypeOf resource Is BacnetIPNetworkValueResource AndAlso CType(resource, BacnetIPNetworkValueResource).GetRemoteDeviceResource() Is Nothing
			ElseIf TypeOf obj Is BacnetIPDisplayableRemoteDeviceResourceGroup Then
				' The Devices summary lists only network values tied to a remote device.
				summary.FilterDelegate = Function(resource) TypeOf resource Is BacnetIPNetworkValueResource AndAlso CType(resource, BacnetIPNetworkValueResource).GetRemoteDeviceResource() IsNot Nothing
			End If

			Return summary
		End If

		' Non-group objects, including single resources and multi-selections, go to the editor
		' factory below.
		Return GetDynamicUIDisplayControl(obj)
	End Function

	''' <summary>
	''' Chooses an editor class by object type, attaches the customization handlers and returns the
	''' editor. Every path yields a control, because the plain PropertyContainerDynamicUI is used as
	''' a fallback.
	''' </summary>
	Private Function GetDynamicUIDisplayControl(obj As IDisplayableObject) As PropertyContainerDynamicUI
		Dim dynamicUI As PropertyContainerDynamicUI = Nothing

		If TypeOf obj Is MultiplePropertyContainerDisplayableObjects Then
			Dim dynamicConfiguration As BacnetIPMultiplePropertyContainerConfiguration = New BacnetIPMultiplePropertyContainerConfiguration(Application)

			' For a multi-selection, only members that are PropertyContainerDisplayableObject
			' contribute their containers. OfType silently drops any other selected object.
			dynamicConfiguration.PropertyContainers.AddRange(CType(obj, MultiplePropertyContainerDisplayableObjects).DisplayableObjects.OfType(Of PropertyContainerDisplayableObject).Select(Function(o) o.Container))
			dynamicUI = dynamicConfiguration

		ElseIf TypeOf obj Is DisplayableResource Then
			Dim resourceObject As DisplayableResource = CType(obj, DisplayableResource)

			' Select Case True checks the cases from top to bottom and takes the first true one,
			' so their order decides the editor when a resource matches more than one type. The
			' first case tests Resource and the rest test Container.
			Select Case True
				Case TypeOf (resourceObject.Resource) Is BacnetIPHardwareInputResource
					dynamicUI = New BacnetIPHardwareInputConfiguration(Application)
				Case TypeOf (resourceObject.Container) Is BacnetIPHardwareOutputResource
					dynamicUI = New BacnetIPHardwareOutputConfiguration(Application)
				Case TypeOf (resourceObject.Container) Is BacnetIPFloatingOutputResource
					dynamicUI = New BacnetIPFloatingOutputConfiguration(Application)
				Case TypeOf (resourceObject.Container) Is BacnetIPNetworkValueResource
					dynamicUI = New BacnetIPNetworkValueConfiguration(Application)
				Case TypeOf (resourceObject.Container) Is BacnetIPRemoteDeviceResource
					dynamicUI = New BacnetIPRemoteDeviceConfiguration()
				Case TypeOf (resourceObject.Container) Is BacnetIPLightAndSunblindModuleResource
					dynamicUI = New BacnetIPLightAndSunblindModuleConfiguration(Application)
				Case TypeOf (resourceObject.Container) Is BacnetIPLightOutputResource
					dynamicUI = New BacnetIPLightOutputConfiguration(Application)
				Case TypeOf (resourceObject.Container) Is IPGenericExtensionResource
					dynamicUI = New BacnetIPGenericExtensionConfiguration(Application)
				Case TypeOf (resourceObject.Container) Is IPModbusRS485NetworkResource
					dynamicUI = New IPModbusRS485NetworkConfiguration(Application)
				Case TypeOf (resourceObject.Container) Is IPModbusDeviceResource
					dynamicUI = New IPModbusDeviceConfiguration(Application)
			End Select
		End If

		' Resources that match no case, and objects that are neither multi-selections nor
		' resources, get the generic editor.
		If dynamicUI Is Nothing Then
			dynamicUI = New PropertyContainerDynamicUI()
		End If

		' Handlers are attached after the editor is chosen, so specialized and fallback editors
		' receive the same set.
		RegisterDynamicUICustomizationHandlers(dynamicUI)
		Return dynamicUI
	End Function

	''' <summary>
	''' Handlers are added in a fixed order, with the overridable Modbus hook between the network
	''' value and remote device handlers. After the built-in handlers, each platform extension that
	''' is an IPUIPlatformExtension may add its own. Each call adds new handler instances, so
	''' calling it twice on one editor adds every handler twice.
	''' </summary>
	Public Overridable Sub RegisterDynamicUICustomizationHandlers(ByVal dynamicUIControl As PropertyContainerDynamicUI)
		dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUICovPropertiesValidationCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUIAlarmVariablePickerCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUIAlarmPropertiesValidationCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUIAlarmNotificationLinkCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUIAlarmFaultConfigLinkCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUILookupTableCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUIFormatLinkCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUIEmailRecipientAccountLinkCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUILcdGroupCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUILcdLineEditorCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUINetworkValueCustomizationHandler(dynamicUIControl))
		RegisterModbusDynamicUICustomizationHandlers(dynamicUIControl)
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUIRemoteDeviceCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartVueModuleCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUITrendLogDescriptionCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUIResourceReferenceCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUISimpleVariableCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUIPowerListMemberChangingCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUIEngineeringUnitEditorCustomizationHandler(dynamicUIControl))
		dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUIObjectUnitRecentUnitsConfigCustomizationHandler(dynamicUIControl, Application.UIPlatform.RecentUnitManager))

		For Each ext As UIPlatformExtension In Application.UIPlatform.GetPlatformExtensions()
			Dim ipExt As IPUIPlatformExtension = TryCast(ext, IPUIPlatformExtension)

			If ipExt IsNot Nothing Then
				ipExt.RegisterDynamicUICustomizationHandlers(dynamicUIControl)
			End If
		Next ext
	End Sub

	''' <summary>
	''' Overridable, so a derived class can replace or extend the single Modbus point handler
	''' without changing the rest of the list.
	''' </summary>
	Protected Overridable Sub RegisterModbusDynamicUICustomizationHandlers(ByVal dynamicUIControl As PropertyContainerDynamicUI)
		dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUIModbusPointCustomizationHandler(dynamicUIControl))
	End Sub

	''' <summary>
	''' Runs the matching setup delegate before the base class handles the addition. A
	''' DisplayableResource is looked up by the type of its Resource, and a
	''' PropertyContainerDisplayableObject by the type of its Container. Objects of neither kind,
	''' such as groups, get no setup. The DisplayableResource test comes first, so a resource object
	''' is keyed by Resource even though it can also be treated as a
	''' PropertyContainerDisplayableObject, as SetupDeviceObject does.
	''' </summary>
	Protected Overrides Sub OnObjectAdded(ByVal e As DisplayableObjectEventArgs)
		Dim setupMethod As Action(Of IDisplayableObject) = Nothing

		If TypeOf e.Object Is DisplayableResource Then
			setupMethod = GetSetupMethodForDisplayableObject(CType(e.Object, DisplayableResource).Resource.GetType())
		ElseIf TypeOf e.Object Is PropertyContainerDisplayableObject Then
			setupMethod = GetSetupMethodForDisplayableObject(CType(e.Object, PropertyContainerDisplayableObject).Container.GetType())
		End If

		If setupMethod IsNot Nothing Then
			setupMethod(e.Object)
		End If

		MyBase.OnObjectAdded(e)
	End Sub

	''' <summary>
	''' Walks from the given type up through BaseType until a delegate is found or the chain ends.
	''' At each level the exact type is tried first, then every interface of that type.
	''' GetInterfaces also returns inherited interfaces, so an interface registration can match at
	''' the first level, ahead of a base class registration. Example: an unregistered type whose
	''' base is BacnetIPObjectValueResource finds nothing at its own level, then matches
	''' SetupValueObjects one level up. No match returns Nothing.
	''' </summary>
	Private Function GetSetupMethodForDisplayableObject(ByVal setupMethodAssociatedType As Type) As Action(Of IDisplayableObject)
		Dim resourceType As Type = setupMethodAssociatedType
		Dim setupMethod As Action(Of IDisplayableObject) = Nothing

		Do While resourceType IsNot Nothing AndAlso setupMethod Is Nothing
			'Look for the current type and its base types
			If Not m_SetupMethods.TryGetValue(resourceType, setupMethod) Then
				'Look for an interface type
				For Each intf As Type In resourceType.GetInterfaces()
					' Exit For keeps the first interface that matches. The order GetInterfaces
					' returns is not fixed, so a type with two registered interfaces has no
					' defined winner.
					If m_SetupMethods.TryGetValue(intf, setupMethod) Then
						Exit For
					End If
				Next intf
			End If

			' Moving to BaseType also ends the loop after Object, whose BaseType is Nothing.
			resourceType = resourceType.BaseType
		Loop

		Return setupMethod
	End Function

	#Region "Setup methods by Displayable objects"
	Private Sub SetupBacnetObjectResource(displayableResource As DisplayableResource)
		' The key check keeps the action from being added twice if setup runs more than once on
		' the same object. The presence of this action is also what SupportsToCreateLiveVariable
		' reports.
		If displayableResource.Actions.GetActionByKey(CreateLiveVariableActionKey) Is Nothing Then
			displayableResource.Actions.Add(New DisplayableObjectAction(CreateLiveVariableActionKey, "Create Live Configuration Variable...", Braretix.Network.Win.Runtime.ResourceImageManager.GetResourceImage("AddLiveVariable"), AddressOf OnAddNewLiveVariable) With {.BeginGroup = True})
		End If
	End Sub

	''' <summary>
	''' Value objects can be removed, reformatted and imported or exported, and they offer live
	''' variable creation.
	''' </summary>
	Private Sub SetupValueObjects(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = True
		displayableResource.SupportsImportExport = True

		SetupBacnetObjectResource(displayableResource)

	End Sub

	''' <summary>
	''' Hardware inputs, like the hardware outputs below, cannot be removed here but otherwise match
	''' value objects, live variable action included.
	''' </summary>
	Private Sub SetupHardwareInputObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = False
		displayableResource.SupportsChangeFormat = True
		displayableResource.SupportsImportExport = True

		SetupBacnetObjectResource(displayableResource)

	End Sub

	Private Sub SetupHardwareOutputObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = False
		displayableResource.SupportsChangeFormat = True
		displayableResource.SupportsImportExport = True

		SetupBacnetObjectResource(displayableResource)
	End Sub

	''' <summary>
	''' Floating outputs get neither the live variable action nor the import/export flag.
	''' </summary>
	Private Sub SetupFloatingOutputObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = True
	End Sub

	''' <summary>
	''' The removal flag is first set to True and later replaced by the module id comparison. The
	''' Add Floating Pair action is enabled through OnQueryAddIOModuleFloatingOutputs.
	''' </summary>
	Private Sub SetupHardwareIOModuleObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = False
		displayableResource.Actions.Add(New DisplayableObjectAction("AddFloatingPair", "Add Floating Pair", GetFloatingPairImage(), AddressOf OnAddIOModuleFloatingOutputs, AddressOf OnQueryAddIOModuleFloatingOutputs) With {.BeginGroup = True})

		' Assumes the template has an IO module component. InitializeTreeIOs shows the IO modules
		' section only when it does.
		Dim iIoModuleComponent As IIOModuleComponent = DirectCast(CType(Application.DevicePlatform, IPPlatform).DeviceTemplate.GetComponent(GetType(IIOModuleComponent)), IIOModuleComponent)

		' A module whose ModuleId equals the template's InternalModuleId cannot be removed; any
		' other module can.
		displayableResource.SupportsRemove = CType(displayableResource.Resource, BacnetIPIOModuleResource).ModuleId.Value <> iIoModuleComponent.InternalModuleId

	End Sub

	Private Function GetFloatingPairImage() As Image
		' Uses the block shape declared in the ResourceBlockInfo attribute on
		' BacnetIPFloatingOutputResource. Indexing with (0) requires that attribute to be present.
		Dim resourceBlockInfo As ResourceBlockInfoAttribute = CType(GetType(BacnetIPFloatingOutputResource).GetCustomAttributes(GetType(ResourceBlockInfoAttribute), True)(0), ResourceBlockInfoAttribute)
		Dim baseShape As Image = DirectCast(resourceBlockInfo.Block, Shape).GetImage()

		' baseShape is passed to GetConvertedImage through CustomizablePropertyManager, and
		' whatever baseShape holds afterwards is returned.
		CustomizablePropertyManager.TryInvokeFunction(GetType(Shape), "GetConvertedImage", baseShape, resourceBlockInfo.Block, baseShape)

		Return baseShape
	End Function

	Private Sub SetupNetworkValueObject(ByVal displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = True
		displayableResource.SupportsImportExport = True
		' Duplicate is inserted first in the menu. It is enabled only for values with no remote
		' device, as decided by OnQueryDuplicateNetWorkValue.
		displayableResource.Actions.Insert(0, New DisplayableObjectAction("Duplicate", "Duplicate...", GplApplication.GetApplicationImage("Copy"), AddressOf OnDuplicateNetWorkValue, AddressOf OnQueryDuplicateNetWorkValue))
	End Sub

	Private Sub SetupRemoteDeviceObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		' Duplicate goes first. The other actions are placed relative to existing keys: Add Remote
		' Object after Delete, discovery after Add Remote Object, and both template actions before
		' BindToNewConfigurationVariableGroup.
		displayableResource.Actions.Insert(0, New DisplayableObjectAction("Duplicate", "Duplicate...", GplApplication.GetApplicationImage("Copy"), AddressOf OnDuplicateRemoteDevice))
		displayableResource.Actions.InsertAfter("Delete", New DisplayableObjectAction(AddRemoteObjectActionName, AddRemoteObjectActionText, GplApplication.GetApplicationImage("Plus"), AddressOf OnAddRemoteObject) With {.BeginGroup = True})
		' Started from a device node, discovery runs in single-device mode, and the static key
		' attaches the objects found to a remote device resource.
		displayableResource.Actions.InsertAfter(AddRemoteObjectActionName, New DisplayableObjectAction(DiscoverStaticRemoteObjectsActionName, DiscoverRemoteObjectsActionText, GplApplication.GetApplicationImage("Zoom"), AddressOf OnDiscoverRemoteObjects))
		displayableResource.Actions.InsertBefore("BindToNewConfigurationVariableGroup", New DisplayableObjectAction(SaveAsRemoteDeviceTemplateActionName, SaveAsRemoteDeviceTemplateActionText, GplApplication.GetApplicationImage("CodeLibrary"), AddressOf OnSaveAsRemoteDeviceTemplateAction) With {.BeginGroup = True})
		displayableResource.Actions.InsertBefore("BindToNewConfigurationVariableGroup", New DisplayableObjectAction(LoadRemoteDeviceTemplateActionName, LoadRemoteDeviceTemplateActionText, GplApplication.GetApplicationImage("CodeLibrary"), AddressOf OnLoadRemoteDeviceTemplateAction))
	End Sub

	Private Sub SetupPidLoopObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = True
		displayableResource.SupportsImportExport = True
	End Sub

	''' <summary>
	''' PID analog values cannot be removed or reformatted, but they still offer live variable
	''' creation.
	''' </summary>
	Private Sub SetupPidAnalogValueObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = False
		displayableResource.SupportsChangeFormat = False

		SetupBacnetObjectResource(displayableResource)

	End Sub


	Private Sub SetupTimerObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = True
	End Sub

	Private Sub SetupCalendarObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = True
		' When sub-objects are supported, Build Calendar is inserted at the top, and the action
		' that used to be first, now at index 1, begins a new group. The live variable action is
		' added in both cases.
		If displayableResource.SupportsSubObjects Then
			displayableResource.Actions.Insert(0, New DisplayableObjectAction("ConfigureCalendar", "Build Calendar...", DirectCast(displayableResource.Resource, BacnetIPCalendarResource).GetImage(), AddressOf OnConfigureSchedulesAndCalendars))
			displayableResource.Actions(1).BeginGroup = True
		End If

		SetupBacnetObjectResource(displayableResource)
	End Sub

	''' <summary>
	''' Works like the calendar setup, but adds no live variable action.
	''' </summary>
	Private Sub SetupScheduleObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = True
		If displayableResource.SupportsSubObjects Then
			displayableResource.Actions.Insert(0, New DisplayableObjectAction("ConfigureSchedule", "Build Schedule...", DirectCast(displayableResource.Resource, BacnetIPScheduleResource).GetImage(), AddressOf OnConfigureSchedulesAndCalendars))
			displayableResource.Actions(1).BeginGroup = True
		End If
	End Sub

	Private Sub SetupInternalVariableObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = True
	End Sub

	''' <summary>
	''' Trend logs cannot be removed or reformatted.
	''' </summary>
	Private Sub SetupTrendLogObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = False
		displayableResource.SupportsChangeFormat = False
	End Sub

	''' <summary>
	''' Overridable, unlike most setup methods. When sub-objects are supported, the notification
	''' class's recipients list and email recipients list appear as two child collection groups, in
	''' that order.
	''' </summary>
	Protected Overridable Sub SetupNotificationClassObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = False

		If displayableResource.SupportsSubObjects Then
			Dim recipients As DisplayableObjectCollectionGroup(Of BacnetIPNotificationRecipient) = New DisplayablePropertyContainerCollectionGroup(Of BacnetIPNotificationRecipient)(displayableResource, "Recipients", CType(displayableResource.Resource, BacnetIPNotificationClassResource).Recipients.Value)

			displayableResource.DisplayableObjects.Add(recipients)

			Dim emailRecipients As DisplayableObjectCollectionGroup(Of BacnetIPEmailRecipient) = New DisplayablePropertyContainerCollectionGroup(Of BacnetIPEmailRecipient)(displayableResource, "Email Recipients", CType(displayableResource.Resource, BacnetIPNotificationClassResource).EmailRecipients.Value)

			displayableResource.DisplayableObjects.Add(emailRecipients)
		End If
	End Sub

	Private Sub SetupModbusDeviceObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = False

		If displayableResource.SupportsSubObjects Then
			Dim modbusDevices As DisplayableObjectCollectionGroup(Of IPModbusPoint) = New DisplayablePropertyContainerCollectionGroup(Of IPModbusPoint)(displayableResource, "Points", CType(displayableResource.Resource, IPModbusDeviceResource).Points.Value)
			' New points are not built as IPModbusPoint directly. The group's element type is
			' mapped through the platform's surrogate resolver and created with Activator, so the
			' resolved type needs a public parameterless constructor.
			modbusDevices.ElementCreationCallback = Function(group) CType(Activator.CreateInstance(Application.DevicePlatform.InheritedTypesSurrogateResolver.Resolve(group.ElementType)), IPModbusPoint)
			displayableResource.DisplayableObjects.Add(modbusDevices)
		End If
	End Sub

	Private Sub SetupDeviceObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = False
		displayableResource.SupportsChangeFormat = False
		' The device object cannot be removed, reformatted or renamed. The cast requires this
		' DisplayableResource to also be a PropertyContainerDisplayableObject.
		CType(displayableResource, PropertyContainerDisplayableObject).AllowRename = False


		' When sub-objects are supported, the time sync and UTC time sync recipient lists become
		' child groups, in that order.
		If displayableResource.SupportsSubObjects Then
			Dim timeSyncRecipients As DisplayableObjectCollectionGroup(Of BacnetIPRecipient) = New DisplayablePropertyContainerCollectionGroup(Of BacnetIPRecipient)(displayableResource, "Time Sync Recipients", CType(displayableResource.Resource, BacnetIPDeviceResource).TimeSyncRecipients.Value)

			Dim utcTimeSyncRecipients As DisplayableObjectCollectionGroup(Of BacnetIPRecipient) = New DisplayablePropertyContainerCollectionGroup(Of BacnetIPRecipient)(displayableResource, "UTC Time Sync Recipients", CType(displayableResource.Resource, BacnetIPDeviceResource).UtcTimeSyncRecipients.Value)

			displayableResource.DisplayableObjects.AddRange({timeSyncRecipients, utcTimeSyncRecipients})
		End If
	End Sub

	Private Sub SetupSmartVueModuleObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		If displayableResource.SupportsSubObjects Then
			' Configure Scenes goes first and shows the module's own image. The action that
			' follows it starts a new group.
			displayableResource.Actions.Insert(0, New DisplayableObjectAction("ConfigureSmartVueScenes", "Configure Scenes...", DirectCast(displayableResource.Resource, IPSmartVueModuleResource).GetImage(), AddressOf OnConfigureSmartVueScenes))
			displayableResource.Actions(1).BeginGroup = True
		End If
	End Sub

	''' <summary>
	''' SmartVue BACnet objects cannot be removed but can be reformatted, and they offer live
	''' variable creation.
	''' </summary>
	Private Sub SetupSmartVueBacnetObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = False
		displayableResource.SupportsChangeFormat = True
		SetupBacnetObjectResource(displayableResource)
	End Sub

	Private Sub SetupEmailAcount(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = False
		' The two email test actions, one from this PC and one from the device, are appended at
		' the end of the menu, starting a new group.
		displayableResource.Actions.Add(New DisplayableObjectAction("TestEmailAcountFromPC", "Test From This PC", Braretix.Network.Win.Runtime.ResourceImageManager.GetResourceImage("EmailFromPC"), AddressOf OnTestEmailAcountFromPC) With {.BeginGroup = True})
		displayableResource.Actions.Add(New DisplayableObjectAction("TestEmailAcountFromDevice", "Test From Device", Braretix.Network.Win.Runtime.ResourceImageManager.GetResourceImage("EmailFromDevice"), AddressOf OnTestEmailAcountFromDevice))
	End Sub


	Private Sub SetupMultiSensor(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = False
	End Sub

	Private Sub SetupSunblindOutputObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = False
		displayableResource.SupportsChangeFormat = False
	End Sub


	Private Sub SetupMultiSensorObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = False
		displayableResource.SupportsChangeFormat = True
	End Sub


	Private Sub SetupLightAndSunblindModuleObject(displayableResource As DisplayableResource)
		' Shared by the module, light output, sunblind output and module input types. Only an
		' object whose container is the module itself can be removed. Every other member is locked
		' against removal and reformatting and returns early. For the module, the reformat flag is
		' left as it was.
		If Not TypeOf (CType(displayableResource, PropertyContainerDisplayableObject).Container) Is BacnetIPLightAndSunblindModuleResource Then
			displayableResource.SupportsRemove = False
			displayableResource.SupportsChangeFormat = False
			Exit Sub
		End If

		displayableResource.SupportsRemove = True

	End Sub

	Private Sub SetupGenericExtensionObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
	End Sub

	Private Sub SetupLcdScreenObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = False
	End Sub

	Private Sub SetupModbusRS485NetworkObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.SupportsChangeFormat = False
	End Sub


	''' <summary>
	''' Only the element's image is set. The removal and reformat flags are left as they are.
	''' </summary>
	Private Sub SetupPreConfigurationObject(displayableElement As DisplayablePropertyContainerCollectionElement(Of PreConfiguration))
		displayableElement.Image = GplApplication.GetApplicationImage("PreConfiguration")
	End Sub

#End Region

	#End Region

#Region "Multiple objects"

	Protected Overrides Function IsMultiSelectable(ByVal obj As IDisplayableObject) As Boolean
		' Logical tree objects become multi-selectable in addition to whatever the base class
		' allows.
		If MyBase.IsMultiSelectable(obj) Then
			Return True
		End If

		Return TypeOf obj Is IDisplayableLogicalTreeObject
	End Function

	''' <summary>
	''' The three logical tree removal actions and the batch template load are added to every
	''' multi-selection. FilterOutUnapplicableMultipleSelectionActions then strips the ones that
	''' don't fit a given object, and IP extensions may add more.
	''' </summary>
	Protected Overrides Sub AddMultipleSelectionActions(ByVal actions As DisplayableObjectActionCollection)
		MyBase.AddMultipleSelectionActions(actions)
		actions.Add(New DisplayableObjectAction(RemoveLogicalTreeFoldersActionName, RemoveLogicalTreeFoldersActionText, GplApplication.GetApplicationImage("Delete"), AddressOf OnRemoveLogicalTreeFolders))
		actions.Add(New DisplayableObjectAction(RemoveLogicalTreeReferencesActionName, RemoveLogicalTreeReferencesActionText, GplApplication.GetApplicationImage("Delete"), AddressOf OnRemoveLogicalTreeReferences) With {.BeginGroup = True})
		actions.Add(New DisplayableObjectAction(RemoveLogicalTreeUnknownReferencesActionName, RemoveLogicalTreeUnknownReferencesActionText, GplApplication.GetApplicationImage("Delete"), AddressOf OnRemoveLogicalTreeUnknownReferences) With {.BeginGroup = True})
		' Load Device Template is inserted after Delete. OnQueryLoadRemoteDevicesTemplate enables
		' it only when every selected object is a remote device resource.
		actions.InsertAfter("Delete", New DisplayableObjectAction(LoadRemoteDeviceTemplateActionName, LoadRemoteDeviceTemplateActionText, GplApplication.GetApplicationImage("CodeLibrary"), AddressOf OnLoadRemoteDevicesTemplateAction, AddressOf OnQueryLoadRemoteDevicesTemplate) With {.BeginGroup = True})

		For Each ext As IPUIPlatformExtension In Application.UIPlatform.GetPlatformExtensions().OfType(Of IPUIPlatformExtension)()
			ext.AddMultipleSelectionActions(actions)
		Next ext
	End Sub

	''' <summary>
	''' Extensions filter first. Then each logical tree action is dropped unless obj fits it: a
	''' folder for removing folders, a node container for removing unknown references, and a known
	''' or unknown reference for removing references.
	''' </summary>
	Protected Overrides Sub FilterOutUnapplicableMultipleSelectionActions(ByVal obj As IDisplayableObject, ByVal actions As DisplayableObjectActionCollection)
		MyBase.FilterOutUnapplicableMultipleSelectionActions(obj, actions)

		For Each ext As IPUIPlatformExtension In Application.UIPlatform.GetPlatformExtensions().OfType(Of IPUIPlatformExtension)()
			ext.FilterOutUnapplicableMultipleSelectionActions(obj, actions)
		Next ext

		If Not TypeOf obj Is IPDisplayableLogicalTreeFolder Then
			actions.Remove(RemoveLogicalTreeFoldersActionName)
		End If

		If Not TypeOf obj Is IPDisplayableLogicalTreeNodeContainer Then
			actions.Remove(RemoveLogicalTreeUnknownReferencesActionName)
		End If

		If Not TypeOf obj Is IPDisplayableLogicalTreeObjectResource AndAlso Not TypeOf obj Is IPDisplayableLogicalTreeObjectResourceUnknown Then
			actions.Remove(RemoveLogicalTreeReferencesActionName)
		End If
	End Sub

	Public Overrides Function CreateMultipleSelectionObject(ByVal selectedObjects As List(Of IDisplayableObject)) As MultipleDisplayableObject
		' The base object is built first. The function-name variable carries it through the IP
		' additions below and is returned at the end.
		CreateMultipleSelectionObject = MyBase.CreateMultipleSelectionObject(selectedObjects)

		' Create Floating Pair is offered only for exactly two hardware outputs on the same
		' module. The module must report room for a floating pair, and both outputs must support
		' the floating signal type without already using it.
		If selectedObjects.Count = 2 AndAlso TypeOf selectedObjects(0) Is DisplayableResource AndAlso TypeOf CType(selectedObjects(0), DisplayableResource).Resource Is BacnetIPHardwareOutputResource AndAlso TypeOf selectedObjects(1) Is DisplayableResource AndAlso TypeOf CType(selectedObjects(1), DisplayableResource).Resource Is BacnetIPHardwareOutputResource Then
			Dim firstOutput As BacnetIPHardwareOutputResource = CType(CType(selectedObjects(0), DisplayableResource).Resource, BacnetIPHardwareOutputResource)
			Dim secondOutput As BacnetIPHardwareOutputResource = CType(CType(selectedObjects(1), DisplayableResource).Resource, BacnetIPHardwareOutputResource)
			Dim outputModule As BacnetIPIOModuleResource = firstOutput.GetModuleResource()

			If outputModule Is secondOutput.GetModuleResource() AndAlso outputModule.OutputAvailabilityForFloatingPair(False) AndAlso firstOutput.SupportsSignalType(BacnetIPOutputSignalType.Floating) AndAlso firstOutput.SignalType.Value <> BacnetIPOutputSignalType.Floating AndAlso secondOutput.SupportsSignalType(BacnetIPOutputSignalType.Floating) AndAlso secondOutput.SignalType.Value <> BacnetIPOutputSignalType.Floating Then


				Dim floatingPairAction As New DisplayableObjectAction("CreateFloatingPair", "Create Floating Pair", GetFloatingPairImage, AddressOf OnCreateFloatingPair) With {.BeginGroup = True}

				CType(CreateMultipleSelectionObject, DisplayableObject).Actions.Add(floatingPairAction)
			End If
		End If

		' Starts as True and turns False at the first member that is not a network value resource,
		' so an empty selection also passes.
		Dim isNetworkValues = True

		For Each obj In selectedObjects
			If Not TypeOf (obj) Is DisplayableResource OrElse Not TypeOf (CType(obj, DisplayableResource).Resource) Is BacnetIPNetworkValueResource Then
				isNetworkValues = False
			End If
		Next

		If isNetworkValues Then
			CType(CreateMultipleSelectionObject, DisplayableObject).Actions.Insert(0, New DisplayableObjectAction("DuplicateNetWorkValue", "Duplicate...", GplApplication.GetApplicationImage("Copy"), AddressOf OnDuplicateNetWorkValue))
		End If

		' Actions are sorted by weight, so their menu order does not depend on the order they were
		' added.
		CType(CreateMultipleSelectionObject, DisplayableObject).Actions.Sort(AddressOf DisplayableObjectActionCollection.OnSortActionsByWeight)
		Return CreateMultipleSelectionObject
	End Function

	''' <summary>
	''' Folder nodes are gathered before any removal, so the selection's list is not being
	''' enumerated while nodes disappear. Non-folders are ignored. Batch start and finish
	''' notifications wrap the removals, and Finally sends the finish even if a Remove throws. A
	''' selection with no folders sends no notifications.
	''' </summary>
	Private Sub OnRemoveLogicalTreeFolders(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		If TypeOf obj Is MultipleDisplayableObject Then
			Dim folders As List(Of ILogicalTreeNode) = New List(Of ILogicalTreeNode)()

			For Each fld As IPDisplayableLogicalTreeFolder In CType(obj, MultipleDisplayableObject).DisplayableObjects.OfType(Of IPDisplayableLogicalTreeFolder)()
				folders.Add(fld.TreeNode)
			Next fld

			If folders.Count <> 0 Then
				Try
					NotifyBatchUpdateStarted(EventArgs.Empty)

					For Each n In folders
						n.Remove()
					Next n
				Finally
					NotifyBatchUpdateFinished(EventArgs.Empty)
				End Try
			End If
		End If
	End Sub

	''' <summary>
	''' Known and unknown reference nodes are both gathered, known ones first. They are removed in
	''' one batch, wrapped in notifications the same way as folder removal.
	''' </summary>
	Private Sub OnRemoveLogicalTreeReferences(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		If TypeOf obj Is MultipleDisplayableObject Then
			Dim references As List(Of ILogicalTreeNode) = New List(Of ILogicalTreeNode)()

			For Each fld As IPDisplayableLogicalTreeObjectResource In CType(obj, MultipleDisplayableObject).DisplayableObjects.OfType(Of IPDisplayableLogicalTreeObjectResource)()
				references.Add(fld.TreeNode)
			Next fld

			For Each n As IPDisplayableLogicalTreeObjectResourceUnknown In CType(obj, MultipleDisplayableObject).DisplayableObjects.OfType(Of IPDisplayableLogicalTreeObjectResourceUnknown)()
				references.Add(n.TreeNode)
			Next n

			If references.Count <> 0 Then
				Try
					NotifyBatchUpdateStarted(EventArgs.Empty)

					For Each n In references
						n.Remove()
					Next n
				Finally
					NotifyBatchUpdateFinished(EventArgs.Empty)
				End Try
			End If
		End If
	End Sub

	''' <summary>
	''' For each selected node container, nodes whose resource references are missing are removed
	''' through the tree resource's binding helper. Unlike the other two handlers, this one sends
	''' the batch notifications even when no containers are selected.
	''' </summary>
	Private Sub OnRemoveLogicalTreeUnknownReferences(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		If TypeOf obj Is MultipleDisplayableObject Then

			Try
				NotifyBatchUpdateStarted(EventArgs.Empty)

				For Each ctnr As IPDisplayableLogicalTreeNodeContainer In CType(obj, MultipleDisplayableObject).DisplayableObjects.OfType(Of IPDisplayableLogicalTreeNodeContainer)()
					ctnr.TreeResource.ResourceBindingHelper.RemoveNodesWithMissingResourceReferences(ctnr.TreeNodeContainer)

				Next ctnr
			Finally
				NotifyBatchUpdateFinished(EventArgs.Empty)
			End Try
		End If
	End Sub

	Private Function OnQueryAddIOModuleFloatingOutputs(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject) As Boolean
		' Enables Add Floating Pair only while the module reports that a floating pair is
		' available.
		Return CType(CType(obj, DisplayableResource).Resource, BacnetIPIOModuleResource).OutputAvailabilityForFloatingPair(False)
	End Function

	Private Sub OnAddIOModuleFloatingOutputs(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		' The number is (module index + 1) × 100; for example, module index 2 gives 300. It goes
		' in the last argument of CreateNextResource, the slot OnSelectionAdding fills with a
		' start index. The new floating output is then associated with the module.
		Dim externalNumber As Integer = (CType(CType(obj, DisplayableResource).Resource, ResourceUsageInfo).Index + 1) * 100
		Dim resource As ResourceUsageInfo = Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetIPFloatingOutputResource), Nothing, String.Empty, False, 0, externalNumber)

		Application.ProjectManager.Project.ResourceManager.AddRelation(CType(CType(obj, DisplayableResource).Resource, ResourceUsageInfo), resource, ResourceRelationshipType.Association)
	End Sub

	Private Sub OnCreateFloatingPair(ByVal action As DisplayableObjectAction, ByVal obj As MultiplePropertyContainerDisplayableObjects)
		' SuspendUpdate is paired with ResumeUpdate in Finally, which also runs on the early Exit
		' Sub. In selection order, the first output becomes CloseOutput and the second becomes
		' OpenOutput.
		obj.SuspendUpdate()

		Try
			Dim firstOutput As BacnetIPHardwareOutputResource = CType(CType(obj.DisplayableObjects(0), DisplayableResource).Resource, BacnetIPHardwareOutputResource)
			Dim secondOutput As BacnetIPHardwareOutputResource = CType(CType(obj.DisplayableObjects(1), DisplayableResource).Resource, BacnetIPHardwareOutputResource)
			Dim outputModule As BacnetIPIOModuleResource = firstOutput.GetModuleResource()
			If Not firstOutput.SupportsSignalType(BacnetIPOutputSignalType.Floating) OrElse Not secondOutput.SupportsSignalType(BacnetIPOutputSignalType.Floating) Then
				MessageBox.Show("The selected outputs don't support floating.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Exit Sub
			End If

			' The floating output is created on the first output's module before either output is
			' bound to it.
			Dim floating As BacnetIPFloatingOutputResource = outputModule.CreateFloatingOutputResource()

			' AndAlso skips the second prompt when the first output is refused, and any refusal
			' deletes the floating output that was just created.
			If Not (AssociateOutputToFloatingPair(firstOutput, floating.CloseOutput) AndAlso AssociateOutputToFloatingPair(secondOutput, floating.OpenOutput)) Then
				floating.Delete()
			End If
		Finally
			obj.ResumeUpdate()
		End Try
	End Sub

	''' <summary>
	''' Returns whether the pair may go ahead. An output that is already floating leaves the choice
	''' to the user, and Yes continues without binding it. An unassigned output has its index bound
	''' with no prompt. For any other signal type, Yes resets the output to Unassigned and binds it,
	''' No continues without binding it, and Cancel returns False, which stops the pair.
	''' </summary>
	Private Function AssociateOutputToFloatingPair(ByVal output As BacnetIPHardwareOutputResource, ByVal floatingOutputProperty As ObjectProperty) As Boolean
		If output.SignalType.Value = BacnetIPOutputSignalType.Floating Then
			Return MessageBox.Show(String.Format("The output '{0}' is already member of a floating pair.{1}Do you want to create the floating pair without this output?", output.Name, Environment.NewLine), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes
		ElseIf output.SignalType.Value = BacnetIPOutputSignalType.Unassigned Then
			floatingOutputProperty.Value = output.Index

			Return True
		Else
			' The enum member's description text names the output's current signal type in the
			' prompt.
			Dim signalTypeDescription As String = EnumTools.GetEnumMemberDescription(GetType(BacnetIPOutputSignalType), output.SignalType.Value)
			Dim result As DialogResult = MessageBox.Show(String.Format("The output '{0}' is configured in '{1}'.{2}Do you still want to use it in a floating pair?", output.Name, signalTypeDescription, Environment.NewLine), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

			If result = DialogResult.Yes Then
				output.SignalType.Value = BacnetIPOutputSignalType.Unassigned
				floatingOutputProperty.Value = output.Index
			End If

			Return result <> DialogResult.Cancel
		End If
	End Function

	Private Sub OnDuplicateNetWorkValue(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		' For a multi-selection, every DisplayableResource member goes to the generator; a single
		' object is cast directly. CreateMultipleSelectionObject adds this action only when every
		' member is a network value. The Using block disposes the generator once its dialog
		' closes.
		Using generator As BacnetIPNetworkValueGenerator = New BacnetIPNetworkValueGenerator()

			If TypeOf obj Is MultipleDisplayableObject Then
				For Each networkValue In CType(obj, MultipleDisplayableObject).DisplayableObjects.OfType(Of DisplayableResource)()
					generator.PointsToDuplicate.Add(CType(networkValue.Resource, BacnetIPNetworkValueResource))
				Next networkValue
			Else
				generator.PointsToDuplicate.Add(CType(CType(obj, DisplayableResource).Resource, BacnetIPNetworkValueResource))
			End If

			generator.Application = Application
			generator.ShowDialog()
		End Using
	End Sub

	Private Function OnQueryDuplicateNetWorkValue(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject) As Boolean
		' Enables single-object Duplicate only for values that have no remote device resource.
		Return CType(CType(obj, DisplayableResource).Resource, BacnetIPNetworkValueResource).GetRemoteDeviceResource() Is Nothing
	End Function

	Private Sub OnAddRemoteObject(ByVal action As DisplayableObjectAction, ByVal obj As DisplayableResource)
		' Refuses once the device already has 999 or more remote objects. Otherwise the number is
		' 100000 + (device index + 1) × 1000; for example, device index 4 gives 105000. It goes in
		' the last argument of CreateNextResource.
		Dim device As BacnetIPRemoteDeviceResource = CType(CType(obj, PropertyContainerDisplayableObject).Container, BacnetIPRemoteDeviceResource)

		If device.GetRemoteObjects().Count >= 999 Then
			MessageBox.Show(String.Format("The maximum number of remote objects for device {0} has been reached.", device.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Else
			Dim externalNumber As Integer = 100000 + (device.Index + 1) * 1000
			Dim resource As BacnetIPNetworkValueResource = CType(Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetIPNetworkValueResource), Nothing, String.Empty, False, 0, externalNumber), BacnetIPNetworkValueResource)

			' The new value is associated with the device, set to read, and given the device's
			' instance and object name before it is saved.
			Application.ProjectManager.Project.ResourceManager.AddRelation(device, resource, ResourceRelationshipType.Association)
			resource.Operation.Value = BacnetIPNetworkValueOperation.Read

			resource.Target.Value.DeviceInstance.Value = device.DeviceInstance.Value
			resource.DeviceDisplayName.Value = device.ObjectName.Value

			'Force saving the resource to prevent scheduler notifications asynchronous with the transaction
			resource.Save()
		End If
	End Sub

	''' <summary>
	''' Discovery needs an online device. The static key, used by the Devices group and by device
	''' nodes, makes OnSelectionAdding create or reuse remote device resources; the dynamic key from
	''' Values does not. Started on a resource node, the selector is locked to that device's
	''' instance. Started on a group, all discovered devices are offered.
	''' </summary>
	Protected Sub OnDiscoverRemoteObjects(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		If Not Application.DevicePlatform.DeviceIsOnline Then
			MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Else
			Dim staticDiscovery = String.Equals(action.Key, DiscoverStaticRemoteObjectsActionName)
			Dim singleDeviceMode As Boolean = TypeOf (obj) Is DisplayableResource

			Using objectTreeSelector As BacnetIPRemoteDeviceObjectTreeSelector = New BacnetIPRemoteDeviceObjectTreeSelector()
				objectTreeSelector.SingleDeviceSelectionMode = singleDeviceMode

				' The discovery manager is created through Platform.CreateSurrogateInstance, with
				' the platform's device and the main form as arguments.
				Dim discoveryManager As BacnetIPRemoteDeviceDiscoveryManager = Platform.CreateSurrogateInstance(Of BacnetIPRemoteDeviceDiscoveryManager)(Application.DevicePlatform, CObj(Application.DevicePlatform.Device), CObj(Application.MainForm))
				Dim treeManager As BacnetIPDisplayableRemoteDeviceTreeManager = New BacnetIPDisplayableRemoteDeviceTreeManager(Application, discoveryManager)

				' Objects the user picks in the dialog come back through this callback.
				' staticDiscovery is captured when the dialog is set up.
				treeManager.SelectionAddingCallback = Sub(remoteDeviceObjects) OnSelectionAdding(remoteDeviceObjects.OfType(Of BacnetIPRemoteDeviceObjectInfo)(), staticDiscovery)

				If singleDeviceMode Then
					Dim resource As BacnetIPRemoteDeviceResource = CType(CType(obj, DisplayableResource).Resource, BacnetIPRemoteDeviceResource)

					treeManager.InitialDeviceInstanceSelection = resource.DeviceInstance.Value
					treeManager.SingleDeviceInstanceSelection = resource.DeviceInstance.Value
				End If

				objectTreeSelector.TreeManager = treeManager

				Try
					' The wait cursor covers only the read of cached devices or the start of
					' discovery. Finally restores it before the dialog opens.
					Cursor.Current = Cursors.WaitCursor

					If singleDeviceMode Then
						Dim resource As BacnetIPRemoteDeviceResource = CType(CType(obj, DisplayableResource).Resource, BacnetIPRemoteDeviceResource)

						'If we already have the device info, no need to discover it
						If discoveryManager.ReadDiscoveredDevices({resource.DeviceInstance.Value}.ToList()) = 0 Then
							'If we don't, get the info
							Dim parameters As BacnetIPRemoteDeviceDiscoveryRequestParameters = discoveryManager.DeviceDiscoveryParameters

							' Equal low and high limits restrict discovery to this one device
							' instance; for example, 1200 to 1200.
							parameters.UseDeviceInstanceRange.Value = True
							parameters.DeviceInstanceRangeLowLimit.Value = resource.DeviceInstance.Value
							parameters.DeviceInstanceRangeHighLimit.Value = resource.DeviceInstance.Value
							discoveryManager.StartDevicesDiscovery()
						End If
					Else
						' Group mode only reads devices that were already discovered and starts no
						' new discovery here.
						discoveryManager.ReadDiscoveredDevices()
					End If
				Finally
					Cursor.Current = Cursors.[Default]
				End Try

				objectTreeSelector.ShowDialog(Application.MainForm)
			End Using
		End If
	End Sub

	''' <summary>
	''' An object is skipped when it has no owning device info, or when a remote object with the
	''' same device instance, object instance and object type already exists, so picking it again
	''' adds no duplicate. When createRemoteDevices is set, the device resource is looked up by
	''' instance, or created, named and saved. An existing device that already holds 999 or more
	''' objects causes the object to be skipped.
	''' </summary>
	Private Sub OnSelectionAdding(ByVal remoteDeviceObjects As IEnumerable(Of BacnetIPRemoteDeviceObjectInfo), ByVal createRemoteDevices As Boolean)
		For Each remoteDeviceObject In remoteDeviceObjects
			Dim deviceInfo As BacnetIPRemoteDeviceInfo = remoteDeviceObject.NearestOwner(Of BacnetIPRemoteDeviceInfo)()

			If deviceInfo IsNot Nothing AndAlso BacnetIPRemoteDeviceResourceHelper.GetRemoteObject(Application.ProjectManager.Project.ResourceManager, deviceInfo.InstanceNumber.Value, remoteDeviceObject.ObjectInstance.Value, remoteDeviceObject.ObjectType.Value) Is Nothing Then
				Dim remoteDevice As BacnetIPRemoteDeviceResource = Nothing

				If createRemoteDevices Then
					remoteDevice = BacnetIPRemoteDeviceResourceHelper.GetRemoteDevice(Application.ProjectManager.Project.ResourceManager, deviceInfo.InstanceNumber.Value)

					If remoteDevice Is Nothing Then
						remoteDevice = CType(Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetIPRemoteDeviceResource), Nothing), BacnetIPRemoteDeviceResource)
						remoteDevice.DeviceInstance.Value = deviceInfo.InstanceNumber.Value
						remoteDevice.ObjectName.Value = deviceInfo.Name.Value
						remoteDevice.Save()
					ElseIf remoteDevice.GetRemoteObjects().Count >= 999 Then
						Continue For
					End If
				End If

				' The start index comes from the device index through the helper. Without a
				' device, as in dynamic discovery, it is 0.
				Dim resourceStartIndex As Integer = If(remoteDevice IsNot Nothing, BacnetIPRemoteDeviceResourceHelper.ComputeRemoteObjectResourceStartIndex(remoteDevice.Index), 0)
				Dim discoveredPoint As BacnetIPNetworkValueResource = CType(Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetIPNetworkValueResource), Nothing, String.Empty, False, 0, resourceStartIndex), BacnetIPNetworkValueResource)

				discoveredPoint.Operation.Value = BacnetIPNetworkValueOperation.Read

				If createRemoteDevices Then
					discoveredPoint.DeviceDisplayName.Value = remoteDevice.ObjectName.Value
				End If

				discoveredPoint.Target.Value.DeviceInstance.Value = deviceInfo.InstanceNumber.Value
				discoveredPoint.Target.Value.ObjectInstance.Value = remoteDeviceObject.ObjectInstance.Value
				discoveredPoint.Target.Value.Name.Value = remoteDeviceObject.ObjectName.Value
				discoveredPoint.Target.Value.ObjectType.Value = remoteDeviceObject.ObjectType.Value
				' With a device, the point keeps the remote object's name. Without one, the device
				' name is put in front; for example, device 'AHU-1' and object 'Supply Temp' give
				' 'AHU-1 - Supply Temp'.
				discoveredPoint.Name = If(createRemoteDevices, remoteDeviceObject.ObjectName.Value, String.Format("{0} - {1}", deviceInfo.Name.Value, remoteDeviceObject.ObjectName.Value))
				discoveredPoint.Description = remoteDeviceObject.Description.Value

				'Force saving the resource to prevent scheduler notifications asynchronous with the transaction
				discoveredPoint.Save()
				' ForceDeviceConfiguration is set after the save. The association to the device is
				' added last, and only when devices are being created.
				discoveredPoint.ForceDeviceConfiguration = True
				If createRemoteDevices Then
					Application.ProjectManager.Project.ResourceManager.AddRelation(remoteDevice, discoveredPoint, ResourceRelationshipType.Association)
				End If
			End If
		Next remoteDeviceObject
	End Sub

	Private Sub OnDuplicateRemoteDevice(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		Dim resource As BacnetIPRemoteDeviceResource = CType(CType(obj, DisplayableResource).Resource, BacnetIPRemoteDeviceResource)
		Dim duplicateParams As BacnetIPRemoteDeviceDuplicateParameters = New BacnetIPRemoteDeviceDuplicateParameters()

		' StartNumber is proposed as one more than what GetFirstResourceIndex returns for remote
		' devices. The duplication runs only when the form returns OK, using whatever parameters
		' the form left.
		duplicateParams.StartNumber.Value = resource.ResourceManager.GetFirstResourceIndex(GetType(BacnetIPRemoteDeviceResource), True) + 1

		Using duplicator As BacnetIPRemoteDeviceDuplicateForm = New BacnetIPRemoteDeviceDuplicateForm(duplicateParams)
			If duplicator.ShowDialog(Application.MainForm) = DialogResult.OK Then
				BacnetIPRemoteDeviceResourceHelper.DuplicateRemoteDevice(resource, duplicateParams)
			End If
		End Using
	End Sub

	Private Sub OnSaveAsRemoteDeviceTemplateAction(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		Dim deviceResource As BacnetIPRemoteDeviceResource = CType(DirectCast(obj, IPDisplayableResource).Resource, BacnetIPRemoteDeviceResource)

		' Validation runs before any dialog opens. An invalid device shows its message, and the
		' method stops.
		If Not IsResourceValidForRemoteDeviceTemplate(deviceResource) Then
			Exit Sub
		End If

		Dim templateForm As SaveTemplateForm = New SaveTemplateForm(New RemoteDeviceTemplateManager())
		templateForm.CustomFormTitle = "Save As Remote Device Template"

		' The Using block disposes the form created above, including on the early Exit Sub. The
		' template name defaults to the device's object name, and nothing is saved unless the
		' dialog returns OK.
		Using SaveForm As SaveTemplateForm = templateForm
			SaveForm.Owner = Application.MainForm
			SaveForm.TemplateName = deviceResource.ObjectName.Value

			SaveForm.ShowDialog(SaveForm.Owner)
			If SaveForm.DialogResult <> DialogResult.OK Then Exit Sub

			BacnetIPRemoteDeviceResourceHelper.SaveResourceAsTemplate(deviceResource, CType(SaveForm.TemplateFile, RemoteDeviceTemplateFile))
		End Using
	End Sub


	''' <summary>
	''' Validate reports a problem by throwing. The exception's message is shown and False is
	''' returned; any exception type is caught here.
	''' </summary>
	Private Function IsResourceValidForRemoteDeviceTemplate(ByVal deviceResource As BacnetIPRemoteDeviceResource) As Boolean
		Dim deviceTemplate As RemoteDeviceTemplateInfo = BacnetIPRemoteDeviceResourceHelper.GetInfoFromResource(deviceResource)

		Try
			deviceTemplate.Validate()
		Catch ex As Exception
			MessageBox.Show(String.Format("The selected device is not valid for a template: {0}", ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

			Return False
		End Try

		Return True
	End Function


	Private Sub OnLoadRemoteDeviceTemplateAction(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		Dim objectResource As IPDisplayableResource = CType(obj, IPDisplayableResource)
		' A single device node is wrapped in a one-item list so single and batch loads share
		' LoadRemoteDeviceTemplate.
		Dim deviceToLoad As BacnetIPRemoteDeviceResource() = {CType(objectResource.Resource, BacnetIPRemoteDeviceResource)}

		LoadRemoteDeviceTemplate(deviceToLoad.ToList())
	End Sub

	Private Sub OnLoadRemoteDevicesTemplateAction(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		' The casts assume every member is a DisplayableResource holding a remote device.
		' OnQueryLoadRemoteDevicesTemplate checks this before the action is enabled.
		Dim resourceList As List(Of DisplayableResource) = CType(obj, MultiplePropertyContainerDisplayableObjects).DisplayableObjects.Cast(Of DisplayableResource).ToList()
		Dim device As List(Of BacnetIPRemoteDeviceResource) = New List(Of BacnetIPRemoteDeviceResource)

		For Each displayedResource As DisplayableResource In resourceList
			device.Add(CType(displayedResource.Resource, BacnetIPRemoteDeviceResource))
		Next

		LoadRemoteDeviceTemplate(device)
	End Sub

	Private Function OnQueryLoadRemoteDevicesTemplate(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject) As Boolean
		' Stops at the first member that doesn't match. An empty selection returns True.
		For Each displayed As DisplayableObject In CType(obj, MultipleDisplayableObject).DisplayableObjects
			If Not TypeOf (displayed) Is DisplayableResource Then
				Return False
			End If

			If Not TypeOf CType(displayed, DisplayableResource).Resource Is BacnetIPRemoteDeviceResource Then
				Return False
			End If
		Next

		Return True
	End Function

	Private Sub LoadRemoteDeviceTemplate(ByVal devices As List(Of BacnetIPRemoteDeviceResource))
		Dim selectionTemplateForm As SelectTemplateForm = New SelectTemplateForm(New RemoteDeviceTemplateManager())
		selectionTemplateForm.CustomFormTitle = "Load Remote Device template"

		Using LoadForm As SelectTemplateForm = selectionTemplateForm
			LoadForm.Owner = Application.MainForm

			' The load runs inside the selection callback while the dialog is open. The template
			' file and its loaded info are both validated first, so a failing template changes no
			' device. If any target device already has remote objects, the user must confirm; the
			' message names the device when only one has objects.
			LoadForm.SelectionCallback = Sub(template As RemoteDeviceTemplateFile)
				template.Validate()

				Dim templateInfo As RemoteDeviceTemplateInfo = CType(template.Load(), RemoteDeviceTemplateInfo)

				templateInfo.Validate()

				Dim acceptSelection As Boolean = True
				Dim devicesWithObjects = devices.FindAll(Function(resource) resource.GetRemoteObjects().Count > 0)

				If devicesWithObjects.Count > 0 Then
					Dim messageBoxMessage = New StringBuilder()

					If devicesWithObjects.Count > 1 Then
						messageBoxMessage.AppendLine("At least one device selected already has objects.")
					Else
						messageBoxMessage.AppendLine(String.Format("Device '{0}' already has objects.", devicesWithObjects(0).Name))
					End If

					messageBoxMessage.AppendLine("Do you wan't to continue?")
					If MessageBox.Show(messageBoxMessage.ToString(), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
						acceptSelection = False
					End If
				End If

				If acceptSelection Then
					' Only devices that implement ITemplatable receive the template, one after
					' another in list order.
					For Each loadedDevice As ITemplatable In devices.OfType(Of ITemplatable)()
						loadedDevice.LoadTemplate(templateInfo)
					Next loadedDevice
				End If
			End Sub

			LoadForm.ShowDialog(LoadForm.Owner)
		End Using
	End Sub

	Private Sub OnConfigureSmartVueScenes(action As DisplayableObjectAction, obj As IDisplayableObject)
		' The scene form receives the application and the module resource before it opens modally,
		' and Using disposes it afterwards.
		Using configurationForm As IPSmartVueConfiguration = New IPSmartVueConfiguration()
			configurationForm.Application = Application
			configurationForm.Resource = CType(CType(obj, DisplayableResource).Resource, ResourceUsageInfo)
			configurationForm.ShowDialog()
		End Using
	End Sub

	Private Sub OnConfigureSchedulesAndCalendars(action As DisplayableObjectAction, obj As IDisplayableObject)
		' Building a schedule or calendar is handed to the IP UI platform. The cast requires
		' Application.UIPlatform to be an IPUIPlatform.
		CType(Application.UIPlatform, IPUIPlatform).BuildScheduleOrCalendar(CType(CType(obj, DisplayableResource).Resource, ResourceUsageInfo))
	End Sub


	''' <summary>
	''' Sends a test message from this computer through the account's SMTP host and port, from the
	''' account's address to that same address. SSL is turned on for Tls and Starttls; any other
	''' encryption setting sends without it. Success and failure both end in a message box, and
	''' Finally disposes the client and restores the cursor.
	''' </summary>
	Private Sub OnTestEmailAcountFromPC(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		Dim account As IPEmailAccountResource = CType(CType(obj, IPDisplayableResource).Resource, IPEmailAccountResource)

		Dim smtpClient As SmtpClient = New SmtpClient(account.Hostname.Value, account.Port.Value)
		smtpClient.EnableSsl = account.Encryption.Value = IPEmailEncryptionType.Tls OrElse account.Encryption.Value = IPEmailEncryptionType.Starttls
		smtpClient.Credentials = New System.Net.NetworkCredential(account.Username.Value, account.Password.Value)

		Dim message As MailMessage = New MailMessage(account.Account.Value, account.Account.Value)
		message.Body = "This is a test email from " & ApplicationInformation.ApplicationName & "."
		message.Subject = "Test email from " & ApplicationInformation.ApplicationName

		Try
			Cursor.Current = Cursors.WaitCursor
			smtpClient.Send(message)
			MessageBox.Show("Test email was sent successfully to " & account.Account.Value & ".", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information)
		Catch ex As Exception
			MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			smtpClient.Dispose()
			Cursor.Current = Cursors.Default
		End Try
	End Sub

	''' <summary>
	''' Unlike the PC test, this one asks the device's graphics service to send the test, so the
	''' device must be online. It shows the same success text, and any exception message is
	''' displayed.
	''' </summary>
	Private Sub OnTestEmailAcountFromDevice(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		If Not Application.DevicePlatform.DeviceIsOnline Then
			MessageBox.Show("The device must be online to perform this operation.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Else
			Dim account As IPEmailAccountResource = CType(CType(obj, IPDisplayableResource).Resource, IPEmailAccountResource)
			Dim graphicalService As IGfxService = Application.DevicePlatform.Device.GetService(Of IGfxService)()

			Try
				Cursor.Current = Cursors.WaitCursor
				graphicalService.TestEmailAccount(account)
				MessageBox.Show("Test email was sent successfully to " & account.Account.Value & ".", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information)
			Catch ex As Exception
				MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Finally
				Cursor.Current = Cursors.Default
			End Try
		End If
	End Sub

#End Region

#Region "Live variables"

	''' <summary>
	''' The dialog proposes a name built from the resource. On OK, the variable is created from the
	''' resource with the chosen name, added under the selected group and saved. Cancelling creates
	''' nothing.
	''' </summary>
	Protected Overrides Sub OnAddNewLiveVariable(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		Using creator As VariableCreatorForm = New VariableCreatorForm(Application.ProjectManager.Project.VariableManager)
			Dim resource As ResourceUsageInfo = CType(obj, IPDisplayableResource).Resource
			creator.VariableName = LiveBacnetVariableCreationHelper.GetVariableNameFromResource(resource)

			If creator.ShowDialog() <> DialogResult.OK Then Exit Sub

			Dim variable As LiveBacnetVariable = LiveBacnetVariableCreationHelper.CreateVariableFromResource(resource, creator.VariableName)

			creator.SelectedVariableGroup.ChildNodes.Add(variable)
			variable.Save()
		End Using
	End Sub

	''' <summary>
	''' True only for resource objects that carry the CreateLiveVariableActionKey action, which
	''' SetupBacnetObjectResource adds. Groups and other objects return False.
	''' </summary>
	Protected Overrides Function SupportsToCreateLiveVariable(ByVal obj As DisplayableObject) As Boolean
		If TypeOf obj Is DisplayableResource Then
			For Each action As DisplayableObjectAction In CType(obj, DisplayableResource).Actions
				If CreateLiveVariableActionKey.Equals(action.Key) Then
					Return True
				End If
			Next action
		End If

		Return False
	End Function

#End Region

#Region "Displayable resource"

	Protected Overrides Function CreateDisplayableResource(ByVal parent As IDisplayableObject, ByVal resource As AdvancedConfigurableResource) As DisplayableResource
		' Every resource node the base class creates is an IPDisplayableResource. The casts in the
		' email, template and live variable handlers depend on this.
		Return New IPDisplayableResource(parent, resource)
	End Function

	Protected Overrides Function ShouldRemoveDisplayableResourceOnResourceRemoval(ByVal resourceObject As DisplayableResource) As Boolean
		' Resource nodes under a logical tree node container stay in the tree when their resource
		' is removed. RemoveLogicalTreeUnknownReferences is the action that clears nodes with
		' missing resource references.
		If TypeOf resourceObject.Parent Is IPDisplayableLogicalTreeNodeContainer Then
			Return False
		End If

		Return MyBase.ShouldRemoveDisplayableResourceOnResourceRemoval(resourceObject)
	End Function

#End Region

	Protected Overrides Sub OnActionInvoking(ByVal e As ActionInvokingEventArgs)
		' Runs after the base handler. For Delete, the notification classes found in the target
		' are checked against every alarm provider. If any alarm uses one, the user chooses
		' between clearing those links and cancelling the delete.
		MyBase.OnActionInvoking(e)

		If e.Action.Key.Equals("Delete") Then
			' Test for notification class
			Dim notificationClasses As List(Of BacnetIPNotificationClassResource) = New List(Of BacnetIPNotificationClassResource)()

			FillNotificationClassResources(e.Object, notificationClasses)

			If notificationClasses.Count <> 0 Then
				Dim alarmList As List(Of IBacnetIPAlarmProvider) = Application.ProjectManager.Project.ResourceManager.GetResources(Of IBacnetIPAlarmProvider)(True)
				Dim usingAlarms As List(Of IBacnetIPAlarmProvider) = New List(Of IBacnetIPAlarmProvider)()
				Dim usingNotificationClasses As List(Of BacnetIPNotificationClassResource) = New List(Of BacnetIPNotificationClassResource)()

				For Each alarm As IBacnetIPAlarmProvider In alarmList
					For Each n As BacnetIPNotificationClassResource In notificationClasses
						' An alarm refers to a notification class by the class's Index. The
						' null-conditional skips providers with no alarm property or no value, and
						' each alarm and each class is recorded only once.
						If alarm.AlarmProperty?.Value IsNot Nothing AndAlso alarm.AlarmProperty.Value.NotificationClass.Value = n.Index Then
							If Not usingAlarms.Contains(alarm) Then
								usingAlarms.Add(alarm)
							End If

							If Not usingNotificationClasses.Contains(n) Then
								usingNotificationClasses.Add(n)
							End If
						End If
					Next n
				Next alarm

				If usingAlarms.Count <> 0 Then
					' The message names the first class in use and the first alarm, followed by
					' ... when there are more. For example, two classes in use and three alarms
					' give "Some objects 'NC A'... are referenced by 'Alarm 1'...". The plural in
					' the OK line counts every class being deleted, not only those in use.
					Dim messageStart As String = $"{If(usingNotificationClasses.Count > 1, "Some", "The")}"
					Dim sPlural As String = $"{If(usingNotificationClasses.Count > 1, "s", "")}"
					Dim oneNotificationClass As String = $"{usingNotificationClasses(0).Name}"
					Dim moreNotificationClassesMark As String = $"{If(usingNotificationClasses.Count > 1, "...", "")}"
					Dim areis As String = $"{If(usingNotificationClasses.Count > 1, "are", "is")}"
					Dim oneAlarmClass As String = $"{CType(usingAlarms(0), AdvancedConfigurableResource).Name}"
					Dim moreAlarmsMark As String = $"{If(usingAlarms.Count > 1, "...", "")}"
					Dim sPlural2 As String = $"{If(notificationClasses.Count > 1, "s", "")}"

					If MessageBox.Show($"{messageStart} object{sPlural} '{oneNotificationClass}'{moreNotificationClassesMark} {areis} referenced by '{oneAlarmClass}'{moreAlarmsMark}:{Environment.NewLine}{Environment.NewLine}     Click 'OK' to delete the object{sPlural2} and remove all the{Environment.NewLine}     references to the object{sPlural};{Environment.NewLine}{Environment.NewLine}     Click 'Cancel' to cancel the delete.", ApplicationInformation.ApplicationName, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK Then
						For Each usingAlarm As IBacnetIPAlarmProvider In usingAlarms
							' On OK, each using alarm's NotificationClass is set to -1 and the
							' delete goes ahead. On Cancel, e.Cancel stops it.
							usingAlarm.AlarmProperty.Value.NotificationClass.Value = -1
						Next usingAlarm
					Else
						e.Cancel = True
					End If
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Collects depth-first. An IPDisplayableResource adds its resource if that is a notification
	''' class, and its children are not searched. Any other object is searched recursively, so a
	''' group or a multi-selection yields every notification class beneath it.
	''' </summary>
	Private Sub FillNotificationClassResources(ByVal source As IDisplayableObject, ByVal list As List(Of BacnetIPNotificationClassResource))
		If TypeOf source Is IPDisplayableResource Then
			If TypeOf CType(source, IPDisplayableResource).Resource Is BacnetIPNotificationClassResource Then
				list.Add(CType(CType(source, IPDisplayableResource).Resource, BacnetIPNotificationClassResource))
			End If
		Else

			For Each member As IDisplayableObject In source.DisplayableObjects
				FillNotificationClassResources(member, list)
			Next member
		End If
	End Sub

	Public Overrides Sub OnTreeValidationBegin()
		' Extensions are notified after the base class starts validation, and each one receives
		' this manager.
		MyBase.OnTreeValidationBegin()

		For Each ext As IPUIPlatformExtension In Application.UIPlatform.GetPlatformExtensions().OfType(Of IPUIPlatformExtension)()
			ext.OnResourceTreeValidationBegin(Me)
		Next ext
	End Sub
End Class
