' Keeps one display configuration made of four register lists, a list of conditions, a list of
' enumerations and a tree of scenes that hangs under four fixed holder scenes. Each list raises
' Inserted and Removed events. The handlers here turn those events into ownership through
' SetSceneManager and into the manager's own Added and Removed events, unless m_SuspendEvents is
' set. The constructor builds the fixed default and constant registers, the built-in condition and
' the holders, and a caller must then call CreateDefaultScenes to fill the holders. Compile walks
' enumerations, registers and scenes into an output object supplied by the resource. SaveToXml and
' FromXml round-trip only the user-editable parts and rebuild everything else from the defaults.
Option Strict On
Option Explicit On
Option Infer Off

Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Xml
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Modbus
Imports Braretix.Shared.Generators
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml

Namespace Configuration.Common
''' <summary>
''' Derived managers can add scenes through CreatePlatformSpecificDefaultScenes and change the saved
''' layout through WriteXml. They can reuse the XML reader by passing their own instance to
''' InternalFromXml, and they can intercept every manager event by overriding the matching On...
''' method.
''' </summary>
Public Class SmartVueSceneManager

#Region "Constants"
    ''' <summary>
    ''' Base numbers for compiled register indexes, added by GetRegisterIndex. Each offset is the
    ''' previous offset plus that section's maximum: 0 + 10 default = 10 for standard, 10 + 30 = 40
    ''' for shared, and 40 + 70 = 110 for constant. The compiled ranges are therefore 0-9, 10-39,
    ''' 40-109 and 110-119, and they never overlap. Changing a section maximum below means moving
    ''' every later offset as well.
    ''' </summary>
    Private Const DefaultRegisterIndexOffset As Integer = 0
    Private Const StandardRegisterIndexOffset As Integer = 10
    Private Const SharedRegisterIndexOffset As Integer = 40
    Private Const ConstantRegisterIndexOffset As Integer = 110

    Public Const IconIndexOffset As Integer = 1000

    Public Const MaximumStringLength As Integer = 16
    Public Const MaximumNumberOfConditions As Integer = 15
    ''' <summary>
    ''' Checked by CanAddNewScene against GetNumberOfScenes, which leaves the four root holders out
    ''' of the count.
    ''' </summary>
    Public Const MaximumNumberOfScenes As Integer = 96

    ''' <summary>
    ''' CanAddNewRegister enforces the standard, shared and constant caps. The default section is
    ''' filled to its cap of 10 by CreateDefaultRegisters and never accepts further registers
    ''' through AddRegister.
    ''' </summary>
    Public Const MaximumNumberOfDefaultRegisters As Integer = 10
    Public Const MaximumNumberOfStandardRegisters As Integer = 30
    Public Const MaximumNumberOfSharedRegisters As Integer = 70
    Public Const MaximumNumberOfConstantRegisters As Integer = 10
    Public Const NumberOfUnusedRegisters As Integer = 8

    Public Const MaximumNumberOfStrings As Integer = 127
#End Region

