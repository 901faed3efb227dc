' Defines three serializable generic BACnet IP blocks for the graphical model: a hardware input, a
' hardware output and a multi-state value. Each hardware block builds its full named port set in a
' private CreatePorts. Both the parameterless constructor and the deserialization constructor call
' it, so a restored block has the same ports as a new one. Nearly every port records the Number
' input as a dependency, and most ports start hidden so only Number and the primary Output show by
' default. GetPrimeBlockType ties each generic block to its concrete BACnet IP block type, and the
' typed accessor properties find ports by name string, so the names used in CreatePorts and in the
' accessors must stay identical.
#Region "Option Strict On"
Option Strict On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections

#End Region

Namespace Shapes.Blocks.IP
#Region "Bacnet Hardware"
''' <summary>
''' Generic hardware input block. Its port layout is built once per instance by CreatePorts, and
''' only the parameterless constructor assigns output display formats.
''' </summary>
<Serializable()> <SinglePlatformRequirement("IP.Bacnet")> <ContextualHelpAttribute(968)> _
Public Class GenericBacnetIPHardwareInput : Inherits Block : Implements IGenericBlock

#Region "Block Members"

    ''' <summary>
    ''' Ports are created before any format is set because the format lines below reach each port
    ''' through a name lookup in OutputPorts, which only succeeds once CreatePorts has added that
    ''' name.
    ''' </summary>
    Sub New()
        ' Creating Ports for OOT Blocks
        CreatePorts()

        Me.Width = 156

        ' The CType to Port only exposes Format; each accessor already returns the OutputPort
        ' registered under that name.
        CType(Me.OverrideOutput, Port).Format = New BooleanFormat
        CType(Me.OutOfServiceOutput, Port).Format = New BooleanFormat
        CType(Me.FaultOutput, Port).Format = New BooleanFormat
        ' Reliability shows values from the enumeration registered under this key in
        ' GeneralEnumerationManager, rather than as a raw number.
        CType(Me.ReliabilityOutput, Port).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
        CType(Me.InAlarmOutput, Port).Format = New BooleanFormat
        ' Elapsed active time is formatted in hours, using the unit looked up through
        ' UnitsManager.
        CType(Me.ElapsedActiveTimeOutput, Port).Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.hour))
    End Sub

    ''' <summary>
    ''' The base constructor restores serialized shape state first, and then the ports are rebuilt.
    ''' Output formats are assigned only in the parameterless constructor, which Clone relies on.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)

        ' Creating Ports for OOT Blocks
        CreatePorts()
    End Sub

    ''' <summary>
    ''' Adds the inputs, then the outputs, in a fixed order, and wires dependencies and visibility
    ''' afterwards. The wiring uses the accessor properties, so it must come after every Add it
    ''' refers to.
    ''' </summary>
    Private Sub CreatePorts()
        Me.InputPorts.Add(New InputPort(Me, "Number", PortType.Configuration, True, 1))
        Me.InputPorts.Add(New InputPort(Me, "ClrPulse", PortType.Configuration, False, 4))

        ' This overridable call runs during construction. A subclass override therefore executes
        ' before the subclass's own constructor body and field initialisers have run.
        Me.CreateAlarmInputPorts()

        Me.InputPorts.Add(New InputPort(Me, "TriggerBroadcast", PortType.Configuration, False, 5))
        Me.InputPorts.Add(New InputPort(Me, "TriggerTrendLog", PortType.Configuration, False, 6))
        Me.InputPorts.Add(New InputPort(Me, "ResetElapsedActiveTime", PortType.Configuration, False, 7))
        Me.InputPorts.Add(New InputPort(Me, "ResetChangeOfStateCount", PortType.Configuration, False, 8))
        Me.InputPorts.Add(New InputPort(Me, "AlarmInhibit", PortType.Configuration, False, 9))

        Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "Override", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "InAlarm", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "ElapsedActiveTime", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "ChangeOfStateCount", PortType.Configuration))

        ' Number is the only input given DependencyOnly and a DependencyOffsetValue of -1. Every
        ' other input listed below, and every output, names it as a dependency.
        CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
        CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1

        ' Each optional configuration input depends on Number; AlarmValue gets the same dependency
        ' inside CreateAlarmInputPorts.
        Me.ClrPulseInput.Configuration.InputDependencies.Add(Me.NumberInput)
        Me.TriggerBroadcastInput.Configuration.InputDependencies.Add(Me.NumberInput)
        Me.TriggerTrendLogInput.Configuration.InputDependencies.Add(Me.NumberInput)
        Me.ResetElapsedActiveTimeInput.Configuration.InputDependencies.Add(Me.NumberInput)
        Me.ResetChangeOfStateCountInput.Configuration.InputDependencies.Add(Me.NumberInput)
        Me.AlarmInhibitInput.Configuration.InputDependencies.Add(Me.NumberInput)

        ' Runs after all eight outputs are added, so each one depends on Number. An output added
        ' after this loop would not receive the dependency.
        For Each p As IPort In Me.OutputPorts
            CType(p, OutputPort).Configuration.InputDependencies.Add(Me.NumberInput)
        Next

        ' Output is marked primary and stays visible, while the auxiliary ports below start
        ' hidden.
        Me.OutputOutput.SetIsPrimary(True)

        ' Only Number and Output remain visible after this block. AlarmValue is hidden separately
        ' in CreateAlarmInputPorts.
        Me.ClrPulseInput.Visible = False
        Me.TriggerBroadcastInput.Visible = False
        Me.ResetElapsedActiveTimeInput.Visible = False
        Me.ResetChangeOfStateCountInput.Visible = False
        Me.TriggerTrendLogInput.Visible = False
        Me.AlarmInhibitInput.Visible = False

        Me.OverrideOutput.Visible = False
        Me.OutOfServiceOutput.Visible = False
        Me.FaultOutput.Visible = False
        Me.ReliabilityOutput.Visible = False
        Me.InAlarmOutput.Visible = False
        Me.ElapsedActiveTimeOutput.Visible = False
        Me.ChangeOfStateCountOutput.Visible = False
    End Sub

    ''' <summary>
    ''' Adds the AlarmValue input and makes it depend on Number, so it must run after Number is
    ''' added. An override that omits a port named "AlarmValue" leaves the AlarmValueInput lookup
    ''' without a match.
    ''' </summary>
    Protected Overridable Sub CreateAlarmInputPorts()
        Me.InputPorts.Add(New InputPort(Me, "AlarmValue", PortType.Configuration, False, 3))

        Me.AlarmValueInput.Configuration.InputDependencies.Add(NumberInput)
        Me.AlarmValueInput.Visible = False
    End Sub


    ''' <summary>
    ''' Fixed programmatic name for this generic block, independent of the display caption.
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName() As String
        Get
            Return "Generic Hardware Input"
        End Get
    End Property

    ''' <summary>
    ''' The block's icon comes from the shared image key "HardwareInput".
    ''' </summary>
    Protected Overrides Function InternalGetImage() As Image
        Return Shape.GetBlockImage("HardwareInput")
    End Function

    ''' <summary>
    ''' The copy is built through the parameterless constructor, so its ports and formats already
    ''' exist before CopyShapeProperties copies this shape's state onto it. A subclass that does not
    ''' override Clone gets a GenericBacnetIPHardwareInput back.
    ''' </summary>
    Public Overrides Function Clone() As Braretix.Gpl.Model.Shapes.Shape
        Dim clonedShape As New GenericBacnetIPHardwareInput()

        CopyShapeProperties(clonedShape)

        Return clonedShape
    End Function

    ''' <summary>
    ''' Maps this generic block to the concrete BacnetIPHardwareInput type. It is Overridable so
    ''' subclasses can point at a different concrete type.
    ''' </summary>
    Public Overridable Function GetPrimeBlockType() As System.Type Implements Braretix.Gpl.Model.IGenericBlock.GetPrimeBlockType
        Return GetType(BacnetIPHardwareInput)
    End Function

