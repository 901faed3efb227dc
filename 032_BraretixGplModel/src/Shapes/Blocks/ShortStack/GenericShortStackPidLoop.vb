' Defines a ShortStack-only generic PID loop block whose fifteen numeric inputs and four numeric
' outputs are created by CreatePorts and reached through name-based properties. Both constructors
' call CreatePorts. The parameterless one then sets the width and gives Fault a boolean format and
' Reliability an enumeration format. Every port except Number is wired to depend on Number, and
' most tuning inputs and status outputs start hidden. Clone builds a new instance and copies shape
' properties onto it, and GetPrimeBlockType ties the block to ShortStackPidLoop.
Imports Braretix.Gpl.Shared
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports Braretix.Gpl.Info
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Shared.Localization
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.ShortStack

    <Serializable, SinglePlatformRequirement("ShortStack")> <ContextualHelp(552)> _
    Public Class GenericShortStackPidLoop
        Inherits Block
        Implements IGenericBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Pid Loop"
            End Get
        End Property

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Generics
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("Pid")
        End Function


        ''' <summary>
        ''' Each property looks its port up by name on every call; the name must match the one
        ''' passed to the port constructor in CreatePorts, or the lookup will not find the port.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property NumberInput As InputPort
            Get
                Return Me.InputPorts("Number")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property InputInput As InputPort
            Get
                Return Me.InputPorts("Input")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property SetpointInput As InputPort
            Get
                Return Me.InputPorts("Setpoint")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property FeedbackInput As InputPort
            Get
                Return Me.InputPorts("Feedback")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property ProportionalBandInput As InputPort
            Get
                Return Me.InputPorts("ProportionalBand")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property IntegralTimeInput As InputPort
            Get
                Return Me.InputPorts("IntegralTime")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property DerivativeTimeInput As InputPort
            Get
                Return Me.InputPorts("DerivativeTime")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property DeadbandInput As InputPort
            Get
                Return Me.InputPorts("Deadband")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property BiasInput As InputPort
            Get
                Return Me.InputPorts("Bias")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property RampTimeInput As InputPort
            Get
                Return Me.InputPorts("RampTime")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property SaturationTimeInput As InputPort
            Get
                Return Me.InputPorts("SaturationTime")
            End Get
        End Property

        ''' <summary>
        ''' Enabled is the last input created in CreatePorts, though its property sits among the
        ''' others; property order here does not change when a port is created.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property EnabledInput As InputPort
            Get
                Return Me.InputPorts("Enabled")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property SaturationTimeHighLimitEnableInput As InputPort
            Get
                Return Me.InputPorts("SaturationTimeHighLimitEnable")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property SaturationTimeLowLimitEnableInput As InputPort
            Get
                Return Me.InputPorts("SaturationTimeLowLimitEnable")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property ActionInput As InputPort
            Get
                Return Me.InputPorts("Action")
            End Get
        End Property


        ''' <summary>
        ''' Output is the one port CreatePorts marks as primary, and it stays visible.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property OutputOutput As OutputPort
            Get
                Return Me.OutputPorts("Output")
            End Get
        End Property

        ''' <summary>
        ''' SaturationStatus gets no format in the constructor, unlike Fault and Reliability.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property SaturationStatusOutput As OutputPort
            Get
                Return Me.OutputPorts("SaturationStatus")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property FaultOutput As OutputPort
            Get
                Return Me.OutputPorts("Fault")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property ReliabilityOutput As OutputPort
            Get
                Return Me.OutputPorts("Reliability")
            End Get
        End Property

        ''' <summary>
        ''' CreatePorts runs before the format lines because those lines read FaultOutput and
        ''' ReliabilityOutput, which need the ports to exist.
        ''' </summary>
        Public Sub New()

            MyBase.New()

            CreatePorts()

            Width = 120

            Me.FaultOutput.Format = New BooleanFormat()
            ' Reliability uses the same ShortStack.Standard.Reliability enumeration as the
            ' hardware output block.
            Me.ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")

        End Sub

        ''' <summary>
        ''' Deserialization path: after the base constructor has run with the serialized data,
        ''' CreatePorts builds the same ports, without the width and format steps of the
        ''' parameterless constructor.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.New(info, context)

            CreatePorts()

        End Sub

        ''' <summary>
        ''' Creates every port, then wires dependencies, marks the primary output and hides the
        ''' advanced ports; each later step reaches ports by name, so the Add calls must come first.
        ''' </summary>
        Private Sub CreatePorts()

            ' Number is the only input created with True as its fourth argument; every other input
            ' here passes False.
            Me.InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, True))
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "Setpoint", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "Feedback", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "ProportionalBand", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "IntegralTime", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "DerivativeTime", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "Deadband", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "Bias", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "RampTime", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "SaturationTime", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "Action", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "SaturationTimeHighLimitEnable", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "SaturationTimeLowLimitEnable", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "Enabled", PortType.Numeric, False))

            ' Outputs are created with three arguments, without the fourth argument the inputs
            ' pass.
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "SaturationStatus", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))

            ' Number's configuration is cast to InputPortConfiguration to reach the
            ' dependency-only and offset settings, as in the other generic blocks.
            CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = - 1

            ' All fourteen other inputs list Number as a dependency one by one; there is no loop
            ' over inputs, so a new input needs its own line here.
            Me.InputInput.Configuration.InputDependencies.Add(Me.NumberInput)

            Me.SetpointInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.FeedbackInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.ProportionalBandInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.IntegralTimeInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.DerivativeTimeInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.DeadbandInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.BiasInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.RampTimeInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.SaturationTimeInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.ActionInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.SaturationTimeHighLimitEnableInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.SaturationTimeLowLimitEnableInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.EnabledInput.Configuration.InputDependencies.Add(Me.NumberInput)

            ' The loop covers the four outputs added above, so each depends on Number; an output
            ' added after this loop would miss that dependency.
            For Each p As OutputPort In Me.OutputPorts
                p.Configuration.InputDependencies.Add(Me.NumberInput)
            Next

            ' Marking Output as primary gives the block one main result port.
            Me.OutputOutput.SetIsPrimary(True)

            ' After these lines, the visible ports are only Number, Input, Setpoint, Feedback,
            ' Enabled and Output; every tuning and limit input and the three status outputs start
            ' hidden.
            Me.RampTimeInput.Visible = False
            Me.BiasInput.Visible = False
            Me.SaturationTimeInput.Visible = False
            Me.DeadbandInput.Visible = False
            Me.SaturationTimeInput.Visible = False
            Me.ActionInput.Visible = False
            Me.SaturationTimeHighLimitEnableInput.Visible = False
            Me.SaturationTimeLowLimitEnableInput.Visible = False
            Me.ProportionalBandInput.Visible = False
            Me.IntegralTimeInput.Visible = False
            Me.DerivativeTimeInput.Visible = False
            Me.SaturationStatusOutput.Visible = False
            Me.FaultOutput.Visible = False
            Me.ReliabilityOutput.Visible = False

        End Sub

        ''' <summary>
        ''' Clone builds a fresh instance through the parameterless constructor, so ports, width and
        ''' formats come from code, then passes it to CopyShapeProperties to carry over this shape's
        ''' properties.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim c As New GenericShortStackPidLoop()
            CopyShapeProperties(c)
            Return c
        End Function

        ''' <summary>
        ''' Returns ShortStackPidLoop as the block type that this generic block corresponds to
        ''' through IGenericBlock.
        ''' </summary>
        Public Function GetPrimeBlockType() As Type Implements IGenericBlock.GetPrimeBlockType

            Return GetType(ShortStackPidLoop)

        End Function

    End Class

End Namespace