#Region "Members"
    ''' <summary>
    ''' Holds only the four holder scenes made by CreateDefaultSceneHolders. GetFirstSceneOfSection,
    ''' GetLastSceneOfSection and InternalFromXml use a holder's position in this collection as a
    ''' section number, so the creation order must match the numeric values of SmartVueSceneSection.
    ''' </summary>
    Private WithEvents m_RootScenes As New SmartVueSceneCollection(Nothing)
    ''' <summary>
    ''' CreateDefaultConditions puts the built-in "No conditions" entry here first. It counts
    ''' against MaximumNumberOfConditions and is skipped by WriteXml.
    ''' </summary>
    Private WithEvents m_Conditions As New PowerList(Of SmartVueCondition)
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below see every Add and Remove on these lists.
    ''' That includes changes made by outside code through the read-only properties, which hand out
    ''' the lists themselves.
    ''' </summary>
    Private WithEvents m_DefaultRegisters As New PowerList(Of SmartVueRegister)
    Private WithEvents m_StandardRegisters As New PowerList(Of SmartVueRegister)
    Private WithEvents m_SharedRegisters As New PowerList(Of SmartVueRegister)
    Private WithEvents m_ConstantRegisters As New PowerList(Of SmartVueRegister)
    Private WithEvents m_Enumerations As New PowerList(Of SmartVueEnumeration)

    ''' <summary>
    ''' When True, the handlers and the Notify methods still attach or detach elements but raise no
    ''' manager events. Only ResetToDefault sets it, and only while it rebuilds the defaults.
    ''' </summary>
    Private m_SuspendEvents As Boolean
    ''' <summary>
    ''' Set to True whenever an icon enum register enters or leaves any register list, even while
    ''' events are suspended. Nothing in this class sets it back to False; resetting it is left to
    ''' the public setter.
    ''' </summary>
    Private m_IconRegistersUpdated As Boolean
#End Region

#Region "Properties"
    ''' <summary>
    ''' Each of these properties returns the live collection, not a copy, so edits made through it
    ''' raise the Inserted and Removed events handled below.
    ''' </summary>
    Public ReadOnly Property RootScenes As SmartVueSceneCollection
        Get
            Return m_RootScenes
        End Get
    End Property

    Public ReadOnly Property Conditions As PowerList(Of SmartVueCondition)
        Get
            Return m_Conditions
        End Get
    End Property

    Public ReadOnly Property DefaultRegisters As PowerList(Of SmartVueRegister)
        Get
            Return m_DefaultRegisters
        End Get
    End Property

    Public ReadOnly Property StandardRegisters As PowerList(Of SmartVueRegister)
        Get
            Return m_StandardRegisters
        End Get
    End Property

    Public ReadOnly Property SharedRegisters As PowerList(Of SmartVueRegister)
        Get
            Return m_SharedRegisters
        End Get
    End Property

    Public ReadOnly Property ConstantRegisters As PowerList(Of SmartVueRegister)
        Get
            Return m_ConstantRegisters
        End Get
    End Property

    Public ReadOnly Property Enumerations As PowerList(Of SmartVueEnumeration)
        Get
            Return m_Enumerations
        End Get
    End Property

    Public Property IconRegistersUpdated As Boolean
        Get
            Return m_IconRegistersUpdated
        End Get
        Set(ByVal value As Boolean)
            m_IconRegistersUpdated = value
        End Set
    End Property
#End Region

#Region "Events"
    Public Event SceneAdded(ByVal sender As Object, ByVal e As SmartVueSceneEventArgs)
    Public Event SceneRemoved(ByVal sender As Object, ByVal e As SmartVueSceneEventArgs)
    Public Event RegisterAdded(ByVal sender As Object, ByVal e As SmartVueRegisterEventArgs)
    Public Event RegisterRemoved(ByVal sender As Object, ByVal e As SmartVueRegisterEventArgs)
    Public Event EnumerationAdded(ByVal sender As Object, ByVal e As SmartVueEnumerationEventArgs)
    Public Event EnumerationRemoved(ByVal sender As Object, ByVal e As SmartVueEnumerationEventArgs)
    Public Event ConditionAdded(ByVal sender As Object, ByVal e As SmartVueConditionEventArgs)
    Public Event ConditionRemoved(ByVal sender As Object, ByVal e As SmartVueConditionEventArgs)
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Initialize a new instance of SmartVueSceneManager
    ''' </summary>
    Public Sub New()
        ' The default and constant registers must exist before any scene is made, because
        ' CreateScene reads them by position. The constructor does not call CreateDefaultScenes,
        ' so a new manager has four empty holders until a caller does.
        CreateDefaultRegisters()
        CreateConstantRegisters()
        CreateDefaultConditions()
        CreateDefaultSceneHolders()
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Each On... method is the only place its event is raised, so a derived type can override it
    ''' to react to the event or to filter it.
    ''' </summary>
    Protected Overridable Sub OnSceneAdded(ByVal e As SmartVueSceneEventArgs)
        RaiseEvent SceneAdded(Me, e)
    End Sub

    Protected Overridable Sub OnSceneRemoved(ByVal e As SmartVueSceneEventArgs)
        RaiseEvent SceneRemoved(Me, e)
    End Sub

    Protected Overridable Sub OnRegisterAdded(ByVal e As SmartVueRegisterEventArgs)
        RaiseEvent RegisterAdded(Me, e)
    End Sub

    Protected Overridable Sub OnRegisterRemoved(ByVal e As SmartVueRegisterEventArgs)
        RaiseEvent RegisterRemoved(Me, e)
    End Sub

    Protected Overridable Sub OnEnumerationAdded(ByVal e As SmartVueEnumerationEventArgs)
        RaiseEvent EnumerationAdded(Me, e)
    End Sub

    Protected Overridable Sub OnEnumerationRemoved(ByVal e As SmartVueEnumerationEventArgs)
        RaiseEvent EnumerationRemoved(Me, e)
    End Sub

    Protected Overridable Sub OnConditionAdded(ByVal e As SmartVueConditionEventArgs)
        RaiseEvent ConditionAdded(Me, e)
    End Sub

    Protected Overridable Sub OnConditionRemoved(ByVal e As SmartVueConditionEventArgs)
        RaiseEvent ConditionRemoved(Me, e)
    End Sub

    ''' <summary>
    ''' Root holders get this manager and an explicit Nothing parent. CountNumberOfScenes and
    ''' GetScene use that Nothing parent to leave holders out of counts and lists.
    ''' </summary>
    Private Sub RootScenes_Inserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartVueScene)) Handles m_RootScenes.Inserted
        e.Element.SetSceneManager(Me)
        e.Element.SetParentScene(Nothing)

        If m_SuspendEvents = False Then OnSceneAdded(New SmartVueSceneEventArgs(e.Element))
    End Sub

    ''' <summary>
    ''' The removal event is raised before the scene is detached, so handlers still see it belonging
    ''' to this manager. The condition, enumeration and register handlers do the reverse: they
    ''' detach first and raise afterwards.
    ''' </summary>
    Private Sub RootScenes_Removed(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartVueScene)) Handles m_RootScenes.Removed
        If m_SuspendEvents = False Then OnSceneRemoved(New SmartVueSceneEventArgs(e.Element))

        e.Element.SetSceneManager(Nothing)
    End Sub

    Private Sub Conditions_Inserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartVueCondition)) Handles m_Conditions.Inserted
        e.Element.SetSceneManager(Me)

        If m_SuspendEvents = False Then OnConditionAdded(New SmartVueConditionEventArgs(e.Element))
    End Sub

    Private Sub Conditions_Removed(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartVueCondition)) Handles m_Conditions.Removed
        e.Element.SetSceneManager(Nothing)
        If m_SuspendEvents = False Then OnConditionRemoved(New SmartVueConditionEventArgs(e.Element))
    End Sub

    Private Sub Enumeration_Inserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartVueEnumeration)) Handles m_Enumerations.Inserted
        e.Element.SetSceneManager(Me)

        If m_SuspendEvents = False Then OnEnumerationAdded(New SmartVueEnumerationEventArgs(e.Element))
    End Sub

    Private Sub Enumeration_Removed(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartVueEnumeration)) Handles m_Enumerations.Removed
        e.Element.SetSceneManager(Nothing)
        If m_SuspendEvents = False Then OnEnumerationRemoved(New SmartVueEnumerationEventArgs(e.Element))
    End Sub

    ''' <summary>
    ''' One handler serves all four register lists. The icon flag is set outside the suspension
    ''' check, so icon register changes are recorded even while events are silenced.
    ''' </summary>
    Private Sub Register_Inserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartVueRegister)) Handles m_ConstantRegisters.Inserted, m_DefaultRegisters.Inserted, m_SharedRegisters.Inserted, m_StandardRegisters.Inserted
        e.Element.SetSceneManager(Me)

        If m_SuspendEvents = False Then OnRegisterAdded(New SmartVueRegisterEventArgs(e.Element))
        ' AndAlso short-circuits, so the DirectCast runs only when the element really is a
        ' SmartVueEnumRegister; on any other register type the cast would throw.
        If TypeOf e.Element Is SmartVueEnumRegister AndAlso DirectCast(e.Element, SmartVueEnumRegister).IsIconRegister = True Then
            Me.IconRegistersUpdated = True
        End If
    End Sub

    Private Sub Register_Removed(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartVueRegister)) Handles m_ConstantRegisters.Removed, m_DefaultRegisters.Removed, m_SharedRegisters.Removed, m_StandardRegisters.Removed
        e.Element.SetSceneManager(Nothing)
        If m_SuspendEvents = False Then OnRegisterRemoved(New SmartVueRegisterEventArgs(e.Element))
        If TypeOf e.Element Is SmartVueEnumRegister AndAlso DirectCast(e.Element, SmartVueEnumRegister).IsIconRegister = True Then
            Me.IconRegistersUpdated = True
        End If
    End Sub

    ''' <summary>
    ''' Builds exactly MaximumNumberOfDefaultRegisters (10) entries at fixed positions. The
    ''' DefaultRegisterIndex values used in CreateScene, and the position 0 lookup in
    ''' ChangeMeasurementSystem, point into this list by position. Entries here must therefore not
    ''' be reordered, inserted or removed.
    ''' </summary>
    Private Sub CreateDefaultRegisters()
        Dim DefaultRegister As SmartVueValueRegister

        ' Create the 4 hard wired default (room sensor) registers.
        DefaultRegister = New SmartVueValueRegister
        ' Position 0. ChangeMeasurementSystem casts this entry to SmartVueValueRegister, so it
        ' must stay a value register.
        DefaultRegister.Name.Value = "Space Temperature"
        DefaultRegister.Section = SmartVueRegisterSection.DefaultRegisters
        m_DefaultRegisters.Add(DefaultRegister)

        DefaultRegister = New SmartVueValueRegister
        DefaultRegister.Name.Value = "Relative Humidity"
        DefaultRegister.Unit.Value = SmartVueUnit.PercentRelativeHumidity
        DefaultRegister.Section = SmartVueRegisterSection.DefaultRegisters
        m_DefaultRegisters.Add(DefaultRegister)

        DefaultRegister = New SmartVueValueRegister
        DefaultRegister.Name.Value = "CO2"
        DefaultRegister.Unit.Value = SmartVueUnit.PartsMillion
        DefaultRegister.Section = SmartVueRegisterSection.DefaultRegisters
        m_DefaultRegisters.Add(DefaultRegister)

        DefaultRegister = New SmartVueValueRegister
        DefaultRegister.Name.Value = "Motion"
        DefaultRegister.Section = SmartVueRegisterSection.DefaultRegisters
        m_DefaultRegisters.Add(DefaultRegister)

        ' Create the 6 more unused default registers (leave these registers alone).
        ' Not exposed to the user.
        DefaultRegister = New SmartVueValueRegister
        ' These two blank entries only hold positions 4 and 5. They make the altitude, baud rate,
        ' MAC and datetime registers land at positions 6 through 9.
        DefaultRegister.Name.Value = String.Empty
        DefaultRegister.Section = SmartVueRegisterSection.DefaultRegisters
        DefaultRegister.IsVisibleToUser = False
        m_DefaultRegisters.Add(DefaultRegister)

        DefaultRegister = New SmartVueValueRegister
        DefaultRegister.Name.Value = String.Empty
        DefaultRegister.Section = SmartVueRegisterSection.DefaultRegisters
        DefaultRegister.IsVisibleToUser = False
        m_DefaultRegisters.Add(DefaultRegister)

        Dim CO2AltitudeRegister As New SmartVueValueRegister
        CO2AltitudeRegister.Name.Value = "CO2 Sensor Altitude"
        CO2AltitudeRegister.Section = SmartVueRegisterSection.DefaultRegisters
        CO2AltitudeRegister.IsVisibleToUser = False
        CO2AltitudeRegister.DefaultValue.Value = 0
        m_DefaultRegisters.Add(CO2AltitudeRegister)

        ' This register gets a new, empty SmartVueEnumeration of its own rather than one from
        ' m_Enumerations, so that enumeration is never written by WriteXml.
        Dim BaudRateRegister As New SmartVueEnumRegister(Nothing)
        BaudRateRegister.Name.Value = "Baud Rate"
        BaudRateRegister.Section = SmartVueRegisterSection.DefaultRegisters
        BaudRateRegister.EnumerationValue.Value = New SmartVueEnumeration()
        BaudRateRegister.Offset.Value = 131
        BaudRateRegister.IsVisibleToUser = False
        m_DefaultRegisters.Add(BaudRateRegister)

        ' The Edit MAC Address scene in CreateScene uses this register both as the shown value and
        ' as the edited value.
        Dim MacValue As New SmartVueValueRegister()
        MacValue.Name.Value = "MAC Address"
        MacValue.Section = SmartVueRegisterSection.DefaultRegisters
        MacValue.IsVisibleToUser = False
        m_DefaultRegisters.Add(MacValue)

        ' Position 9. CreateScene binds the Edit DateTime scene to it as its SceneValue.
        Dim defaultDatetimeRegister As New SmartVueDateTimeRegister
        defaultDatetimeRegister.Name.Value = "Default Datetime"
        defaultDatetimeRegister.Section = SmartVueRegisterSection.DefaultRegisters
        defaultDatetimeRegister.IsVisibleToUser = False
        m_DefaultRegisters.Add(defaultDatetimeRegister)

        ' total of 10 registers are created
    End Sub

    ''' <summary>
    ''' Creates five of the MaximumNumberOfConstantRegisters (10) slots, so CanAddNewRegister lets
    ''' five more constant registers in. CreateScene addresses this list by ConstantRegisterIndex
    ''' (MAC high limit, wireless module number, module ID, validity bit), so the order here must
    ''' stay as it is.
    ''' </summary>
    Private Sub CreateConstantRegisters()
        Dim constantRegister As SmartVueValueRegister

        ' Create working constant registers.
        ' this value does not reside in eeprom
        constantRegister = New SmartVueValueRegister
        constantRegister.Name.Value = "MAC Address High Limit"
        constantRegister.Section = SmartVueRegisterSection.ConstantRegisters
        ' The Edit MAC Address scene uses this register as its high limit, with
        ' IsHighLimitTypeStatic set to False. The editable range is therefore 1 up to this
        ' register's value, which is 127 by default.
        constantRegister.DefaultValue.Value = 127.0F
        constantRegister.Unit.Value = SmartVueUnit.NoUnits
        constantRegister.IsVisibleToUser = False
        m_ConstantRegisters.Add(constantRegister)

        ' wireless module number register is not visible to the user 
        Dim wirelessModuleNumberRegister As New SmartVueEnumRegister()
        wirelessModuleNumberRegister.Name.Value = "Wireless Module Number"
        wirelessModuleNumberRegister.Section = SmartVueRegisterSection.ConstantRegisters
        wirelessModuleNumberRegister.EnumerationValue.Value = New SmartVueEnumeration()
        wirelessModuleNumberRegister.DefaultValue.Value = 1.0F
        wirelessModuleNumberRegister.Offset.Value = 1
        wirelessModuleNumberRegister.IsVisibleToUser = False
        m_ConstantRegisters.Add(wirelessModuleNumberRegister)

        ' wireless module id register is not visible to the user
        Dim wirelessModuleIDRegister As New SmartVueStringRegister()
        wirelessModuleIDRegister.Name.Value = "Wireless Module ID"
        wirelessModuleIDRegister.Section = SmartVueRegisterSection.ConstantRegisters
        wirelessModuleIDRegister.IsVisibleToUser = False
        ' Together with the Part 2 register below, this reserves 8 + 4 = 12 characters in total.
        wirelessModuleIDRegister.Length.Value = 8
        m_ConstantRegisters.Add(wirelessModuleIDRegister)

        ' wireless module id register is not visible to the user
        Dim wirelessModuleIDPart2Register As New SmartVueStringRegister()
        wirelessModuleIDPart2Register.Name.Value = "Wireless Module ID Part 2"
        wirelessModuleIDPart2Register.Section = SmartVueRegisterSection.ConstantRegisters
        wirelessModuleIDPart2Register.IsVisibleToUser = False
        wirelessModuleIDPart2Register.Length.Value = 4
        m_ConstantRegisters.Add(wirelessModuleIDPart2Register)

        ' validity bit register is not visible to the user
        Dim validityBitRegister As New SmartVueValidityBitRegister
        validityBitRegister.Section = SmartVueRegisterSection.ConstantRegisters
        validityBitRegister.IsVisibleToUser = False
        m_ConstantRegisters.Add(validityBitRegister)
    End Sub

    ''' <summary>
    ''' IsDefaultCondition makes WriteXml skip this entry. FromXml relies on the constructor adding
    ''' it again, so saved XML never contains it.
    ''' </summary>
    Private Sub CreateDefaultConditions()
        Dim DefaultCondition As SmartVueCondition

        ' Create the default "No conditions" condition.
        DefaultCondition = New SmartVueCondition
        DefaultCondition.Name.Value = "No conditions"
        DefaultCondition.IsDefaultCondition = True
        m_Conditions.Add(DefaultCondition)
    End Sub

    ''' <summary>
    ''' Adds the holders in the order main rolling, quick edit, menu, advanced menu. Positions 0 and
    ''' 3 in CreateDefaultScenes, and the section lookups in GetFirstSceneOfSection and
    ''' InternalFromXml, depend on this order.
    ''' </summary>
    Private Sub CreateDefaultSceneHolders()
        Dim SceneHolder As SmartVueScene

        ' Create the main rolling scenes default holder scene.
        SceneHolder = New SmartVueScene
        SceneHolder.Name.Value = "Main Rolling Scenes"
        SceneHolder.Section = SmartVueSceneSection.MainRollingScenes
        ' Adding through RootScenes runs RootScenes_Inserted, which attaches the holder to this
        ' manager and clears its parent.
        RootScenes.Add(SceneHolder)

        ' Create the quick edit default holder scene.
        SceneHolder = New SmartVueScene
        SceneHolder.Name.Value = "Quick Edit"
        SceneHolder.Section = SmartVueSceneSection.QuickEdit
        RootScenes.Add(SceneHolder)

        ' Create the menu / advanced menu default holder scene.
        SceneHolder = New SmartVueScene
        SceneHolder.Name.Value = "Menu"
        SceneHolder.Section = SmartVueSceneSection.MenuScenes
        RootScenes.Add(SceneHolder)
        SceneHolder = New SmartVueScene
        SceneHolder.Name.Value = "Advanced Menu"
        SceneHolder.Section = SmartVueSceneSection.AdvancedMenuScenes
        RootScenes.Add(SceneHolder)
    End Sub

    ''' <summary>
    ''' Fills the holders with the standard scene tree. Main rolling gets a space temperature scene.
    ''' The advanced menu gets a password scene, a GEN CFG submenu and an exit scene, in that order.
    ''' Children are appended rather than replaced, so calling this twice adds a second copy;
    ''' ResetToDefault clears RootScenes before calling it.
    ''' </summary>
    Public Sub CreateDefaultScenes()
        RootScenes.Item(0).ChildrenScenes.Add(CreateScene(SmartVueSceneType.DisplaySpaceTemperature, SmartVueSceneFunction.NormalDisplay, SmartVueSceneSection.MainRollingScenes))

        Dim passwordScene As SmartVueScene = CreateScene(SmartVueSceneType.PasswordValidation, SmartVueSceneFunction.PasswordValidation, SmartVueSceneSection.AdvancedMenuScenes)
        passwordScene.Password.Value = 9995
        ' The timeout takes the value of MaximumNumberOfConditions, 15, while most other
        ' advanced-menu scenes below take MaximumNumberOfStandardRegisters, 30.
        passwordScene.Timeout.Value = MaximumNumberOfConditions
        RootScenes.Item(3).ChildrenScenes.Add(passwordScene)
        ' GEN CFG collects the subnet ID, hardware info, contrast and exit children. It is then
        ' placed second under the advanced menu holder, right after the password scene.
        Dim genCfgSubMenu As SmartVueScene = CreateScene(SmartVueSceneType.SubMenu, SmartVueSceneFunction.NormalDisplay, SmartVueSceneSection.AdvancedMenuScenes)
        genCfgSubMenu.Name.Value = "GEN CFG"
        genCfgSubMenu.Text.Value = "GEN CFG"
        genCfgSubMenu.Timeout.Value = MaximumNumberOfStandardRegisters

        Dim SubnetIDScene As SmartVueScene = CreateScene(SmartVueSceneType.EditSubnetId, SmartVueSceneFunction.EditInternalConfiguration, SmartVueSceneSection.AdvancedMenuScenes)
        SubnetIDScene.Timeout.Value = MaximumNumberOfStandardRegisters
        genCfgSubMenu.ChildrenScenes.Add(SubnetIDScene)

        Dim HardwareInfo As SmartVueScene = CreateScene(SmartVueSceneType.DisplayHardwareInfo, SmartVueSceneFunction.ShowHardwareInfo, SmartVueSceneSection.AdvancedMenuScenes)
        HardwareInfo.Timeout.Value = MaximumNumberOfStandardRegisters
        genCfgSubMenu.ChildrenScenes.Add(HardwareInfo)

        Dim ContrastScene As SmartVueScene = CreateScene(SmartVueSceneType.AdjustContrast, SmartVueSceneFunction.EditInternalConfiguration, SmartVueSceneSection.AdvancedMenuScenes)
        ContrastScene.Timeout.Value = MaximumNumberOfStandardRegisters
        genCfgSubMenu.ChildrenScenes.Add(ContrastScene)

        ' old firmware does not validate if the scene is exit scene and the following scene is not checked.
        Dim exitScene As SmartVueScene = CreateScene(SmartVueSceneType.ExitScene, SmartVueSceneFunction.NormalDisplay, SmartVueSceneSection.AdvancedMenuScenes)
        exitScene.Timeout.Value = MaximumNumberOfStandardRegisters
        genCfgSubMenu.ChildrenScenes.Add(exitScene)
        RootScenes.Item(3).ChildrenScenes.Add(genCfgSubMenu)

        ' This exit scene ends the advanced menu's own list, just as the exit scene above ends the
        ' GEN CFG list.
        Dim advancedExitScene As SmartVueScene = CreateScene(SmartVueSceneType.ExitScene, SmartVueSceneFunction.NormalDisplay, SmartVueSceneSection.AdvancedMenuScenes)
        advancedExitScene.Timeout.Value = MaximumNumberOfStandardRegisters
        RootScenes.Item(3).ChildrenScenes.Add(advancedExitScene)

        ' Call the (possibly) overriden method.
        CreatePlatformSpecificDefaultScenes()
    End Sub

    ''' <summary>
    ''' Empty hook called at the end of CreateDefaultScenes, once the base tree is in place.
    ''' Overrides can therefore append to the default scenes or look them up.
    ''' </summary>
    Protected Overridable Sub CreatePlatformSpecificDefaultScenes()
    End Sub

    ''' <summary>
    ''' Lets other code in the assembly raise the scene events for changes that the root handlers
    ''' never see, which covers anything outside m_RootScenes. It applies the same suspension check
    ''' as those handlers.
    ''' </summary>
    Friend Sub NotifySceneAdded(ByVal scene As SmartVueScene)
        If m_SuspendEvents = False Then OnSceneAdded(New SmartVueSceneEventArgs(scene))
    End Sub

    Friend Sub NotifySceneRemoved(ByVal scene As SmartVueScene)
        If m_SuspendEvents = False Then OnSceneRemoved(New SmartVueSceneEventArgs(scene))
    End Sub

    ''' <summary>
    ''' Only the register at default position 0 is converted; all other registers and scenes are
    ''' left as they are. The DirectCast assumes that position still holds a SmartVueValueRegister.
    ''' </summary>
    Public Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
        Dim TemperatureRegister As SmartVueValueRegister = DirectCast(DefaultRegisters.Item(0), SmartVueValueRegister)
        If TemperatureRegister IsNot Nothing Then TemperatureRegister.ChangeMeasurementSystem(newSystem)
    End Sub

    ''' <summary>
    ''' Runs in order on one output object made by the resource. It compiles enumerations, then
    ''' every register in GetAllRegisters order (default, standard, shared, constant), then scenes,
    ''' and finally checks for a rolling scene. The final check reports through AddError on the
    ''' output instead of throwing, so callers must inspect the returned output.
    ''' </summary>
    Public Function Compile(ByVal toResource As ISmartVueSceneConfigurationResource) As SmartVueCompilationOutput
        Dim CompilationOutput As SmartVueCompilationOutput = toResource.CreateCompilationOutput

        ' Compile the enumerations.
        For Each SmartVueEnumeration As SmartVueEnumeration In m_Enumerations
            SmartVueEnumeration.Compile(toResource, CompilationOutput)
        Next

        ' Compile the registers.
        For Each SmartVueRegister As SmartVueRegister In GetAllRegisters()
            SmartVueRegister.Compile(toResource, CompilationOutput)
        Next

        ' Compile the scenes.
        Dim SceneIndex As Integer = 0
        ' A first loop assigns indexes across all scene trees, and only then does a second loop
        ' compile them, so each scene has its index before any scene is compiled. SceneIndex
        ' starts at 0 and is passed to AssignIndex for each holder in holder order.
        For Each RootScene As SmartVueScene In RootScenes
            RootScene.AssignIndex(SceneIndex, True)
        Next
        For Each RootScene As SmartVueScene In RootScenes
            RootScene.Compile(toResource, CompilationOutput, True)
        Next

        ' Check if there is at least one scene in the main rolling section.
        Dim FirstRollingScene As SmartVueScene = GetFirstSceneOfSection(SmartVueSceneSection.MainRollingScenes, Nothing)
        ' With no parent, the lookup examines only direct children of the main rolling holder, so
        ' a scene nested deeper does not satisfy this check. The error is attached to the holder
        ' itself at RootScenes position 0.
        If FirstRollingScene Is Nothing Then
            ' No scene
            CompilationOutput.AddError("There must be at least 1 scene in the Main Rolling Scenes section.", ErrorSeverity.Critical, m_RootScenes.Item(0))
        End If

        Return CompilationOutput
    End Function

    ''' <summary>
    ''' With no parent, the section's numeric value picks the holder from RootScenes; with a parent,
    ''' that parent's children are searched instead. Only direct children are examined. The first
    ''' one whose Section equals the argument is returned, or Nothing if there are no children or no
    ''' match. Example: children [A, B], both MainRolling, under holder 0 return A.
    ''' </summary>
    Public Function GetFirstSceneOfSection(ByVal section As SmartVueSceneSection, ByVal parentScene As SmartVueScene) As SmartVueScene
        Dim Scenes As SmartVueSceneCollection
        If parentScene Is Nothing Then
            Scenes = RootScenes.Item(section).ChildrenScenes
        Else
            Scenes = parentScene.ChildrenScenes
        End If

        For Each ChildScene As SmartVueScene In Scenes
            If ChildScene.Section = section Then
                ' Found !
                Return ChildScene
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same search as GetFirstSceneOfSection, but LastFound is overwritten on every match. Children
    ''' [A, B] in the section therefore return B, and no match returns Nothing.
    ''' </summary>
    Public Function GetLastSceneOfSection(ByVal section As SmartVueSceneSection, ByVal parentScene As SmartVueScene) As SmartVueScene
        Dim Scenes As SmartVueSceneCollection
        If parentScene Is Nothing Then
            Scenes = RootScenes.Item(section).ChildrenScenes
        Else
            Scenes = parentScene.ChildrenScenes
        End If

        Dim LastFound As SmartVueScene = Nothing
        For Each ChildScene As SmartVueScene In Scenes
            If ChildScene.Section = section Then
                LastFound = ChildScene
            End If
        Next
        Return LastFound
    End Function

    ''' <summary>
    ''' Flattens every tree in post-order: a scene's descendants come before the scene, and holders
    ''' are left out. Example: a holder whose child A has a child B yields [B, A].
    ''' </summary>
    Public Function GetAllScenes() As List(Of SmartVueScene)
        Dim ReturnValue As New List(Of SmartVueScene)
        For Each RootScene As SmartVueScene In m_RootScenes
            ReturnValue.AddRange(GetScene(RootScene))
        Next

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Counts the same scenes GetAllScenes would return without building a list. CanAddNewScene
    ''' compares this count to MaximumNumberOfScenes.
    ''' </summary>
    Public Function GetNumberOfScenes() As Integer
        Dim ReturnValue As Integer
        For Each RootScene As SmartVueScene In RootScenes
            ReturnValue = ReturnValue + CountNumberOfScenes(RootScene)
        Next
        Return ReturnValue
    End Function

    Private Function CountNumberOfScenes(ByVal parentScene As SmartVueScene) As Integer
        Dim ReturnValue As Integer
        For Each ChildScene As SmartVueScene In parentScene.ChildrenScenes
            ReturnValue = ReturnValue + CountNumberOfScenes(ChildScene)
        Next
        ' The condition reads as (ParentScene Is Nothing) = False, that is IsNot Nothing, so only
        ' scenes with a parent are counted. Example: holder, A and B in one chain give 2.
        If parentScene.ParentScene Is Nothing = False Then
            ReturnValue += 1
        End If

        Return ReturnValue
    End Function

    Private Function GetScene(ByVal parentScene As SmartVueScene) As List(Of SmartVueScene)
        Dim ReturnValue As New List(Of SmartVueScene)
        For Each ChildScene As SmartVueScene In parentScene.ChildrenScenes
            ReturnValue.AddRange(GetScene(ChildScene))
        Next
        ' The same parent test as in CountNumberOfScenes. It is placed after the child loop, which
        ' is what puts each scene after its descendants.
        If parentScene.ParentScene Is Nothing = False Then
            ReturnValue.Add(parentScene)
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Always starts from a freshly constructed manager, so the fixed registers, the built-in
    ''' condition and the four holders exist before anything is read. A null or empty string returns
    ''' that manager as it is, with no default scenes. Malformed XML makes LoadXml throw an
    ''' XmlException.
    ''' </summary>
    Public Shared Function FromXml(ByVal xml As String) As SmartVueSceneManager
        Dim ReturnValue As New SmartVueSceneManager

        If String.IsNullOrEmpty(xml) Then Return ReturnValue

        ' Load XML.
        Dim Document As New XmlDocument
        Document.LoadXml(xml)

        Return InternalFromXml(Document, ReturnValue)
    End Function

    ''' <summary>
    ''' Adds to the given manager instead of replacing its contents, reading enumerations,
    ''' conditions, registers and scenes in that order. Registers and scenes receive the manager in
    ''' their constructors, so the lists loaded earlier are already in place. Every add goes through
    ''' the list Inserted handlers.
    ''' </summary>
    Protected Shared Function InternalFromXml(ByVal document As XmlDocument, ByVal manager As SmartVueSceneManager) As SmartVueSceneManager
        Dim ReturnValue As SmartVueSceneManager = manager

        ' Enumerations
        Dim EnumerationNodes As XmlNodeList = document.SelectNodes("/Root/Enumerations/Enumeration")
        For Each EnumerationNode As XmlNode In EnumerationNodes
            ReturnValue.Enumerations.Add(New SmartVueEnumeration(EnumerationNode))
        Next

        ' Conditions
        Dim ConditionNodes As XmlNodeList = document.SelectNodes("/Root/Conditions/Condition")
        For Each ConditionNode As XmlNode In ConditionNodes
            ReturnValue.Conditions.Add(New SmartVueCondition(ConditionNode))
        Next

        ' Registers
        Dim RegisterNodes As XmlNodeList = document.SelectNodes("/Root/Registers/Register")
        For Each RegisterNode As XmlNode In RegisterNodes
            ' The type attribute is converted to SmartVueRegisterType and mapped to a .NET type by
            ' GetRegisterType. That type is then instantiated through its constructor taking
            ' (XmlNode, SmartVueSceneManager); a register type without such a constructor makes
            ' CreateInstance throw.
            Dim ReadRegister As SmartVueRegister = DirectCast(Activator.CreateInstance(SmartVueRegister.GetRegisterType(CType(XmlTools.GetAttributeValue("type", RegisterNode), SmartVueRegisterType)), RegisterNode, ReturnValue), SmartVueRegister)
            ' Only standard and shared registers are kept; a node from any other section is built
            ' and then dropped. The constructor has already made the default and constant
            ' registers, and WriteXml never writes them.
            If ReadRegister.Section = SmartVueRegisterSection.StandardRegisters Then
                ReturnValue.StandardRegisters.Add(ReadRegister)
            ElseIf ReadRegister.Section = SmartVueRegisterSection.SharedRegisters Then
                ReturnValue.SharedRegisters.Add(ReadRegister)
            End If
        Next

        ' Scenes
        Dim RootScene As SmartVueScene
        Dim SceneNodes As XmlNodeList = document.SelectNodes("/Root/Scenes/Scene")
        For Each SceneNode As XmlNode In SceneNodes
            ' Each top-level Scene node goes under the holder whose RootScenes position equals its
            ' Section value. This follows the same holder-order rule as GetFirstSceneOfSection.
            RootScene = New SmartVueScene(SceneNode, ReturnValue)
            ReturnValue.RootScenes.Item(RootScene.Section).ChildrenScenes.Add(RootScene)
        Next

        Return ReturnValue
    End Function

    ''' <summary>
    ''' The inner Using disposes the XmlTextWriter, which closes it over the StringWriter. The
    ''' string is read only after that, once the writer has finished writing into OutputStream.
    ''' </summary>
    Public Function SaveToXml() As String
        Using OutputStream As New System.IO.StringWriter
            Using Writer As New Xml.XmlTextWriter(OutputStream)
                Writer.Formatting = Formatting.Indented
                WriteXml(Writer)
            End Using

            Return OutputStream.ToString
        End Using
    End Function

    ''' <summary>
    ''' Writes Root with four children in the order Scenes, Registers, Conditions, Enumerations.
    ''' Only standard and shared registers and only non-default conditions are written, which
    ''' matches what InternalFromXml keeps when reading back.
    ''' </summary>
    Public Overridable Sub WriteXml(ByVal writer As XmlWriter)
        writer.WriteStartElement("Root")

        ' Write the scenes.
        writer.WriteStartElement("Scenes")
        For Each CurrentScene As SmartVueScene In RootScenes
            CurrentScene.WriteXml(writer)
        Next
        writer.WriteEndElement() ' Scenes

        ' Write the registers.
        writer.WriteStartElement("Registers")
        For Each CurrentRegister As SmartVueRegister In StandardRegisters
            CurrentRegister.WriteXml(writer)
        Next
        For Each CurrentRegister As SmartVueRegister In SharedRegisters
            CurrentRegister.WriteXml(writer)
        Next
        writer.WriteEndElement() ' Registers

        ' Write the conditions.
        writer.WriteStartElement("Conditions")
        For Each CurrentCondition As SmartVueCondition In Conditions
            If CurrentCondition.IsDefaultCondition = True Then Continue For
            CurrentCondition.WriteXml(writer)
        Next
        writer.WriteEndElement() ' Conditions

        ' Write the enumerations.
        writer.WriteStartElement("Enumerations")
        For Each CurrentEnumeration As SmartVueEnumeration In Enumerations
            CurrentEnumeration.WriteXml(writer)
        Next
        writer.WriteEndElement() ' Enumerations

        writer.WriteEndElement() ' Root
    End Sub

    ''' <summary>
    ''' Builds a scene that is not added to any collection, so the caller must place it. Common
    ''' defaults come first: timeout 5, EditRealTime for non-display quick-edit scenes, and a -1
    ''' value holder for editing and icon-group functions. The sceneType case then overrides name,
    ''' value and limits. For WirelessCommissioning the returned scene is a wrapper submenu instead
    ''' of the scene that was asked for.
    ''' </summary>
    Public Function CreateScene(ByVal sceneType As SmartVueSceneType, ByVal sceneFunction As SmartVueSceneFunction, ByVal sceneSection As SmartVueSceneSection) As SmartVueScene
        Dim NewScene As New SmartVueScene
        NewScene.SceneType = sceneType
        NewScene.Section = sceneSection
        NewScene.Timeout.Value = 5  ' default timeout
        NewScene.SceneFunction.Value = sceneFunction

        ' Must do an initial edit real time
        If NewScene.Section = SmartVueSceneSection.QuickEdit AndAlso NewScene.SceneFunction.Value <> SmartVueSceneFunction.NormalDisplay Then
            NewScene.EditRealTime.Value = True
        End If

        ' Initialize scene value based on function it does
        Select Case NewScene.SceneFunction.Value
            Case SmartVueSceneFunction.DisplayEditWithUpAndDown
                ' DisplayEditWithUpAndDown gets both a shown value and an edited value, each
                ' starting as a -1 holder. The functions in the next case get only SceneValue.
                NewScene.SceneValue.Value = New SmartVueValueHolder(-1)
                NewScene.EditedSceneValue.Value = New SmartVueValueHolder(-1)
            Case SmartVueSceneFunction.EditWithUpAndDown, SmartVueSceneFunction.EditDateTime, SmartVueSceneFunction.ChangeRegister, SmartVueSceneFunction.SelectStringEnumeration, SmartVueSceneFunction.SelectValueEnumeration
                NewScene.SceneValue.Value = New SmartVueValueHolder(-1)
            Case SmartVueSceneFunction.SelectUnitIconGroup,
                SmartVueSceneFunction.SelectFanSpeedIconGroup,
                SmartVueSceneFunction.SelectHvacModeIconGroup,
                SmartVueSceneFunction.SelectOccupancyIconGroup,
                SmartVueSceneFunction.SelectEcoVueIconGroup,
                SmartVueSceneFunction.SelectAlarmIconGroup,
                SmartVueSceneFunction.SelectLightIconGroup,
                SmartVueSceneFunction.SelectBlindIconGroup,
                SmartVueSceneFunction.SelectTemperatureIconGroup,
                SmartVueSceneFunction.SelectClockIconGroup
                NewScene.SceneValue.Value = New SmartVueValueHolder(-1)
        End Select

        ' Set the default scene values.
#Disable Warning BC42016 ' Conversion from integer to short may result in data loss
        ' The cases that read m_DefaultRegisters and m_ConstantRegisters by DefaultRegisterIndex
        ' and ConstantRegisterIndex rely on the fixed creation order in CreateDefaultRegisters and
        ' CreateConstantRegisters. Types without a case keep the common defaults set above.
        Select Case sceneType
            Case SmartVueSceneType.SubMenu, SmartVueSceneType.ReadOnlySubMenu
                NewScene.Name.Value = "New Sub Menu"
            Case SmartVueSceneType.DisplaySpaceTemperature
                NewScene.Name.Value = "Space Temp"
                NewScene.SceneValue.Value = m_DefaultRegisters.Item(DefaultRegisterIndex.RoomSpaceTemperature)
                NewScene.Temperature.Value = New SmartVueValueHolder(SmartVueUnit.DegreesFahrenheit)
                NewScene.Precision.Value = 1
            Case SmartVueSceneType.DisplayRelativeHumidity
                NewScene.Name.Value = "Relative Humidity"
                NewScene.SceneValue.Value = m_DefaultRegisters.Item(DefaultRegisterIndex.RoomHumidity)
                NewScene.UnitIcon.Value = New SmartVueValueHolder(SmartVueUnit.PercentRelativeHumidity)
                NewScene.Precision.Value = 1
            Case SmartVueSceneType.DisplayCO2
                NewScene.Name.Value = "CO2"
                NewScene.SceneValue.Value = m_DefaultRegisters.Item(DefaultRegisterIndex.RoomCO2)
                NewScene.UnitIcon.Value = New SmartVueValueHolder(SmartVueUnit.PartsMillion)
            Case SmartVueSceneType.DisplayHardwareInfo
                NewScene.Name.Value = "Hardware Info"
            Case SmartVueSceneType.EditMacAddress
                NewScene.Name.Value = "Edit MAC Address"
                NewScene.Text.Value = "MAC ADDRESS"
                NewScene.EnableLowLimit.Value = True
                NewScene.EnableHighLimit.Value = True
                NewScene.IsLowLimitTypeStatic.Value = True
                NewScene.IsHighLimitTypeStatic.Value = False
                NewScene.LowLimitValue.Value = 1
                NewScene.HighLimitRegister.Value = m_ConstantRegisters.Item(ConstantRegisterIndex.MacHighLimit)
                NewScene.SceneValue.Value = m_DefaultRegisters.Item(DefaultRegisterIndex.MacAddress)
                NewScene.EditedSceneValue.Value = m_DefaultRegisters.Item(DefaultRegisterIndex.MacAddress)
            Case SmartVueSceneType.EditSubnetId
                NewScene.Name.Value = "Edit Subnet ID"
                NewScene.Text.Value = "SUBNET ID"
                NewScene.EnableLowLimit.Value = True
                NewScene.EnableHighLimit.Value = True
                NewScene.IsLowLimitTypeStatic.Value = True
                NewScene.IsHighLimitTypeStatic.Value = True
                NewScene.LowLimitValue.Value = 1
                NewScene.HighLimitValue.Value = 12
            Case SmartVueSceneType.PasswordValidation
                NewScene.Name.Value = "Password"
                NewScene.Text.Value = "PASSWORD"
            Case SmartVueSceneType.AdjustContrast
                NewScene.Name.Value = "Adjust Contrast"
                NewScene.Text.Value = "CONTRAST"
                NewScene.EnableLowLimit.Value = True
                NewScene.EnableHighLimit.Value = True
                NewScene.IsLowLimitTypeStatic.Value = True
                NewScene.IsHighLimitTypeStatic.Value = True
                NewScene.LowLimitValue.Value = 25
                NewScene.HighLimitValue.Value = 100
            Case SmartVueSceneType.AdjustMotionSensitivity
                NewScene.Name.Value = "Adjust Motion Sensitivity"
                NewScene.Text.Value = "MOTION SENSITIV"
                NewScene.EnableLowLimit.Value = True
                NewScene.EnableHighLimit.Value = True
                NewScene.IsLowLimitTypeStatic.Value = True
                NewScene.IsHighLimitTypeStatic.Value = True
                NewScene.LowLimitValue.Value = 0
                NewScene.HighLimitValue.Value = 2
                NewScene.EditRealTime.Value = True
            Case SmartVueSceneType.EditBaudRate
                NewScene.Name.Value = "Edit Baud Rate"
                NewScene.Text.Value = "BAUD RATE"
                NewScene.EnableEnumerationFilter.Value = True
                NewScene.IsStaticEnumerationFilter.Value = True
                NewScene.SceneValue.Value = m_DefaultRegisters.Item(DefaultRegisterIndex.CommBmBaud)
                ' Bit 4 is left clear, so among bits 0 to 5 only that entry is left out of the
                ' static filter selection.
                NewScene.EnumerationFilterSelection.Value.Bits(0).Value = True ' 9600
                NewScene.EnumerationFilterSelection.Value.Bits(1).Value = True ' 19200
                NewScene.EnumerationFilterSelection.Value.Bits(2).Value = True ' 38400
                NewScene.EnumerationFilterSelection.Value.Bits(3).Value = True ' 57600
                NewScene.EnumerationFilterSelection.Value.Bits(5).Value = True ' 115200
            Case SmartVueSceneType.CalibrateSpaceTemp
                NewScene.Name.Value = "Calibrate Space Temp"
                NewScene.Text.Value = "CALIBRATION"
                NewScene.SceneValue.Value = m_DefaultRegisters.Item(DefaultRegisterIndex.RoomSpaceTemperature)
                NewScene.EditRealTime.Value = False
                NewScene.Temperature.Value = New SmartVueValueHolder(SmartVueUnit.DegreesFahrenheit)
                NewScene.Precision.Value = 2
                NewScene.AllowNullValue.Value = True
            Case SmartVueSceneType.CalibrateHumidity
                NewScene.Name.Value = "Calibrate Humidity"
                NewScene.Text.Value = "CALIBRATION"
                NewScene.SceneValue.Value = m_DefaultRegisters.Item(DefaultRegisterIndex.RoomHumidity)
                NewScene.EditRealTime.Value = False
                NewScene.Precision.Value = 1
                NewScene.EnableLowLimit.Value = True
                NewScene.EnableHighLimit.Value = True
                NewScene.IsLowLimitTypeStatic.Value = True
                NewScene.IsHighLimitTypeStatic.Value = True
                NewScene.LowLimitValue.Value = 0
                NewScene.HighLimitValue.Value = 100
                NewScene.AllowNullValue.Value = True
                NewScene.UnitIcon.Value = New SmartVueValueHolder(SmartVueUnit.PercentRelativeHumidity)
            Case SmartVueSceneType.CalibrateCO2
                NewScene.Name.Value = "Calibrate CO2"
                NewScene.Text.Value = "CO2 CALIBRATION"
                NewScene.SceneValue.Value = m_DefaultRegisters.Item(DefaultRegisterIndex.RoomCO2)
                NewScene.EditRealTime.Value = False
                NewScene.AllowNullValue.Value = True
                NewScene.UnitIcon.Value = New SmartVueValueHolder(SmartVueUnit.PartsMillion)
            Case SmartVueSceneType.EditDateTime
                NewScene.Name.Value = "Edit DateTime"
                NewScene.Text.Value = "DATE TIME"
                NewScene.SceneValue.Value = m_DefaultRegisters.Item(DefaultRegisterIndex.DefaultDatetime)
            Case SmartVueSceneType.WirelessCommissioning
                ' CommissioningScene keeps a reference to the scene built so far, because NewScene
                ' is reassigned to the wrapper below.
                Dim CommissioningScene As SmartVueScene = NewScene
                With CommissioningScene
                    .Name.Value = "Wireless Commissioning"
                    ' The timeout of 600 replaces the default of 5 set at the top.
                    .Timeout.Value = 600
                    .SceneValue.Value = m_ConstantRegisters.Item(ConstantRegisterIndex.WirelessModuleNumber)
                    .TextSectionData.Value = m_ConstantRegisters.Item(ConstantRegisterIndex.WirelessModuleId)
                    .FilterRegister.Value = m_ConstantRegisters.Item(ConstantRegisterIndex.WirelessModuleValidityBit)
                    .EnableEnumerationFilter.Value = True
                    .IsStaticEnumerationFilter.Value = False
                    .AllowNullValue.Value = True
                    .EditRealTime.Value = True
                End With
                ' The recursive call goes through the ReadOnlySubMenu case, which names the
                ' wrapper "New Sub Menu" before it is renamed below. The wrapper is always in the
                ' advanced menu section, whatever sceneSection the caller passed, while the inner
                ' scene keeps the caller's section.
                NewScene = CreateScene(SmartVueSceneType.ReadOnlySubMenu, SmartVueSceneFunction.NormalDisplay, SmartVueSceneSection.AdvancedMenuScenes)
                NewScene.Name.Value = "Wireless"
                NewScene.Text.Value = "WIRELESS"
                NewScene.ChildrenScenes.Add(CommissioningScene)
            Case SmartVueSceneType.ExitScene
                NewScene.Name.Value = "Up One Level"
                NewScene.Text.Value = "EXIT"
        End Select
#Enable Warning BC42016 ' Conversion from integer to short may result in data loss

        Return NewScene
    End Function

#Region "Generic Scene Functions"
    ''' <summary>
    ''' Determine if a scene function is an edition scene
    ''' </summary>
    ''' <param name="scene">The scene to determine its type.</param>
    ''' <returns>True if the scene uses a scene function that is of type Edit.
    ''' False otherwise.</returns>
    Public Shared Function IsEditingScene(ByVal scene As SmartVueScene) As Boolean
        ' Get the attribute from the enumeration value.
        Dim SceneFieldInfo As System.Reflection.FieldInfo = GetType(SmartVueSceneFunction).GetField(System.Enum.GetName(GetType(SmartVueSceneFunction), scene.SceneFunction.Value))

        ' GetName turns the function value into its member name and GetField finds that field, so
        ' the value must be a named member of SmartVueSceneFunction. Only the first attribute of
        ' the given type is read, and a member without the attribute counts as not editing.
        If SceneFieldInfo.IsDefined(GetType(SmartVueSceneFunctionTypeAttribute), False) = True Then
            Dim FunctionTypeAttribute As SmartVueSceneFunctionTypeAttribute = DirectCast(SceneFieldInfo.GetCustomAttributes(GetType(SmartVueSceneFunctionTypeAttribute), False)(0), SmartVueSceneFunctionTypeAttribute)
            Return FunctionTypeAttribute.Type = SmartVueSceneFunctionType.Edit
        End If
        Return False
    End Function
#End Region

#Region "General Register Functions"
    ''' <summary>
    ''' Searches default, standard, shared and constant registers in that order and returns the
    ''' first match, so a name used in two sections resolves to the earlier one. Find gets a query
    ''' string with the name placed between double quotes; for "CO2" it is Name.Value="CO2". Returns
    ''' Nothing when no list matches.
    ''' </summary>
    Public Function GetRegister(ByVal name As String) As SmartVueRegister
        Dim FoundRegister As SmartVueRegister = m_DefaultRegisters.Find("Name.Value=""" & name & """")
        If FoundRegister Is Nothing Then FoundRegister = m_StandardRegisters.Find("Name.Value=""" & name & """")
        If FoundRegister Is Nothing Then FoundRegister = m_SharedRegisters.Find("Name.Value=""" & name & """")
        If FoundRegister Is Nothing Then FoundRegister = m_ConstantRegisters.Find("Name.Value=""" & name & """")
        Return FoundRegister
    End Function

    ''' <summary>
    ''' index is the raw position within the section's list, with no compilation offset. Any index
    ''' outside 0 to Count - 1, or a section not listed here, gives Nothing.
    ''' </summary>
    Public Function GetRegister(ByVal section As SmartVueRegisterSection, ByVal index As Integer) As SmartVueRegister
        Dim VueRegister As SmartVueRegister = Nothing

        Select Case section
            Case SmartVueRegisterSection.StandardRegisters
                If index >= 0 AndAlso index < m_StandardRegisters.Count Then VueRegister = m_StandardRegisters.Item(index)
            Case SmartVueRegisterSection.SharedRegisters
                If index >= 0 AndAlso index < m_SharedRegisters.Count Then VueRegister = m_SharedRegisters.Item(index)
            Case SmartVueRegisterSection.ConstantRegisters
                If index >= 0 AndAlso index < m_ConstantRegisters.Count Then VueRegister = m_ConstantRegisters.Item(index)
            Case SmartVueRegisterSection.DefaultRegisters
                If index >= 0 AndAlso index < m_DefaultRegisters.Count Then VueRegister = m_DefaultRegisters.Item(index)
        End Select
        Return VueRegister
    End Function

    ''' <summary>
    ''' Returns a boxed Integer. Without useCompilationIndex it is the position in the section's
    ''' list; with it, that section's offset is added. Example: the shared register at position 2
    ''' gives 2, or 42 with the compilation index. A section outside the four cases returns -1.
    ''' </summary>
    Public Function GetRegisterIndex(ByVal register As SmartVueRegister, ByVal useCompilationIndex As Boolean) As Object
        Dim ReturnValue As Integer = -1

        Select Case register.Section
            Case SmartVueRegisterSection.StandardRegisters
                ReturnValue = m_StandardRegisters.IndexOf(register)
                If useCompilationIndex Then ReturnValue += StandardRegisterIndexOffset
            Case SmartVueRegisterSection.SharedRegisters
                ReturnValue = m_SharedRegisters.IndexOf(register)
                If useCompilationIndex Then ReturnValue += SharedRegisterIndexOffset
            Case SmartVueRegisterSection.ConstantRegisters
                ReturnValue = m_ConstantRegisters.IndexOf(register)
                If useCompilationIndex Then ReturnValue += ConstantRegisterIndexOffset
            Case SmartVueRegisterSection.DefaultRegisters
                ReturnValue = m_DefaultRegisters.IndexOf(register)
                If useCompilationIndex Then ReturnValue += DefaultRegisterIndexOffset
        End Select
        Return ReturnValue
    End Function

    ''' <summary>
    ''' The order default, standard, shared, constant matches the ascending compilation offsets, and
    ''' Compile walks registers in this order. The result is a new list, so changing it does not
    ''' alter the manager's lists.
    ''' </summary>
    Public Function GetAllRegisters() As List(Of SmartVueRegister)
        Dim ReturnValue As New List(Of SmartVueRegister)
        ReturnValue.AddRange(DefaultRegisters)
        ReturnValue.AddRange(StandardRegisters)
        ReturnValue.AddRange(SharedRegisters)
        ReturnValue.AddRange(ConstantRegisters)

        Return ReturnValue
    End Function

    ''' <summary>
    ''' message is written only when a section is full. The default section, like any other unlisted
    ''' section, returns False with message left untouched. Example: with 30 standard registers, 30
    ''' &gt;= 30 holds and the answer is False.
    ''' </summary>
    Public Function CanAddNewRegister(ByVal section As SmartVueRegisterSection, ByRef message As String) As Boolean
        Select Case section
            Case SmartVueRegisterSection.StandardRegisters
                If m_StandardRegisters.Count >= MaximumNumberOfStandardRegisters Then
                    message = String.Format("The system cannot allow more than {0} local values.", MaximumNumberOfStandardRegisters)
                    Return False
                End If
            Case SmartVueRegisterSection.SharedRegisters
                If m_SharedRegisters.Count >= MaximumNumberOfSharedRegisters Then
                    message = String.Format("The system cannot allow more than {0} global values.", MaximumNumberOfSharedRegisters)
                    Return False
                End If
            Case SmartVueRegisterSection.ConstantRegisters
                If m_ConstantRegisters.Count >= MaximumNumberOfConstantRegisters Then
                    message = String.Format("The system cannot allow more than {0} constant values.", MaximumNumberOfConstantRegisters)
                    Return False
                End If
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Holders are not counted, so up to 96 scenes fit below them.
    ''' </summary>
    Public Function CanAddNewScene(ByRef message As String) As Boolean
        If GetNumberOfScenes() >= MaximumNumberOfScenes Then
            message = String.Format("The system cannot allow more than {0} scenes.", MaximumNumberOfScenes)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Chooses the list from register.Section; a default-section register is silently ignored. No
    ''' limit is checked here, so callers use CanAddNewRegister first. The add runs
    ''' Register_Inserted, which attaches the register to this manager.
    ''' </summary>
    Public Sub AddRegister(ByVal register As SmartVueRegister)
        Select Case register.Section
            Case SmartVueRegisterSection.StandardRegisters
                m_StandardRegisters.Add(register)
            Case SmartVueRegisterSection.SharedRegisters
                m_SharedRegisters.Add(register)
            Case SmartVueRegisterSection.ConstantRegisters
                m_ConstantRegisters.Add(register)
        End Select
    End Sub
    ''' <summary>
    ''' Mirrors AddRegister: a default-section register is ignored and stays in its list. The
    ''' removal runs Register_Removed, which detaches the register from this manager.
    ''' </summary>
    Public Sub RemoveRegister(ByVal register As SmartVueRegister)
        Select Case register.Section
            Case SmartVueRegisterSection.StandardRegisters
                m_StandardRegisters.Remove(register)
            Case SmartVueRegisterSection.SharedRegisters
                m_SharedRegisters.Remove(register)
            Case SmartVueRegisterSection.ConstantRegisters
                m_ConstantRegisters.Remove(register)
        End Select
    End Sub