#End Region

#Region "Block Properties"

    ''' <summary>
    ''' Places the block in the Generics category instead of a hardware category.
    ''' </summary>
    Public Overrides ReadOnly Property Category As BlockCategory
        Get
            Return BlockCategory.Generics
        End Get
    End Property

    ''' <summary>
    ''' Browsable(False) keeps these port accessors out of property-grid editing. Each accessor
    ''' casts the port stored under its name, so renaming a port in CreatePorts must be mirrored
    ''' here.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property NumberInput As InputPort
        Get
            Return CType(Me.InputPorts("Number"), InputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ClrPulseInput As InputPort
        Get
            Return CType(Me.InputPorts("ClrPulse"), InputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property AlarmValueInput As InputPort
        Get
            Return CType(Me.InputPorts("AlarmValue"), InputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TriggerBroadcastInput As InputPort
        Get
            Return CType(Me.InputPorts("TriggerBroadcast"), InputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TriggerTrendLogInput As InputPort
        Get
            Return CType(Me.InputPorts("TriggerTrendLog"), InputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ResetElapsedActiveTimeInput As InputPort
        Get
            Return CType(Me.InputPorts("ResetElapsedActiveTime"), InputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ResetChangeOfStateCountInput As InputPort
        Get
            Return CType(Me.InputPorts("ResetChangeOfStateCount"), InputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property AlarmInhibitInput As InputPort
        Get
            Return CType(Me.InputPorts("AlarmInhibit"), InputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutputOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("Output"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OverrideOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("Override"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutOfServiceOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("OutOfService"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FaultOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("Fault"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ReliabilityOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("Reliability"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property InAlarmOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("InAlarm"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ElapsedActiveTimeOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("ElapsedActiveTime"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ChangeOfStateCountOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("ChangeOfStateCount"), OutputPort)
        End Get
    End Property

#End Region
End Class


''' <summary>
''' Generic hardware output block. It has more inputs and outputs than the input block, and adds a
''' Priority input that other inputs depend on.
''' </summary>
<Serializable()> <SinglePlatformRequirement("IP.Bacnet")> <ContextualHelpAttribute(978)> _
Public Class GenericBacnetIPHardwareOutput : Inherits Block : Implements IGenericBlock

#Region "Block Members"

    ''' <summary>
    ''' Width is set before CreatePorts here. It does not take part in the port lookups, so the
    ''' order only matters for the format lines.
    ''' </summary>
    Sub New()
        Me.Width = 156

        ' Creating Ports for OOT Blocks
        CreatePorts()

        ' TimeLeft and ElapsedActiveTime both use hour units. Formats are set directly because
        ' these accessors already return OutputPort.
        Me.TimeLeftOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.hour))

        Me.OutOfServiceOutput.Format = New BooleanFormat
        Me.FaultOutput.Format = New BooleanFormat
        Me.ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
        ' OverrideSwitch and, below, Priority use named enumerations from
        ' GeneralEnumerationManager, while OverridePotentiometer is shown in percent.
        Me.OverrideSwitchOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.OverrideSwitch")
        Me.OverridePotentiometerOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.percent))
        Me.InAlarmOutput.Format = New BooleanFormat
        Me.PriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
        Me.ElapsedActiveTimeOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.hour))
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)

        ' Creating Ports for OOT Blocks
        CreatePorts()
    End Sub

    ''' <summary>
    ''' Builds the input and output port sets the same way as the input block. The difference is
    ''' that Input and OnFor also depend on Priority.
    ''' </summary>
    Private Sub CreatePorts()
        ' Number and Priority are created with the shorter InputPort constructor, without the
        ' trailing numeric argument the other inputs pass.
        Me.InputPorts.Add(New InputPort(Me, "Number", PortType.Configuration, True))
        Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Configuration, False, 6))
        Me.InputPorts.Add(New InputPort(Me, "Priority", PortType.Configuration))
        Me.InputPorts.Add(New InputPort(Me, "OnFor", PortType.Configuration, False, 7))

        Me.CreateAlarmInputPorts()

        Me.InputPorts.Add(New InputPort(Me, "Feedback", PortType.Configuration, False, 9))
        Me.InputPorts.Add(New InputPort(Me, "TriggerBroadcast", PortType.Configuration, False, 10))
        Me.InputPorts.Add(New InputPort(Me, "TriggerTrendLog", PortType.Configuration, False, 11))
        Me.InputPorts.Add(New InputPort(Me, "ResetElapsedActiveTime", PortType.Configuration, False, 12))
        Me.InputPorts.Add(New InputPort(Me, "ResetChangeOfStateCount", PortType.Configuration, False, 13))
        Me.InputPorts.Add(New InputPort(Me, "AlarmInhibit", PortType.Configuration, False, 14))

        ' The input collection also holds a port named "Priority". InputPorts and OutputPorts are
        ' looked up separately, so PriorityInput and PriorityOutput do not collide.
        Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Configuration, False))
        Me.OutputPorts.Add(New OutputPort(Me, "TimeLeft", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "OverrideSwitch", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "OverridePotentiometer", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "EffectiveOutput", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "InAlarm", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "ElapsedActiveTime", PortType.Configuration))
        Me.OutputPorts.Add(New OutputPort(Me, "ChangeOfStateCount", PortType.Configuration))

        ' Both Number and Priority are DependencyOnly, but only Number receives the -1
        ' DependencyOffsetValue.
        CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
        CType(Me.PriorityInput.Configuration, InputPortConfiguration).DependencyOnly = True
        CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1

        ' Input and OnFor list both Number and Priority as dependencies. Each remaining
        ' configuration input lists only Number.
        Me.InputInput.Configuration.InputDependencies.Add(Me.NumberInput)
        Me.InputInput.Configuration.InputDependencies.Add(Me.PriorityInput)
        Me.OnForInput.Configuration.InputDependencies.Add(Me.NumberInput)
        Me.OnForInput.Configuration.InputDependencies.Add(Me.PriorityInput)
        Me.FeedbackInput.Configuration.InputDependencies.Add(Me.NumberInput)
        Me.TriggerBroadcastInput.Configuration.InputDependencies.Add(Me.NumberInput)
        Me.TriggerTrendLogInput.Configuration.InputDependencies.Add(Me.NumberInput)
        Me.ResetElapsedActiveTimeInput.Configuration.InputDependencies.Add(Me.NumberInput)
        Me.ResetChangeOfStateCountInput.Configuration.InputDependencies.Add(Me.NumberInput)
        Me.AlarmInhibitInput.Configuration.InputDependencies.Add(Me.NumberInput)

        ' Priority defaults to 16.0. Input and OnFor are registered as the ports conditionally
        ' linked to that default.
        Me.PriorityInput.DefaultValue = New DefaultValueInfo(16.0)
        Me.PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(Me.InputInput)
        Me.PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(Me.OnForInput)

        ' Runs after all twelve outputs exist, so every output, including Priority and
        ' EffectiveOutput, depends on Number.
        For Each p As IPort In Me.OutputPorts
            CType(p, OutputPort).Configuration.InputDependencies.Add(Me.NumberInput)
        Next

        Me.OutputOutput.SetIsPrimary(True)
        ' Priority starts hidden, so on the input side only Number and Input remain visible.
        Me.PriorityInput.Visible = False
        Me.OnForInput.Visible = False
        Me.FeedbackInput.Visible = False
        Me.TriggerBroadcastInput.Visible = False
        Me.ResetElapsedActiveTimeInput.Visible = False
        Me.ResetChangeOfStateCountInput.Visible = False
        Me.TriggerTrendLogInput.Visible = False
        Me.AlarmInhibitInput.Visible = False
        Me.TimeLeftOutput.Visible = False
        Me.OutOfServiceOutput.Visible = False
        Me.FaultOutput.Visible = False
        Me.ReliabilityOutput.Visible = False
        Me.PriorityOutput.Visible = False
        Me.OverrideSwitchOutput.Visible = False
        Me.OverridePotentiometerOutput.Visible = False
        Me.EffectiveOutputOutput.Visible = False
        Me.InAlarmOutput.Visible = False
        Me.ElapsedActiveTimeOutput.Visible = False
        Me.ChangeOfStateCountOutput.Visible = False

        ' For remote hmi we want to hide this input port and only display in the PROG tab
        Me.OnForInput.SetProgramOnly(True)
        ' TimeLeft is also program-only, in the same way as the OnFor input above.
        Me.TimeLeftOutput.SetProgramOnly(True)
    End Sub

    ''' <summary>
    ''' Same pattern as the input block. AlarmValue depends on Number and starts hidden, so any
    ''' override runs during construction, before the subclass constructor body.
    ''' </summary>
    Protected Overridable Sub CreateAlarmInputPorts()
        Me.InputPorts.Add(New InputPort(Me, "AlarmValue", PortType.Configuration, False, 8))

        Me.AlarmValueInput.Configuration.InputDependencies.Add(NumberInput)
        Me.AlarmValueInput.Visible = False
    End Sub

    ''' <summary>
    ''' Fixed programmatic name for the generic output block.
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName() As String
        Get
            Return "Generic Hardware Output"
        End Get
    End Property

    ''' <summary>
    ''' The icon comes from the shared image key "HardwareOutput".
    ''' </summary>
    Protected Overrides Function InternalGetImage() As Image
        Return Shape.GetBlockImage("HardwareOutput")
    End Function

    ''' <summary>
    ''' The clone goes through the parameterless constructor, so ports and formats are rebuilt
    ''' before CopyShapeProperties copies this shape's state.
    ''' </summary>
    Public Overrides Function Clone() As Braretix.Gpl.Model.Shapes.Shape
        Dim clonedShape As New GenericBacnetIPHardwareOutput()

        CopyShapeProperties(clonedShape)

        Return clonedShape
    End Function

    ''' <summary>
    ''' Maps this generic block to the concrete BacnetIPHardwareOutput type.
    ''' </summary>
    Public Overridable Function GetPrimeBlockType() As System.Type Implements Braretix.Gpl.Model.IGenericBlock.GetPrimeBlockType
        Return GetType(BacnetIPHardwareOutput)
    End Function

#End Region

#Region "Block Properties"

    ''' <summary>
    ''' Listed under the Generics category like the other generic blocks.
    ''' </summary>
    Public Overrides ReadOnly Property Category As BlockCategory
        Get
            Return BlockCategory.Generics
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the property grid. Each accessor depends on the exact port name passed to Add in
    ''' CreatePorts.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property NumberInput As InputPort
        Get
            Return CType(Me.InputPorts("Number"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property InputInput As InputPort
        Get
            Return CType(Me.InputPorts("Input"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property PriorityInput As InputPort
        Get
            Return CType(Me.InputPorts("Priority"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property OnForInput As InputPort
        Get
            Return CType(Me.InputPorts("OnFor"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property AlarmValueInput As InputPort
        Get
            Return CType(Me.InputPorts("AlarmValue"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property FeedbackInput As InputPort
        Get
            Return CType(Me.InputPorts("Feedback"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property TriggerBroadcastInput As InputPort
        Get
            Return CType(Me.InputPorts("TriggerBroadcast"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property TriggerTrendLogInput As InputPort
        Get
            Return CType(Me.InputPorts("TriggerTrendLog"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ResetElapsedActiveTimeInput As InputPort
        Get
            Return CType(Me.InputPorts("ResetElapsedActiveTime"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ResetChangeOfStateCountInput As InputPort
        Get
            Return CType(Me.InputPorts("ResetChangeOfStateCount"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property AlarmInhibitInput As InputPort
        Get
            Return CType(Me.InputPorts("AlarmInhibit"), InputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property OutputOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("Output"), OutputPort)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property TimeLeftOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("TimeLeft"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutOfServiceOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("OutOfService"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FaultOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("Fault"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property PriorityOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("Priority"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ReliabilityOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("Reliability"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OverrideSwitchOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("OverrideSwitch"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OverridePotentiometerOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("OverridePotentiometer"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property EffectiveOutputOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("EffectiveOutput"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property InAlarmOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("InAlarm"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ElapsedActiveTimeOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("ElapsedActiveTime"), OutputPort)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ChangeOfStateCountOutput As OutputPort
        Get
            Return CType(Me.OutputPorts("ChangeOfStateCount"), OutputPort)
        End Get
    End Property

#End Region
End Class
#End Region

#Region "Bacnet Value Block"

''' <summary>
''' Generic multi-state value block. Its ports and prime-type contract come from
''' GenericBacnetIPValueObject, and this class only sets width, name, icon and how Output formats
''' look values up.
''' </summary>
<Serializable()>
<SinglePlatformRequirement("IP.Bacnet")>
<ContextualHelp(989)>
Public Class GenericBacnetIPMultiStateValue : Inherits GenericBacnetIPValueObject

