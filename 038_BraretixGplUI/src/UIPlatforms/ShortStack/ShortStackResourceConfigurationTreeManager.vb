' Builds the ShortStack resource configuration tree and wires per-resource behaviour into it. The
' constructor first fills a type-to-setup dictionary. It then preallocates hardware inputs and
' outputs plus a few inactive resources, and nests resource groups under fixed containers, adding
' optional groups only when the device platform reports the matching requirement string. Whenever
' a displayable resource is added, OnObjectAdded finds a setup routine by walking the resource's
' type, base types and interfaces; that routine sets the remove and format flags and inserts
' context actions. GetDisplayControl picks the editor for a selection, and the action handlers
' pass work to the ShortStackUIPlatform, to dialogs or to the project's resource manager.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack.Variables
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.Variables
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.ShortStack.Configuration.ViewModel
Imports Braretix.Network.Data
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Namespace UIPlatforms.ShortStack

''' <summary>
''' Root node of the resources tree. Its DisplayableObjects are the top-level containers, and as
''' IDisplayControlProvider it also supplies the editor control for whichever node is selected.
''' </summary>
Public Class ShortStackResourceConfigurationTreeManager
    Inherits DisplayableResourceManager
    Implements IDisplayControlProvider

    ''' <summary>
    ''' Key of the action inserted by SetupShortStackPresentValueHolder.
    ''' SupportsToCreateLiveVariable searches a resource's actions for this same key, so the two
    ''' must stay in step.
    ''' </summary>
    Private Const CreateLiveVariableActionKey = "CreateLiveConfigurationVariable"

    ''' <summary>
    ''' Shared by the single-resource change-type action added in the setup routines and by the
    ''' multi-selection action in CreateMultipleSelectionObject, so both present the same key and
    ''' caption.
    ''' </summary>
    Public Const ChangeNetworkVariableTypeActionName As String = "ChangeNetworkVariableType"
    Public Const ChangeNetworkVariableTypeActionText = "Change Type..."

    ''' <summary>
    ''' Maps a resource type, class or interface, to the setup routine applied when a resource of
    ''' that type enters the tree. RegisterSetupMethods fills it once, and Dictionary.Add throws on
    ''' a second entry for the same type, so each type may appear only once. Because lookups walk
    ''' base types, an entry for a base class also covers every subclass without its own entry.
    ''' </summary>
    Private m_SetupMethods As New Dictionary(Of Type, Action(Of IDisplayableObject))

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return "Resources Configuration"
        End Get
    End Property

    ''' <summary>
    ''' No icon is supplied for this manager: the getter always returns Nothing and the setter
    ''' discards the value.
    ''' </summary>
    Public Overrides Property Image As Image
        Get
            Return Nothing
        End Get
        Set(ByVal value As Image)
        End Set
    End Property

    ''' <summary>
    ''' Order matters here. Setup routines are registered first, hardware resources are preallocated
    ''' before the IO groups that list them, and the inactive VAV and RTC resources exist before any
    ''' group that uses them.
    ''' </summary>
    Public Sub New(ByVal currentApplication As GplApplication)
        MyBase.New(currentApplication)

        ' Fills m_SetupMethods before any group is built, so any OnObjectAdded raised from here on
        ' finds its setup routine.
        RegisterSetupMethods()

        'Setup resource objects for this resource manager
        Dim objectValuesContainer = New DisplayableObjectGroup(Me, "Object Values")

        ' Every group takes its parent node, its caption, the resource type it lists and the
        ' project's resource manager.
        Dim numericValuesGroup As New ShortStackDisplayableResourceGroup(objectValuesContainer, "Numeric Values", GetType(ShortStackNumericValueResource), currentApplication.ProjectManager.Project.ResourceManager)
        Dim booleanValuesGroup As New ShortStackDisplayableResourceGroup(objectValuesContainer, "Boolean Values", GetType(ShortStackBooleanValueResource), currentApplication.ProjectManager.Project.ResourceManager)
        Dim enumValuesGroup As New ShortStackDisplayableResourceGroup(objectValuesContainer, "Enum Values", GetType(ShortStackEnumValueResource), currentApplication.ProjectManager.Project.ResourceManager)

        'ShortStack network variables
        Dim networkVariableNumericValuesGroup As New ShortStackDisplayableResourceGroup(objectValuesContainer, "Common Network Variables", GetType(ShortStackNumericValueCommonResource), currentApplication.ProjectManager.Project.ResourceManager)
        ' The three common network variable groups share one caption and differ only by resource
        ' type. Each is nested under the value group of the same kind just below.
        Dim networkVariableBooleanValuesGroup As New ShortStackDisplayableResourceGroup(objectValuesContainer, "Common Network Variables", GetType(ShortStackBooleanValueCommonResource), currentApplication.ProjectManager.Project.ResourceManager)
        Dim networkVariableEnumValuesGroup As New ShortStackDisplayableResourceGroup(objectValuesContainer, "Common Network Variables", GetType(ShortStackEnumValueCommonResource), currentApplication.ProjectManager.Project.ResourceManager)
        numericValuesGroup.DisplayableObjects.Add(networkVariableNumericValuesGroup)
        booleanValuesGroup.DisplayableObjects.Add(networkVariableBooleanValuesGroup)
        enumValuesGroup.DisplayableObjects.Add(networkVariableEnumValuesGroup)

        Dim constantsManagersContainer = New DisplayableObjectGroup(Me, "Object Constants")

        ' Where these constant groups sit in the tree is set by the AddRange into
        ' constantsManagersContainer further down.
        Dim numericConstantsGroup As New ShortStackDisplayableResourceGroup(objectValuesContainer, "Numeric Constants", GetType(ShortStackNumericConstantResource), currentApplication.ProjectManager.Project.ResourceManager)
        Dim booleanConstantsGroup As New ShortStackDisplayableResourceGroup(objectValuesContainer, "Boolean Constants", GetType(ShortStackBooleanConstantResource), currentApplication.ProjectManager.Project.ResourceManager)
        Dim enumConstantsGroup As New ShortStackDisplayableResourceGroup(objectValuesContainer, "Enum Constants", GetType(ShortStackEnumConstantResource), currentApplication.ProjectManager.Project.ResourceManager)
        Dim setpointConstantsGroup As New ShortStackDisplayableResourceGroup(objectValuesContainer, "Setpoint Constants", GetType(ShortStackSetpointConstantResource), currentApplication.ProjectManager.Project.ResourceManager)
        ' Switches off adding several setpoint constants at once from this group.
        setpointConstantsGroup.SupportsAddMultiple = False

        'Create hardware outputs and inputs objects
        ' We have to do that here to preallocate them, so the used hardware is not read only.
        CreateResources(Application.ProjectManager.Project.ResourceManager, GetType(ShortStackHardwareOutputResource))
        ' Both hardware types are filled up to the platform maximum before the IO groups below are
        ' created, so those groups start with every index already allocated.
        CreateResources(Application.ProjectManager.Project.ResourceManager, GetType(ShortStackHardwareInputResource))

        'Setup groups for the digital outputs and digital inputs
        Dim ioManagersContainer = New DisplayableObjectGroup(Me, "IO")
        ' Lists hardware outputs and, through the extra type array, floating output pairs in one
        ' group. Once added, floating pairs get their own setup routine from the dictionary.
        Dim digitalOutputsContainerGroup As New ShortStackDisplayableMultipleTypeResourcesGroup(ioManagersContainer, "Hardware Outputs", GetType(ShortStackHardwareOutputResource), currentApplication.ProjectManager.Project.ResourceManager, New Type() {GetType(ShortStackFloatingOutputResource)})
        Dim digitalInputsContainerGroup As New ShortStackDisplayableResourceGroup(ioManagersContainer, "Hardware Inputs", GetType(ShortStackHardwareInputResource), currentApplication.ProjectManager.Project.ResourceManager)
        'ShortStack common network variables
        Dim digitalOutputCommonGroup As New ShortStackDisplayableResourceGroup(ioManagersContainer, "Common Network Variables", GetType(ShortStackHardwareOutputCommonResource), currentApplication.ProjectManager.Project.ResourceManager)
        ' As with the value groups, each common network variable group is nested under the
        ' hardware group for its direction.
        Dim digitalInputCommonGroup As New ShortStackDisplayableResourceGroup(ioManagersContainer, "Common Network Variables", GetType(ShortStackHardwareInputCommonResource), currentApplication.ProjectManager.Project.ResourceManager)
        digitalOutputsContainerGroup.DisplayableObjects.Add(digitalOutputCommonGroup)
        digitalInputsContainerGroup.DisplayableObjects.Add(digitalInputCommonGroup)

        Dim networkVariableManagersContainer = New DisplayableObjectGroup(Me, "Network Variables")

        ' Where these two groups sit in the tree is set by the AddRange into
        ' networkVariableManagersContainer further down.
        Dim digitalNetworkVariableInputContainerGroup As New ShortStackDisplayableResourceGroup(ioManagersContainer, "Network Variable Outputs", GetType(ShortStackNetworkVariableOutputResource), currentApplication.ProjectManager.Project.ResourceManager)
        Dim digitalNetworkVariableOutputContainerGroup As New ShortStackDisplayableResourceGroup(ioManagersContainer, "Network Variable Inputs", GetType(ShortStackNetworkVariableInputResource), currentApplication.ProjectManager.Project.ResourceManager)

        'Add group and resource containers to this root.
        DisplayableObjects.Add(constantsManagersContainer)
        ' Top-level order follows these Add calls: Object Constants, Object Values, IO and Network
        ' Variables, then the optional and fixed groups added later in this constructor.
        DisplayableObjects.Add(objectValuesContainer)
        constantsManagersContainer.DisplayableObjects.AddRange(New IDisplayableObject() {numericConstantsGroup, booleanConstantsGroup, enumConstantsGroup, setpointConstantsGroup})
        objectValuesContainer.DisplayableObjects.AddRange(New IDisplayableObject() {numericValuesGroup, booleanValuesGroup, enumValuesGroup})

        DisplayableObjects.Add(ioManagersContainer)
        ' Under IO, inputs are listed before outputs.
        ioManagersContainer.DisplayableObjects.AddRange(New IDisplayableObject() {digitalInputsContainerGroup, digitalOutputsContainerGroup})
        ' Of the IO groups, only the outputs group is switched to SupportsAdd here.
        digitalOutputsContainerGroup.SupportsAdd = True

        ' The second callback decides availability. OnQueryAddIOModuleFloatingOutputs enables the
        ' action only when the UI platform reports at least two hardware outputs usable for a
        ' pair.
        digitalOutputsContainerGroup.Actions.Add(New DisplayableObjectAction("AddIOModuleFloatingOutputs", "Add Floating Pair", GplApplication.GetApplicationImage("Plus"), AddressOf Me.OnAddIOModuleFloatingOutputs, AddressOf OnQueryAddIOModuleFloatingOutputs))

        ' Network variables
        DisplayableObjects.Add(networkVariableManagersContainer)
        networkVariableManagersContainer.DisplayableObjects.AddRange(New IDisplayableObject() {digitalNetworkVariableOutputContainerGroup, digitalNetworkVariableInputContainerGroup})

        ' Requirement strings are passed exactly as written. Each optional block below adds its
        ' group only when the platform reports support for that string.
        If Application.DevicePlatform.SupportsRequirement("template:LightAndSunblindModule") Then
            ' Integrated Light and sunblind modules
            Dim lightAndSunBlindModulesGroup As New ShortStackDisplayableResourceGroup(Me, "Light Sunblind Modules", GetType(ShortStackLightAndSunblindModuleResource), currentApplication.ProjectManager.Project.ResourceManager)
            ' Status group for network variable status resources tied to light and sunblind
            ' outputs, nested under the module group.
            Dim lightAndSunBlindModulesCommonGroup As New ShortStackDisplayableStatusResourceGroup(Me, "Common Network Variables", GetType(ShortStackNetworkVariableStatusResource), currentApplication.ProjectManager.Project.ResourceManager, New Type() {GetType(ShortStackLightOutputResource), GetType(ShortStackSunblindOutputResource)})
            lightAndSunBlindModulesGroup.DisplayableObjects.Add(lightAndSunBlindModulesCommonGroup)
            ' Adding several modules at once is switched off here; the Learn action below creates
            ' modules from what the device reports.
            lightAndSunBlindModulesGroup.SupportsAddMultiple = False
            ' Learn has no query callback. OnLearnLightAndSunblindModules does its own online
            ' check and confirmation.
            lightAndSunBlindModulesGroup.Actions.Add(New DisplayableObjectAction("LearnLightAndSunblindModules", "Learn", GplApplication.GetApplicationImage("LearnLightSunblindModules"), AddressOf OnLearnLightAndSunblindModules))
            DisplayableObjects.Add(lightAndSunBlindModulesGroup)
        End If

        'Process controllers
        Dim pidLoopsGroup As New ShortStackDisplayableResourceGroup(Me, "Pid Loops", GetType(ShortStackPidResource), currentApplication.ProjectManager.Project.ResourceManager)
        ' The PID, timer, calendar, schedule and internal variable groups are added on every
        ' platform, without a requirement check.
        DisplayableObjects.Add(pidLoopsGroup)

        Dim timersGroup As New ShortStackDisplayableResourceGroup(Me, "Timers", GetType(ShortStackTimerResource), currentApplication.ProjectManager.Project.ResourceManager)
        DisplayableObjects.Add(timersGroup)

        'Schedulers
        Dim calendarsGroup As New ShortStackDisplayableResourceGroup(Me, "Calendars", GetType(ShortStackCalendarResource), currentApplication.ProjectManager.Project.ResourceManager)
        DisplayableObjects.Add(calendarsGroup)

        Dim schedulesGroup As New ShortStackDisplayableResourceGroup(Me, "Schedules", GetType(ShortStackScheduleResource), currentApplication.ProjectManager.Project.ResourceManager)
        DisplayableObjects.Add(schedulesGroup)

        If Application.DevicePlatform.SupportsRequirement("VAV") Then
            'Create temp VAV to use it in group.
            Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(ShortStackVavActuatorResource), 0)
            ' Both VAV types get an inactive resource at index 0 before the multiple-type group is
            ' built. The group lists the actuator type plus the differential pressure type.
            Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(ShortStackVavDiffPressureResource), 0)

            Dim vavGroup As New ShortStackDisplayableMultipleTypeResourcesGroup(Me, "VAV", GetType(ShortStackVavActuatorResource), currentApplication.ProjectManager.Project.ResourceManager, New Type() {GetType(ShortStackVavDiffPressureResource)})
            DisplayableObjects.Add(vavGroup)
        End If

        'Create temp RTC to use it in group.
        Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(ShortStackRealTimeClockResource), 0)

        ' The RTC inactive resource above is created on every platform, while its "System" group
        ' appears only when this requirement holds.
        If Application.DevicePlatform.SupportsRequirement("Template:RTC") Then
            Dim realtimeClocksGroup As New ShortStackDisplayableResourceGroup(Me, "System", GetType(ShortStackRealTimeClockResource), currentApplication.ProjectManager.Project.ResourceManager)
            DisplayableObjects.Add(realtimeClocksGroup)
        End If

        If Application.DevicePlatform.SupportsRequirement("Template:SCC") Then
            Dim sccGroup As New ShortStackDisplayableResourceGroup(Me, "SCC", GetType(ShortStackSpaceComfortControllerResource), currentApplication.ProjectManager.Project.ResourceManager)
            ' Adding several at once is switched off for SCC here and, likewise, for LCD below.
            sccGroup.SupportsAddMultiple = False
            DisplayableObjects.Add(sccGroup)
        End If

        If Application.DevicePlatform.SupportsRequirement("Template:LcdCustomConfig") Then
            Dim screenGroup As New ShortStackDisplayableResourceGroup(Me, "LCD", GetType(ShortStackLcdScreenResource), currentApplication.ProjectManager.Project.ResourceManager)
            screenGroup.SupportsAddMultiple = False
            DisplayableObjects.Add(screenGroup)
        End If

        ' Wireless modules, ComSensors, multi sensors and subnet extensions each appear only when
        ' their own requirement holds.
        If Application.DevicePlatform.SupportsRequirement("Template:WirelessSensor") Then
            'Add wireless modules
            Dim wirelesGroup As New ShortStackDisplayableResourceGroup(Me, "Wireless", GetType(ShortStackWirelessModuleResource), currentApplication.ProjectManager.Project.ResourceManager)
            ' Status group for wireless inputs, nested under the wireless module group. Light and
            ' sunblind modules, ComSensors and multi sensors use the same pattern.
            Dim wirelessCommonGroup As New ShortStackDisplayableStatusResourceGroup(Me, "Common Network Variables", GetType(ShortStackNetworkVariableStatusResource), currentApplication.ProjectManager.Project.ResourceManager, New Type() {GetType(ShortStackWirelessInputResource)})
            wirelesGroup.DisplayableObjects.Add(wirelessCommonGroup)
            DisplayableObjects.Add(wirelesGroup)
        End If


        ' Always present, whatever requirements the platform reports.
        Dim internalVariablesGroup As New ShortStackDisplayableResourceGroup(Me, "Internal Variables", GetType(InternalVariableResource), currentApplication.ProjectManager.Project.ResourceManager)
        DisplayableObjects.Add(internalVariablesGroup)

        If Application.DevicePlatform.SupportsRequirement("ComSensor") Then
            ' Add SmartVue modules for ComSensors
            Dim smartVueGroup As New ShortStackDisplayableResourceGroup(Me, "ComSensors", GetType(ShortStackSmartVueModuleResource), currentApplication.ProjectManager.Project.ResourceManager)
            ' Unlike the wireless group, this status type list names the module resource type
            ' itself.
            Dim smartVueCommonGroup As New ShortStackDisplayableStatusResourceGroup(Me, "Common Network Variables", GetType(ShortStackNetworkVariableStatusResource), currentApplication.ProjectManager.Project.ResourceManager, New Type() {GetType(ShortStackSmartVueModuleResource)})
            smartVueGroup.DisplayableObjects.Add(smartVueCommonGroup)
            DisplayableObjects.Add(smartVueGroup)
        End If

        If Application.DevicePlatform.SupportsRequirement("Template:MultiSensor") Then
            Dim MultiSensorGroup As New ShortStackDisplayableResourceGroup(Me, "Multi Sensors", GetType(ShortStackMultiSensorResource), currentApplication.ProjectManager.Project.ResourceManager)
            Dim MultiSensorCommonGroup As New ShortStackDisplayableStatusResourceGroup(Me, "Common Network Variables", GetType(ShortStackNetworkVariableStatusResource), currentApplication.ProjectManager.Project.ResourceManager, New Type() {GetType(ShortStackMultiSensorResource)})
            MultiSensorGroup.DisplayableObjects.Add(MultiSensorCommonGroup)
            DisplayableObjects.Add(MultiSensorGroup)
        End If

        If Application.DevicePlatform.SupportsRequirement("Template:GenericExtension") Then
            'Add generic extension
            Dim genericExtensionGroup As New ShortStackDisplayableResourceGroup(Me, "Subnet Extensions", GetType(ShortStackGenericExtensionResource), currentApplication.ProjectManager.Project.ResourceManager)
            DisplayableObjects.Add(genericExtensionGroup)
        End If

        'Configuration variables
        Dim configVariablesContainer As New DisplayableVariableTreeContainer(Me, currentApplication.ProjectManager.Project.VariableManager, "Configuration Variables", GetType(ShortStackLiveVariable))
        configVariablesContainer.Initialize()
        ' Added last, so Configuration Variables is the final top-level node.
        DisplayableObjects.Add(configVariablesContainer)

    End Sub

    ''' <summary>
    ''' Allocates every free index of a resource type up to the platform maximum, inside a batch
    ''' update so the tree refreshes once. Example: with a maximum of 4 and indices 0 and 2 in use,
    ''' resources are created at 1 and 3. A maximum of 0 creates nothing.
    ''' </summary>
    Private Sub CreateResources(ByVal manager As ResourceManager, ByVal resourceType As Type)
        Try
            NotifyBatchUpdateStarted(EventArgs.Empty)
            ' VB evaluates the For upper bound once, so the maximum is read a single time before
            ' the loop starts.
            For i As Integer = 0 To Application.DevicePlatform.GetMaximumNumberOfResource(resourceType) - 1
                ' Only unused indices get a new resource, so resources already in the project keep
                ' their settings.
                If Not manager.IsResourceIndexUsed(resourceType, i, True) Then
                    manager.AddResourceInfo(manager.Project.DevicePlatform.CreateResource(resourceType, i))
                End If
            Next i
        Catch e As ArgumentOutOfRangeException
            'Raised if not a single license is available.
            'Do nothing on this.
        Finally
            ' The Finally pairs NotifyBatchUpdateStarted with a finish even when the loop ends
            ' through the swallowed exception. Resources added before that exception remain.
            NotifyBatchUpdateFinished(EventArgs.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Registers each resource type with the setup routine that OnObjectAdded applies to it. Entry
    ''' order does not affect results, because GetSetupMethodForDisplayableObject checks the exact
    ''' type before any base type.
    ''' </summary>
    Private Sub RegisterSetupMethods()
        ' These two entries also serve any value or constant resource class deriving from these
        ' types that has no entry of its own.
        m_SetupMethods.Add(GetType(ShortStackObjectValueResource), Sub(v) SetupValueObjects(v))
        m_SetupMethods.Add(GetType(ShortStackObjectConstantResource), Sub(v) SetupConstantObjects(v))

        m_SetupMethods.Add(GetType(ShortStackHardwareInputResource), Sub(v) SetupHardwareInputObject(v))
        m_SetupMethods.Add(GetType(ShortStackHardwareOutputResource), Sub(v) SetupHardwareOutputObject(v))
        ' An exact entry like this one always wins over an entry reached through a base type,
        ' since lookup starts at the runtime type.
        m_SetupMethods.Add(GetType(ShortStackFloatingOutputResource), Sub(v) SetupFloatingOutputObject(v))

        m_SetupMethods.Add(GetType(ShortStackSpaceComfortControllerResource), Sub(v) SetupSpaceComfortControllerObject(v))

        m_SetupMethods.Add(GetType(ShortStackPidResource), Sub(v) SetupPidLoopObject(v))

        m_SetupMethods.Add(GetType(ShortStackTimerResource), Sub(v) SetupTimerObject(v))

        m_SetupMethods.Add(GetType(ShortStackRealTimeClockResource), Sub(v) SetupRealTimeClockObject(v))

        m_SetupMethods.Add(GetType(ShortStackCalendarResource), Sub(v) SetupCalendarObject(v))

        m_SetupMethods.Add(GetType(ShortStackScheduleResource), Sub(v) SetupScheduleObject(v))

        m_SetupMethods.Add(GetType(InternalVariableResource), Sub(v) SetupInternalVariableObject(v))

        m_SetupMethods.Add(GetType(ShortStackSmartVueModuleResource), Sub(v) SetupSmartVueModuleObject(v))

        m_SetupMethods.Add(GetType(ShortStackWirelessInputResource), Sub(v) SetupWirelessInputObject(v))

        m_SetupMethods.Add(GetType(ShortStackWirelessModuleResource), Sub(v) SetupWirelessModuleObject(v))

        m_SetupMethods.Add(GetType(ShortStackMultiSensorResource), Sub(v) SetupMultiSensorObject(v))

        m_SetupMethods.Add(GetType(ShortStackNetworkVariableInputResource), Sub(v) SetupNetworkVariableInputObject(v))
        m_SetupMethods.Add(GetType(ShortStackNetworkVariableOutputResource), Sub(v) SetupNetworkVariableOutputObject(v))

        m_SetupMethods.Add(GetType(ShortStackSetpointConstantResource), Sub(v) SetupSetpointConstanObject(v))

        m_SetupMethods.Add(GetType(ShortStackLightAndSunblindModuleResource), Sub(v) SetupLightAndSunblindModuleObject(v))
        m_SetupMethods.Add(GetType(ShortStackLightOutputResource), Sub(v) SetupLightOutputObject(v))
        m_SetupMethods.Add(GetType(ShortStackSunblindOutputResource), Sub(v) SetupSunblindOutputObject(v))

        m_SetupMethods.Add(GetType(ShortStackGenericExtensionResource), Sub(v) SetupGenericExtensionObject(v))

        m_SetupMethods.Add(GetType(ShortStackVavActuatorResource), Sub(v) SetupVavActuatorObject(v))
        m_SetupMethods.Add(GetType(ShortStackVavDiffPressureResource), Sub(v) SetupVavDiffPressureResourceObject(v))

        m_SetupMethods.Add(GetType(ShortStackLcdScreenResource), Sub(v) SetupLcdScreenObject(v))

    End Sub

    ''' <summary>
    ''' Group nodes get a ShortStackResourcesSummary, and every other node gets a property editor
    ''' from GetDynamicUIDisplayControl. Only the property editors receive the customization
    ''' handlers.
    ''' </summary>
    Private Function GetDisplayControl(ByVal obj As IDisplayableObject) As Windows.Forms.Control Implements IDisplayControlProvider.GetDisplayControl
        Dim propertiesControl As Windows.Forms.Control
        If TypeOf obj Is DisplayableObjectGroup Then
            propertiesControl = New ShortStackResourcesSummary(Application, obj)
        Else
            propertiesControl = GetDynamicUIDisplayControl(obj)
        End If

        Return propertiesControl
    End Function

    ''' <summary>
    ''' Chooses an editor by selection kind. A multiple selection gets one editor over all its
    ''' property containers, and some resource types get a dedicated editor. Anything else falls
    ''' back to a plain PropertyContainerDynamicUI.
    ''' </summary>
    Private Function GetDynamicUIDisplayControl(ByVal obj As IDisplayableObject) As PropertyContainerDynamicUI
        Dim propertyControl As PropertyContainerDynamicUI = Nothing

        If TypeOf obj Is MultiplePropertyContainerDisplayableObjects Then
            Dim multiObjectConfiguration = New ShortStackMultiplePropertyContainerConfiguration(Application)
            ' OfType drops selected items that are not PropertyContainerDisplayableObject, so only
            ' the containers of matching items are edited together.
            multiObjectConfiguration.PropertyContainers.AddRange((From o In DirectCast(obj, MultiplePropertyContainerDisplayableObjects).DisplayableObjects.OfType(Of PropertyContainerDisplayableObject)() Select o.Container))
            propertyControl = multiObjectConfiguration
        ElseIf TypeOf obj Is DisplayableResource Then
            Dim displayableResource = DirectCast(obj, DisplayableResource)
            ' Select Case True runs the first case whose test is True. If a resource passed more
            ' than one TypeOf test, the earlier case would decide its editor.
            Select Case True
                Case TypeOf displayableResource.Resource Is ShortStackHardwareInputResource
                    propertyControl = New ShortStackHardwareInputViewModelConfiguration(Application)
                Case TypeOf displayableResource.Resource Is ShortStackHardwareOutputResource
                    propertyControl = New ShortStackHardwareOutputViewModelConfiguration(Application)
                Case TypeOf displayableResource.Resource Is ShortStackFloatingOutputResource
                    propertyControl = New ShortStackFloatingOutputViewModelConfiguration(Application)
                Case TypeOf displayableResource.Resource Is ShortStackLightAndSunblindModuleResource
                    propertyControl = New ShortStackLightAndSunblindModuleConfiguration(Application)
                Case TypeOf displayableResource.Resource Is ShortStackNetworkVariableResource
                    propertyControl = New ShortStackResourceViewModelConfiguration(Application)
            End Select
        End If

        ' Resources of any type not listed above, such as PID loops or timers, reach this
        ' fallback.
        If propertyControl Is Nothing Then
            propertyControl = New PropertyContainerDynamicUI
        End If

        ' Every control this method returns, fallback included, gets the same handler list.
        RegisterDynamicUICustomizationHandlers(propertyControl)

        Return propertyControl
    End Function

    ''' <summary>
    ''' Adds the handlers in a fixed order and gives each one the control it customizes. The last
    ''' handler also receives the UI platform's recent unit manager.
    ''' </summary>
    Private Sub RegisterDynamicUICustomizationHandlers(ByVal dynamicUIControl As PropertyContainerDynamicUI)
        dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUICovPropertiesValidationCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New ShortStackDynamicUIExtendedCovPropertiesValidationCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New ShortStackDynamicUILookupTableCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New ShortStackDynamicUIRecreatingCustomEditorCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New ShortStackDynamicUIRealTimeClockCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New ShortStackDynamicUILcdGroupCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New ShortStackDynamicUISmartVueModuleCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New ShortStackDynamicUIWirelessCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New ShortStackDynamicUICommonResourceConfigureLinkCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New ShortStackDynamicUIFormatLinkCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUIPowerListMemberChangingCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUISimpleVariableCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUILcdLineEditorCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New CommonDynamicUIObjectUnitRecentUnitsConfigCustomizationHandler(dynamicUIControl, Application.UIPlatform.RecentUnitManager))
    End Sub

    ''' <summary>
    ''' Base processing runs first. A displayable resource then gets the setup routine found for its
    ''' resource's runtime type.
    ''' </summary>
    Protected Overrides Sub OnObjectAdded(ByVal e As DisplayableObjectEventArgs)
        MyBase.OnObjectAdded(e)

        If TypeOf e.Object Is DisplayableResource Then
            Dim setupMethod As Action(Of IDisplayableObject) = Nothing

            If TypeOf e.Object Is DisplayableResource Then
                ' GetType returns the runtime type, so a subclass with no entry of its own still
                ' resolves through its base types.
                setupMethod = GetSetupMethodForDisplayableObject(CType(e.Object, DisplayableResource).Resource.GetType)
            End If

            ' A type with no entry anywhere in its chain gets no setup and keeps the flags and
            ' actions it was created with.
            If Not setupMethod Is Nothing Then
                setupMethod(e.Object)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the first registered routine found while walking from the given type up to Object,
    ''' checking the class itself and then its interfaces at each level. Example: for a class X
    ''' derived from ShortStackObjectValueResource, with no entry for X or its interfaces, the walk
    ''' misses on X. It then sets t to ShortStackObjectValueResource and returns SetupValueObjects.
    ''' Returns Nothing when no level matches.
    ''' </summary>
    Private Function GetSetupMethodForDisplayableObject(ByVal setupMethodAssociatedType As Type) As Action(Of IDisplayableObject)
        Dim t = setupMethodAssociatedType
        Dim method As Action(Of IDisplayableObject) = Nothing
        While (Not t Is Nothing) AndAlso method Is Nothing
            ' TryGetValue sets method to Nothing on a miss, so the While condition keeps looping
            ' until a hit.
            If m_SetupMethods.TryGetValue(t, method) = False Then
                'Check if an interface explicitly provides a setup method.
                For Each i In t.GetInterfaces
                    ' GetInterfaces includes inherited interfaces and returns them in no defined
                    ' order. If two registered interfaces matched, which one wins would not be
                    ' fixed.
                    If m_SetupMethods.TryGetValue(i, method) Then
                        Exit For
                    End If
                Next
            End If
            ' Moves up even after a hit, but the While test then stops because method is set.
            ' Object's BaseType is Nothing, which ends a walk that finds nothing.
            t = t.BaseType
        End While
        Return method
    End Function

    ''' <summary>
    ''' Inserts the Create Live Configuration Variable action directly before the
    ''' bind-to-new-variable-group action, or at the end when that action is missing. Example: [A,
    ''' Bind, C] gives an insert index of 1 and becomes [A, CreateLive, Bind, C]. BeginGroup starts
    ''' a new section at the inserted action.
    ''' </summary>
    Private Sub SetupShortStackPresentValueHolder(displayableResource As DisplayableResource)
        Dim liveVariableInsertIndex = displayableResource.Actions.Count

        Dim anchorAction = displayableResource.Actions.GetActionByKey(BindToNewConfigurationVariableGroupActionName)
        If Not anchorAction Is Nothing Then
            liveVariableInsertIndex = displayableResource.Actions.IndexOf(anchorAction)
        End If

        ' The key inserted here is the one SupportsToCreateLiveVariable later looks for.
        displayableResource.Actions.Insert(liveVariableInsertIndex, New DisplayableObjectAction(CreateLiveVariableActionKey, "Create Live Configuration Variable...", Braretix.Network.Win.Runtime.ResourceImageManager.GetResourceImage("AddLiveVariable"), AddressOf OnAddNewLiveVariable) With {.BeginGroup = True})
    End Sub

    ''' <summary>
    ''' Constants and values share the same setup: removable, format changeable, and given the
    ''' live-variable action.
    ''' </summary>
    Private Sub SetupConstantObjects(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = True

        AddLonWorksObjects(displayableResource)
        SetupShortStackPresentValueHolder(displayableResource)
    End Sub

    Private Sub SetupValueObjects(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = True

        AddLonWorksObjects(displayableResource)
        SetupShortStackPresentValueHolder(displayableResource)
    End Sub

    ''' <summary>
    ''' Hardware inputs are preallocated per index, and removal is off. The change-type action goes
    ''' before the bind action, and SetupShortStackPresentValueHolder then inserts before that same
    ''' bind action. So [A, Bind] becomes [A, ChangeType, Bind] and then [A, ChangeType, CreateLive,
    ''' Bind].
    ''' </summary>
    Private Sub SetupHardwareInputObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = False
        displayableResource.SupportsChangeFormat = True

        Dim anchorAction = displayableResource.Actions.Count
        Dim refAction = displayableResource.Actions.GetActionByKey(BindToNewConfigurationVariableGroupActionName)
        If Not refAction Is Nothing Then
            anchorAction = displayableResource.Actions.IndexOf(refAction)
        End If

        displayableResource.Actions.Insert(anchorAction, New DisplayableObjectAction(ChangeNetworkVariableTypeActionName, ChangeNetworkVariableTypeActionText, GplApplication.GetApplicationImage("ChangeType"), AddressOf OnChangeNetworkVariableType))

        AddLonWorksObjects(displayableResource)
        SetupShortStackPresentValueHolder(displayableResource)
    End Sub

    ''' <summary>
    ''' The space comfort controller cannot be removed and gets neither a change-type nor a
    ''' live-variable action.
    ''' </summary>
    Private Sub SetupSpaceComfortControllerObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = False
        displayableResource.SupportsChangeFormat = True

        AddLonWorksObjects(displayableResource)
    End Sub

    ''' <summary>
    ''' Same action layout as hardware inputs, with removal off just like the preallocated inputs.
    ''' </summary>
    Private Sub SetupHardwareOutputObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = False
        displayableResource.SupportsChangeFormat = True

        Dim anchorAction = displayableResource.Actions.Count
        Dim refAction = displayableResource.Actions.GetActionByKey(BindToNewConfigurationVariableGroupActionName)
        If Not refAction Is Nothing Then
            anchorAction = displayableResource.Actions.IndexOf(refAction)
        End If

        displayableResource.Actions.Insert(anchorAction, New DisplayableObjectAction(ChangeNetworkVariableTypeActionName, ChangeNetworkVariableTypeActionText, GplApplication.GetApplicationImage("ChangeType"), AddressOf OnChangeNetworkVariableType))

        AddLonWorksObjects(displayableResource)
        SetupShortStackPresentValueHolder(displayableResource)
    End Sub

    Private Sub AddLonWorksObjects(ByVal displayableResource As DisplayableResource)
    End Sub

    ''' <summary>
    ''' Unlike hardware outputs, floating pairs can be removed. They get neither a change-type nor a
    ''' live-variable action.
    ''' </summary>
    Private Sub SetupFloatingOutputObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = True

        AddLonWorksObjects(displayableResource)
    End Sub

    ''' <summary>
    ''' Network variable outputs and inputs are removable and get the same change-type plus
    ''' live-variable layout as hardware I/O.
    ''' </summary>
    Private Sub SetupNetworkVariableOutputObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = True

        AddLonWorksObjects(displayableResource)

        Dim anchorAction = displayableResource.Actions.Count
        Dim refAction = displayableResource.Actions.GetActionByKey(BindToNewConfigurationVariableGroupActionName)
        If Not refAction Is Nothing Then
            anchorAction = displayableResource.Actions.IndexOf(refAction)
        End If

        displayableResource.Actions.Insert(anchorAction, New DisplayableObjectAction(ChangeNetworkVariableTypeActionName, ChangeNetworkVariableTypeActionText, GplApplication.GetApplicationImage("ChangeType"), AddressOf OnChangeNetworkVariableType))

        SetupShortStackPresentValueHolder(displayableResource)
    End Sub
    ''' <summary>
    ''' Mirrors the output routine above, step for step.
    ''' </summary>
    Private Sub SetupNetworkVariableInputObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = True

        AddLonWorksObjects(displayableResource)

        Dim anchorAction = displayableResource.Actions.Count
        Dim refAction = displayableResource.Actions.GetActionByKey(BindToNewConfigurationVariableGroupActionName)
        If Not refAction Is Nothing Then
            anchorAction = displayableResource.Actions.IndexOf(refAction)
        End If

        displayableResource.Actions.Insert(anchorAction, New DisplayableObjectAction(ChangeNetworkVariableTypeActionName, ChangeNetworkVariableTypeActionText, GplApplication.GetApplicationImage("ChangeType"), AddressOf OnChangeNetworkVariableType))

        SetupShortStackPresentValueHolder(displayableResource)
    End Sub

    ''' <summary>
    ''' Single-resource change-type handler. Resources that do not implement
    ''' INetworkVariableChangeableType are ignored. The DirectCast requires the UI platform to be a
    ''' ShortStackUIPlatform and throws InvalidCastException otherwise.
    ''' </summary>
    Private Sub OnChangeNetworkVariableType(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        Dim networkvariableChange = TryCast(CType(obj, ShortStackDisplayableResource).Resource, INetworkVariableChangeableType)
        If networkvariableChange IsNot Nothing Then
            Dim ssPlatform As ShortStackUIPlatform = DirectCast(Application.UIPlatform, ShortStackUIPlatform)

            ssPlatform.ChangeNetworkVariableType(networkvariableChange, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Sets no flags, so setpoint constants keep the defaults they were created with and get no
    ''' live-variable action.
    ''' </summary>
    Private Sub SetupSetpointConstanObject(ByVal displayableResource As DisplayableResource)
        AddLonWorksObjects(displayableResource)
    End Sub

    ''' <summary>
    ''' Gives a removable, fixed-format node an Add Floating Pair action. Its icon is the floating
    ''' output block image converted to ShortStack colors.
    ''' </summary>
    Private Sub SetupHardwareIOModuleObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = False

        ' The (0) index requires ShortStackFloatingOutputResource to carry a
        ' ResourceBlockInfoAttribute, inherited ones included; without one this line throws.
        Dim attributes As ResourceBlockInfoAttribute = DirectCast(GetType(ShortStackFloatingOutputResource).GetCustomAttributes(GetType(ResourceBlockInfoAttribute), True)(0), ResourceBlockInfoAttribute)
        Dim img = CType(CType(attributes.Block, Braretix.Gpl.Model.Shapes.Shape).GetImage(), System.Drawing.Bitmap)

        'Replace default image in Shortstack colors.
        CustomizablePropertyManager.TryInvokeFunction(GetType(Braretix.Gpl.Model.Shapes.Shape), "GetConvertedImage", img, attributes.Block, img)

        ' Uses the same key, handler and query callback as the action on the Hardware Outputs
        ' group, so availability follows the same two-output rule.
        displayableResource.Actions.Add(New DisplayableObjectAction("AddIOModuleFloatingOutputs", "Add Floating Pair", img, AddressOf OnAddIOModuleFloatingOutputs, AddressOf OnQueryAddIOModuleFloatingOutputs) With {.BeginGroup = True})
    End Sub

    Private Sub SetupPidLoopObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = True

        AddLonWorksObjects(displayableResource)
    End Sub

    Private Sub SetupPidAnalogValueObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = False
        displayableResource.SupportsChangeFormat = False

        AddLonWorksObjects(displayableResource)
    End Sub

    Private Sub SetupTimerObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = True

        AddLonWorksObjects(displayableResource)
    End Sub

    Private Sub SetupRealTimeClockObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = False
        displayableResource.SupportsChangeFormat = False
        displayableResource.AllowRename = False 'This resource has the same name than a publisher variable.

        AddLonWorksObjects(displayableResource)
    End Sub

    ''' <summary>
    ''' Calendar nodes get the change-type action before the bind action. When sub-objects are
    ''' supported, they also get a Build Calendar action at the very top.
    ''' </summary>
    Private Sub SetupCalendarObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = True

        Dim anchorAction = displayableResource.Actions.Count
        Dim refAction = displayableResource.Actions.GetActionByKey(BindToNewConfigurationVariableGroupActionName)
        If Not refAction Is Nothing Then
            anchorAction = displayableResource.Actions.IndexOf(refAction)
        End If

        displayableResource.Actions.Insert(anchorAction, New DisplayableObjectAction(ChangeNetworkVariableTypeActionName, ChangeNetworkVariableTypeActionText, GplApplication.GetApplicationImage("ChangeType"), AddressOf OnChangeNetworkVariableType))

        If displayableResource.SupportsSubObjects Then
            ' Inserting at 0 shifts the former first action to index 1, which then starts a new
            ' section. Actions(1) always exists because the change-type action was inserted just
            ' above. Example: an empty list becomes [ChangeType], then [BuildCalendar,
            ' ChangeType], with ChangeType opening the new section.
            displayableResource.Actions.Insert(0, New DisplayableObjectAction("ConfigureCalendar", "Build Calendar...", CType(displayableResource.Resource, ShortStackCalendarResource).GetImage(), AddressOf OnConfigureSchedulesAndCalendars))
            displayableResource.Actions(1).BeginGroup = True
        End If

        AddLonWorksObjects(displayableResource)
    End Sub

    ''' <summary>
    ''' Mirrors the calendar setup, with Build Schedule in place of Build Calendar. Both actions
    ''' open OnConfigureSchedulesAndCalendars.
    ''' </summary>
    Private Sub SetupScheduleObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = True

        Dim anchorAction = displayableResource.Actions.Count
        Dim refAction = displayableResource.Actions.GetActionByKey(BindToNewConfigurationVariableGroupActionName)
        If Not refAction Is Nothing Then
            anchorAction = displayableResource.Actions.IndexOf(refAction)
        End If

        displayableResource.Actions.Insert(anchorAction, New DisplayableObjectAction(ChangeNetworkVariableTypeActionName, ChangeNetworkVariableTypeActionText, GplApplication.GetApplicationImage("ChangeType"), AddressOf OnChangeNetworkVariableType))

        If displayableResource.SupportsSubObjects Then
            displayableResource.Actions.Insert(0, New DisplayableObjectAction("ConfigureSchedule", "Build Schedule...", CType(displayableResource.Resource, ShortStackScheduleResource).GetImage(), AddressOf OnConfigureSchedulesAndCalendars))
            displayableResource.Actions(1).BeginGroup = True
        End If

        AddLonWorksObjects(displayableResource)
    End Sub

    ''' <summary>
    ''' Internal variables are removable and format changeable but get no live-variable action.
    ''' </summary>
    Private Sub SetupInternalVariableObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = True

        AddLonWorksObjects(displayableResource)
    End Sub

    Private Sub SetupTrendLogObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = False
        displayableResource.SupportsChangeFormat = False

        AddLonWorksObjects(displayableResource)
    End Sub
    ''' <summary>
    ''' SmartVue modules are removable. Their format flag is left as created.
    ''' </summary>
    Private Sub SetupSmartVueModuleObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True

        If displayableResource.SupportsSubObjects Then
            ' A module shape is instantiated only to borrow its image. The image is converted to
            ' the resource color scheme for the Configure Scenes action placed first.
            Dim SmartVueModule = Activator.CreateInstance(GetType(Braretix.Gpl.Model.Shapes.Blocks.ShortStack.ShortStackSmartVueModule))
            displayableResource.Actions.Insert(0, New DisplayableObjectAction("ConfigureSmartVueScenes", "Configure Scenes...", ResourceUsageInfo.ConvertImageToResourceColorScheme(CType(SmartVueModule.GetImage(), Drawing.Image), SmartVueModule.GetType), AddressOf OnConfigureSmartVueScenes))
        End If

        AddLonWorksObjects(displayableResource)
    End Sub
    Private Sub SetupNotificationClassObject(ByVal displayableResource As DisplayableResource)
        'Not supported.
    End Sub
    Private Sub SetupSmartVueShortStackObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = False
        displayableResource.SupportsChangeFormat = True

        AddLonWorksObjects(displayableResource)
    End Sub

    Private Sub SetupMultiSensorObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = False 'cannot change format, since it gets its data from modbus

        AddLonWorksObjects(displayableResource)
    End Sub
    Private Sub SetupMultiSensorInputObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = False
        displayableResource.SupportsChangeFormat = True

        AddLonWorksObjects(displayableResource)
    End Sub
    ''' <summary>
    ''' Wireless modules are removable with a fixed format. The wireless inputs listed under them
    ''' cannot be removed but can change format.
    ''' </summary>
    Private Sub SetupWirelessModuleObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = False

        AddLonWorksObjects(displayableResource)
    End Sub

    Private Sub SetupWirelessInputObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = False
        displayableResource.SupportsChangeFormat = True

        AddLonWorksObjects(displayableResource)
    End Sub

    ''' <summary>
    ''' Light and sunblind modules can be removed, whereas the light and sunblind outputs below
    ''' cannot. The format flag is left as created for all three.
    ''' </summary>
    Private Sub SetupLightAndSunblindModuleObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True

        AddLonWorksObjects(displayableResource)
    End Sub

    Private Sub SetupSunblindOutputObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = False
        AddLonWorksObjects(displayableResource)
    End Sub

    Private Sub SetupLightOutputObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = False

        AddLonWorksObjects(displayableResource)
    End Sub

    ''' <summary>
    ''' Subnet extensions are removable; their format flag is left as created.
    ''' </summary>
    Private Sub SetupGenericExtensionObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True

        AddLonWorksObjects(displayableResource)
    End Sub

    ''' <summary>
    ''' Differential pressure resources get the change-type action but, unlike hardware I/O, no
    ''' live-variable action. The actuator below gets neither.
    ''' </summary>
    Private Sub SetupVavDiffPressureResourceObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = False

        Dim anchorAction = displayableResource.Actions.Count
        Dim refAction = displayableResource.Actions.GetActionByKey(BindToNewConfigurationVariableGroupActionName)
        If Not refAction Is Nothing Then
            anchorAction = displayableResource.Actions.IndexOf(refAction)
        End If

        displayableResource.Actions.Insert(anchorAction, New DisplayableObjectAction(ChangeNetworkVariableTypeActionName, ChangeNetworkVariableTypeActionText, GplApplication.GetApplicationImage("ChangeType"), AddressOf OnChangeNetworkVariableType))

        AddLonWorksObjects(displayableResource)
    End Sub

    Private Sub SetupVavActuatorObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = False

        AddLonWorksObjects(displayableResource)
    End Sub

    ''' <summary>
    ''' LCD screens are removable with a fixed format and get no extra actions.
    ''' </summary>
    Private Sub SetupLcdScreenObject(ByVal displayableResource As DisplayableResource)
        displayableResource.SupportsRemove = True
        displayableResource.SupportsChangeFormat = False
    End Sub

    ''' <summary>
    ''' Adds nothing to the base rule: an object is multi-selectable exactly when the base says so.
    ''' </summary>
    Protected Overrides Function IsMultiSelectable(obj As Network.Win.ObjectTree.IDisplayableObject) As Boolean
        If MyBase.IsMultiSelectable(obj) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Builds the base multi-selection object, then offers a combined change-type action only under
    ''' one condition. Every selected node must be a displayable resource whose resource implements
    ''' INetworkVariableChangeableType and is not a hardware output. Example: two network variable
    ''' inputs qualify, but one input plus a group node does not. An empty list leaves the flag
    ''' True, so the action is added.
    ''' </summary>
    Public Overrides Function CreateMultipleSelectionObject(ByVal selectedObjects As System.Collections.Generic.List(Of Network.Win.ObjectTree.IDisplayableObject)) As Network.Win.ObjectTree.MultipleDisplayableObject

        Dim obj = MyBase.CreateMultipleSelectionObject(selectedObjects)

        'add specific action to the changing type
        Dim areAllResource As Boolean = True
        ' A non-resource node ends the scan at once. A failing resource only clears the flag, and
        ' the scan goes on.
        For Each dispObj In selectedObjects
            If TypeOf dispObj Is DisplayableResource Then
                If Not TypeOf CType(dispObj, DisplayableResource).Resource Is INetworkVariableChangeableType Then
                    areAllResource = False
                End If
                ' Hardware outputs are excluded from the combined change even when they implement
                ' the interface.
                If TypeOf CType(dispObj, DisplayableResource).Resource Is ShortStackHardwareOutputResource Then
                    areAllResource = False
                End If
            Else
                areAllResource = False
                Exit For
            End If
        Next

        If areAllResource Then
            obj.Actions.Insert(0, New DisplayableObjectAction(ChangeNetworkVariableTypeActionName, ChangeNetworkVariableTypeActionText, GplApplication.GetApplicationImage("ChangeType"), AddressOf OnNetWorkVariablersChangeType))

        End If

        ' Sorting by weight runs after the insert, so the action's weight, not index 0, decides
        ' where it ends up.
        obj.Actions.Sort(AddressOf DisplayableObjectActionCollection.OnSortActionsByWeight)
        Return obj

    End Function

    ''' <summary>
    ''' Enables Add Floating Pair only when the UI platform reports two or more hardware outputs
    ''' usable for a pair.
    ''' </summary>
    Private Function OnQueryAddIOModuleFloatingOutputs(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject) As Boolean
        Return (CType(Application.UIPlatform, ShortStackUIPlatform).GetHardwareOutputAvailableNumberForCreatingFloatingPair(False) >= 2)
    End Function

    ''' <summary>
    ''' Creates one floating output resource at the first index the resource manager offers, then
    ''' selects the clicked node's last child.
    ''' </summary>
    Private Sub OnAddIOModuleFloatingOutputs(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        Dim index = Application.ProjectManager.Project.ResourceManager.GetFirstResourceIndex(GetType(ShortStackFloatingOutputResource), True)
        Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(ShortStackFloatingOutputResource), Nothing, String.Empty, True, 0, index)

        ' The Count check guards the Count - 1 index. With no children, nothing is selected.
        If obj.DisplayableObjects.Count > 0 Then
            RequestSelection(New IDisplayableObject() {obj.DisplayableObjects(obj.DisplayableObjects.Count - 1)})
        End If
    End Sub

    Private Sub OnCreateFloatingPair(ByVal action As DisplayableObjectAction, ByVal obj As MultiplePropertyContainerDisplayableObjects)

    End Sub

    ''' <summary>
    ''' Decides whether an output can join a new floating pair and, when it can, writes its index
    ''' into floatingOutputProperty. If already floating, it asks whether to continue without the
    ''' output; Yes returns True and leaves the property untouched. If unassigned, the index is
    ''' written and True is returned. For any other signal type, Yes unassigns it and writes the
    ''' index, No continues without it, and Cancel returns False.
    ''' </summary>
    Private Function AssociateOutputToFloatingPair(ByVal output As ShortStackHardwareOutputResource, ByVal floatingOutputProperty As ObjectProperty) As Boolean
        If output.SignalType.Value = OutputSignalType.Floating Then
            Return MessageBox.Show(String.Format("The output '{0}' is already member of a floating pair.{1}Do you want to create the floating pair without this output?", output.Name, System.Environment.NewLine), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes
        ElseIf output.SignalType.Value = OutputSignalType.Unassigned Then
            'Output is not configured
            floatingOutputProperty.Value = output.Index
            Return True
        Else
            ' Uses the enum member description of the current signal type to name the previous
            ' configuration in the prompt.
            Dim previousConfiguration = EnumTools.GetEnumMemberDescription(GetType(OutputSignalType), CType(output.SignalType.Value, [Enum]))
            Dim answer = MessageBox.Show(String.Format("The output '{0}' is configured in '{1}'.{2}Do you still want to use it in a floating pair?", output.Name, previousConfiguration, System.Environment.NewLine), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If answer = DialogResult.Yes Then
                output.SignalType.Value = OutputSignalType.Unassigned
                floatingOutputProperty.Value = output.Index
            End If

            ' Example: an answer of No gives Not (No = Cancel), which is True, so the caller
            ' continues with the property unchanged. Only Cancel yields False.
            Return Not answer = DialogResult.Cancel
        End If

    End Function

    Private Sub OnDuplicateResources(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)

    End Sub

    ''' <summary>
    ''' Passes the resource to the UI platform's schedule or calendar builder. The DirectCast throws
    ''' if the UI platform is not a ShortStackUIPlatform.
    ''' </summary>
    Private Sub OnConfigureSchedulesAndCalendars(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        Dim ssPlatform As ShortStackUIPlatform = DirectCast(Application.UIPlatform, ShortStackUIPlatform)

        ssPlatform.BuildScheduleOrCalendar(CType(obj, DisplayableResource).Resource)
    End Sub

    ''' <summary>
    ''' Runs the scene editor modally for the clicked resource. Using disposes the dialog after it
    ''' closes.
    ''' </summary>
    Private Sub OnConfigureSmartVueScenes(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        Using smartVueConfiguration As New ShortStackSmartVueConfiguration()
            smartVueConfiguration.Application = Application
            smartVueConfiguration.Resource = CType(obj, DisplayableResource).Resource
            smartVueConfiguration.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Shows an error box and stops when the device is offline. If modules already exist, it asks
    ''' first, defaulting to No, because learning deletes them; otherwise it learns straight away.
    ''' </summary>
    Private Sub OnLearnLightAndSunblindModules(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        If Not Application.DevicePlatform.DeviceIsOnline Then
            MessageBox.Show("The device must be online to perform this operation.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Dim execute As Boolean = True

        If Application.ProjectManager.Project.ResourceManager.GetResources(GetType(ShortStackLightAndSunblindModuleResource), True).Count > 0 Then
            execute = MessageBox.Show("The learn action will cause any existing modules to be deleted." + System.Environment.NewLine + "Do you want to continue?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
        End If

        If execute Then
            LearnLightAndSunblindModules()
        End If
    End Sub

    ''' <summary>
    ''' Replaces all light and sunblind modules with those the device reports. Existing modules are
    ''' deleted, extension info is read, and a module resource is created for each available device
    ''' with its type and index. The wait cursor and batch update are undone in Finally, even when a
    ''' step throws.
    ''' </summary>
    Private Sub LearnLightAndSunblindModules()
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        NotifyBatchUpdateStarted(EventArgs.Empty)
        Try
            Dim lightAndSunBlindModules = Application.ProjectManager.Project.ResourceManager.GetResources(GetType(ShortStackLightAndSunblindModuleResource), True)

            For Each resource In lightAndSunBlindModules
                ' Deletion comes before the device query, so if the query throws, the old modules
                ' stay deleted.
                resource.Delete()
            Next

            Dim manager As New ShortStackDeviceExtensionInfoManager(CType(Application.DevicePlatform, ShortStackPlatform))


            Dim extListInfo = manager.GetDeviceExtensionInfo(DeviceExtensionType.LightAndSunblind)

            For Each extInfo In extListInfo
                ' Entries not marked available get no resource, so there can be fewer modules than
                ' returned entries.
                If extInfo.IsDeviceAvailable Then
                    ' The new resource is registered with AddResourceInfo before its identifier
                    ' and number are set from the extension entry.
                    Dim resource As ShortStackLightAndSunblindModuleResource = CType(Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(ShortStackLightAndSunblindModuleResource), Nothing, String.Empty, True), ShortStackLightAndSunblindModuleResource)
                    Application.ProjectManager.Project.ResourceManager.AddResourceInfo(resource)

                    resource.ModuleIdentifier.Value = extInfo.DeviceType
                    resource.Number.Value = extInfo.Index
                End If
            Next
        Finally
            Cursor.Current = Windows.Forms.Cursors.Default
            NotifyBatchUpdateFinished(EventArgs.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the creator dialog with a suggested name. On OK, it builds the live variable from the
    ''' resource, adds it to the group picked in the dialog and saves it; any other result returns
    ''' with nothing created.
    ''' </summary>
    Protected Overrides Sub OnAddNewLiveVariable(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        Using variableCreator = New VariableCreatorForm(Application.ProjectManager.Project.VariableManager)
            ' The cast holds for nodes built by CreateDisplayableResource, which returns
            ' ShortStackDisplayableResource.
            Dim resourceInfo As ResourceUsageInfo = CType(obj, ShortStackDisplayableResource).Resource
            variableCreator.VariableName = ShortStackLiveVariableCreationHelper.GetSuggestedVariableName(resourceInfo)

            If variableCreator.ShowDialog <> DialogResult.OK Then
                Return
            End If

            Dim newVariable = ShortStackLiveVariableCreationHelper.CreateVariableFromResource(resourceInfo, variableCreator.VariableName)
            variableCreator.SelectedVariableGroup.ChildNodes.Add(newVariable)

            newVariable.Save()
        End Using
    End Sub

    ''' <summary>
    ''' Returns True only for a displayable resource that carries the CreateLiveVariableActionKey
    ''' action. SetupShortStackPresentValueHolder inserts that action for constants, values,
    ''' hardware I/O and network variable I/O.
    ''' </summary>
    Protected Overrides Function SupportsToCreateLiveVariable(ByVal obj As DisplayableObject) As Boolean
        If TypeOf obj Is DisplayableResource Then
            For Each per As DisplayableObjectAction In CType(obj, DisplayableResource).Actions
                If CreateLiveVariableActionKey.Equals(per.Key) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Resource nodes created through this override are ShortStackDisplayableResource, the type
    ''' expected by the casts in OnChangeNetworkVariableType and OnAddNewLiveVariable.
    ''' </summary>
    Protected Overrides Function CreateDisplayableResource(ByVal parent As IDisplayableObject, ByVal resource As AdvancedConfigurableResource) As DisplayableResource
        Return New ShortStackDisplayableResource(parent, resource)
    End Function

    ''' <summary>
    ''' Returns the view model object that the project's view model manager holds for the resource.
    ''' </summary>
    Public Function GetBindingResourceViewModel(ByVal resource As AdvancedConfigurableResource) As IObjectPropertyContainer
        Return resource.Project.ViewModelManager.GetViewModelObject(resource)
    End Function

    ''' <summary>
    ''' Filters relations by the resource types at each end. The target must be an
    ''' AdvancedConfigurableResource. The relation must then point to a wireless input, or come from
    ''' a sunblind output, light output, light and sunblind module, multi sensor or wireless input.
    ''' Example: a relation from a multi sensor to a configurable resource returns True, while one
    ''' from a PID loop to a hardware output returns False.
    ''' </summary>
    Friend Overrides Function CanAddResourceToDisplayableObjects(ByVal relation As Braretix.Gpl.Model.Configuration.ResourceRelationship) As Boolean

        Select Case True
            Case TypeOf relation.ToResource IsNot AdvancedConfigurableResource
                Return False
            ' This case is True when none of the listed types match, which gives the False result.
            Case Not TypeOf relation.ToResource Is ShortStackWirelessInputResource AndAlso Not TypeOf relation.FromResource Is ShortStackSunblindOutputResource AndAlso Not TypeOf relation.FromResource Is ShortStackLightOutputResource AndAlso Not TypeOf relation.FromResource Is ShortStackLightAndSunblindModuleResource AndAlso Not TypeOf relation.FromResource Is ShortStackMultiSensorResource AndAlso Not TypeOf relation.FromResource Is ShortStackWirelessInputResource
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Combined change-type handler. Updates on the multi-selection object are suspended during the
    ''' change and resumed in Finally, even when the change throws.
    ''' </summary>
    Private Sub OnNetWorkVariablersChangeType(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)

        If TypeOf obj Is MultiplePropertyContainerDisplayableObjects Then
            CType(obj, MultiplePropertyContainerDisplayableObjects).SuspendUpdate()
            Try

                'Store current selection as it may be changing.
                Dim lstSelection As New List(Of INetworkVariableChangeableType)

                For Each disp In CType(obj, MultipleDisplayableObject).DisplayableObjects.OfType(Of DisplayableResource)()
                    ' The cast requires every resource to implement
                    ' INetworkVariableChangeableType, which CreateMultipleSelectionObject checks
                    ' before offering this action.
                    lstSelection.Add(CType(disp.Resource, INetworkVariableChangeableType))
                Next

                Dim ssPlatform As ShortStackUIPlatform = DirectCast(Application.UIPlatform, ShortStackUIPlatform)
                ' The whole list goes to the UI platform in a single call.
                ssPlatform.ChangeNetworkVariableType(lstSelection, Nothing)
            Finally
                CType(obj, MultiplePropertyContainerDisplayableObjects).ResumeUpdate()
            End Try
        End If
    End Sub

End Class

End Namespace