#End Region

#Region "General Condition Functions"
    ''' <summary>
    ''' The built-in "No conditions" entry sits in m_Conditions and counts toward the limit, so
    ''' after the defaults at most 14 more conditions can be added.
    ''' </summary>
    Public Function CanAddNewCondition(ByRef message As String) As Boolean
        If m_Conditions.Count >= MaximumNumberOfConditions Then
            message = String.Format("The system cannot allow more than {0} conditions.", MaximumNumberOfConditions)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Uses the same quoted Name.Value query as GetRegister and returns Nothing when no condition
    ''' matches.
    ''' </summary>
    Public Function GetCondition(ByVal name As String) As SmartVueCondition
        Return m_Conditions.Find("Name.Value=""" & name & """")
    End Function
#End Region

#Region "General Enumerations Functions"
    Public Function GetEnumeration(ByVal name As String) As SmartVueEnumeration
        Return m_Enumerations.Find("Name.Value=""" & name & """")
    End Function
#End Region

    ''' <summary>
    ''' Clears scenes, enumerations, conditions and user registers while events are still live, so
    ''' listeners get a Removed event for each item. The defaults are then rebuilt with events
    ''' suspended, so no Added events follow. Default and constant registers are kept rather than
    ''' rebuilt. Unlike the constructor, this also calls CreateDefaultScenes.
    ''' </summary>
    Public Sub ResetToDefault()
        RootScenes.Clear()
        Enumerations.Clear()
        Conditions.Clear()
        StandardRegisters.Clear()
        SharedRegisters.Clear()
        ' Suspension starts only after the clears; setting it earlier would silence the Removed
        ' events as well.
        m_SuspendEvents = True

        CreateDefaultConditions()
        CreateDefaultSceneHolders()
        CreateDefaultScenes()
        m_SuspendEvents = False
    End Sub
#End Region


End Class
End Namespace