#Region "Constructors/Initializers"

    ''' <summary>
    ''' Only the width is set here; no ports are created in this class.
    ''' </summary>
    Sub New()
        Me.Width = 156
    End Sub

    ''' <summary>
    ''' Deserialization is passed straight to the base class, which restores the shape.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Builds a fresh instance through the parameterless constructor, then copies this shape's
    ''' properties onto it.
    ''' </summary>
    Public Overrides Function Clone() As Braretix.Gpl.Model.Shapes.Shape
        Dim clonedShape As New GenericBacnetIPMultiStateValue()

        CopyShapeProperties(clonedShape)

        Return clonedShape
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' Fixed programmatic name for this block.
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName() As String
        Get
            Return "Generic Multi State Value"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        ' Reuses the "BinaryValue" icon rather than a multi-state image key.
        Return Shape.GetBlockImage("BinaryValue")
    End Function

    ''' <summary>
    ''' The base handler runs first, and only a format change on Output is acted on. For example,
    ''' assigning an EnumFormat to Output fires this handler and sets its LookupMethod to
    ''' ByMemberIndex. A BooleanFormat gets the same treatment, and any other format type is left
    ''' unchanged.
    ''' </summary>
    Protected Overrides Sub OnPortFormatChanged(ByVal e As PortFormatChangedEventArgs)
        MyBase.OnPortFormatChanged(e)

        If (e.Port Is Me.OutputOutput) Then
            ' Select Case True runs the first Case whose TypeOf test holds, so at most one cast
            ' and assignment happens per change.
            Select Case True
                Case TypeOf Me.OutputOutput.Format Is BooleanFormat
                    CType(Me.OutputOutput.Format, BooleanFormat).LookupMethod = EnumLookupMethod.ByMemberIndex
                Case TypeOf Me.OutputOutput.Format Is EnumFormat
                    CType(Me.OutputOutput.Format, EnumFormat).LookupMethod = EnumLookupMethod.ByMemberIndex
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Overrides the base class's prime-type mapping to point at BacnetIPMultiStateValue.
    ''' </summary>
    Public Overrides Function GetPrimeBlockType() As System.Type
        Return GetType(BacnetIPMultiStateValue)
    End Function

#End Region

End Class

#End Region

End Namespace
