' Builds a thermostat as a composite of inner blocks: a Hysteresis block compares the Input
' against switch-on and switch-off thresholds placed around the Setpoint, and its result feeds the
' Direct output and, through a Not block, the Reverse output. The Deadband input is made absolute,
' passed through an Equal/Switch pair and published on a "Deadband" tag, whose readers use it
' halved or whole. The DeadBandType property is linked to an inner constant that drives the Select
' port of two Multiplexers, which decides how the band sits around the setpoint. Both constructors
' build the inner network with CreateBlocks, which needs the DeadBandType property to exist
' already.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks.Values
Imports RALNEZO.Shared
Imports Braretix.Gpl.Info

Namespace Shapes.Blocks


    ''' <summary>
    ''' Rotates between two values when the input temperature reaches a given differential.
    ''' </summary>
    <Serializable()>
    <ContextualHelp(813)>
    Public Class Thermostat
        Inherits CompositeBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Thermostat"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image

            Return Shape.GetBlockImage("Hysteresis")

        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Hvac
            End Get
        End Property

#Region "Properties"

        ''' <summary>
        ''' Hides this property in the PropertyGrid. The property is shown instead as an Enum.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property DeadBandTypeProperty As IntegerProperty
            Get
                ' The description attached to the linked selector constant lists Above as 0,
                ' Centered as 1 and Below as 2.
                Return CType(Properties("DeadBandType"), IntegerProperty)
            End Get
        End Property

        ''' <summary>
        ''' The type of deadband to use.
        ''' </summary>
        <DCDescription("The type of deadband to use.")>
        <[DefaultValue](GetType(DeadBandType), "Centered")>
        <DCCategory("General_CategoryAttribute_Design")>
        Public Property DeadBandType As DeadBandType
            Get
                ' CType to an enum does not range-check, so a stored integer outside the enum's
                ' values comes back unchanged.
                Return CType(DeadBandTypeProperty.Value, DeadBandType)
            End Get
            Set(ByVal value As DeadBandType)
                ' This is the property object that CreateBlocks linked to the selector constant,
                ' so a new type reaches both multiplexers.
                DeadBandTypeProperty.Value = value
            End Set
        End Property

#End Region

        Public Sub New()

            CreateBlocks()

            ' Direct and Reverse carry the hysteresis result and its negation, so both are shown
            ' as Boolean values.
            OutputPorts("Direct").Format = New BooleanFormat
            OutputPorts("Reverse").Format = New BooleanFormat
            Width = 108

        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)

            ' After the base restores stored state, the inner network is built in code the same
            ' way as for a new block.
            CreateBlocks()

        End Sub

        Protected Overrides Sub CreateProperties()

            ' The default is Centered, so a new thermostat places the band symmetrically around
            ' the setpoint.
            Properties.Add(New IntegerProperty("DeadBandType", 1, DeadBandType.Centered))

        End Sub

        Public Overloads Sub CreateBlocks()
            PageSize = New Size(1100, 850)

            Dim hysteresisBlock As New Hysteresis
            Dim addBlock As New Add
            Dim subtractBlock As New Subtract
            Dim divideBlock As New Divide
            Dim constant5 As New InternalConstantNumeric
            Dim notBlock As New [Not]
            Dim absoluteBlock As New Absolute
            Dim constant2 As New InternalConstantNumeric
            Dim multiplexerBlock As New Multiplexer
            Dim constant0 As New InternalConstantNumeric
            ' This constant feeds the Select port of both multiplexers, so linking it to
            ' DeadBandType lets the chosen type decide which offsets they pass.
            DeadBandTypeProperty.AddLinkedProperty(constant0.ValueProperty)
            Dim multiplexer0 As New Multiplexer
            Dim constant As New InternalConstantNumeric
            Dim equal1 As New Equal
            Dim constant4 As New InternalConstantNumeric
            Dim switchnumeric As New [Switch]
            Dim outgoingTagBlock As New OutgoingTag
            Dim incomingTag0 As New IncomingTag
            Dim incomingTagBlock As New IncomingTag

            ' Exported ports appear on the composite's outline, and these points are their
            ' positions on the inner page.
            CreateExportedInput("Input", PortType.Numeric, New Point(336, 36))
            CreateExportedInput("Setpoint", PortType.Numeric, New Point(336, 48))
            CreateExportedInput("Deadband", PortType.Numeric, New Point(12, 312))
            CreateExportedOutput("Direct", PortType.Numeric, New Point(984, 36))
            CreateExportedOutput("Reverse", PortType.Numeric, New Point(984, 84))

            CreateLink(CType(hysteresisBlock.OutputPorts("Output"), IOutputPort), CType(notBlock.InputPorts("Input"), IInputPort))
            ' Direct takes the hysteresis output as is, and Reverse gets it through the Not block.
            CreateLink(CType(hysteresisBlock.OutputPorts("Output"), IOutputPort), CType(OutputPorts("Direct"), IInputPort))
            ' SwitchOn is Setpoint plus the first multiplexer's offset, and SwitchOff is Setpoint
            ' minus the second multiplexer's offset.
            CreateLink(CType(addBlock.OutputPorts("Output"), IOutputPort), CType(hysteresisBlock.InputPorts("SwitchOn"), IInputPort))

            CreateLink(CType(subtractBlock.OutputPorts("Output"), IOutputPort), CType(hysteresisBlock.InputPorts("SwitchOff"), IInputPort))
            CreateLink(CType(divideBlock.OutputPorts("Output"), IOutputPort), CType(multiplexerBlock.InputPorts("Input1"), IInputPort))
            CreateLink(CType(divideBlock.OutputPorts("Output"), IOutputPort), CType(multiplexer0.InputPorts("Input1"), IInputPort))
            CreateLink(CType(constant5.OutputPorts("Output"), IOutputPort), CType(divideBlock.InputPorts("Input2"), IInputPort))
            CreateLink(CType(notBlock.OutputPorts("Output"), IOutputPort), CType(OutputPorts("Reverse"), IInputPort))
            CreateLink(CType(absoluteBlock.OutputPorts("Output"), IOutputPort), CType(equal1.InputPorts("Input1"), IInputPort))
            ' When the Equal result selects Off, the absolute deadband passes; when it selects On,
            ' the 0.01 constant passes, so abs(Deadband) matching constant4 is replaced by a small
            ' band.
            CreateLink(CType(absoluteBlock.OutputPorts("Output"), IOutputPort), CType(switchnumeric.InputPorts("Off"), IInputPort))
            CreateLink(CType(constant2.OutputPorts("Output"), IOutputPort), CType(switchnumeric.InputPorts("On"), IInputPort))
            CreateLink(CType(multiplexerBlock.OutputPorts("Output"), IOutputPort), CType(addBlock.InputPorts("Input2"), IInputPort))
            ' The same selector drives both multiplexers, so upper and lower offsets always change
            ' together.
            CreateLink(CType(constant0.OutputPorts("Output"), IOutputPort), CType(multiplexerBlock.InputPorts("Select"), IInputPort))
            CreateLink(CType(constant0.OutputPorts("Output"), IOutputPort), CType(multiplexer0.InputPorts("Select"), IInputPort))

            ' Centered example: select 1 picks Input1 on both, the halved deadband; with Setpoint
            ' 20 and Deadband 4 the thresholds are 22 and 18.
            CreateLink(CType(multiplexer0.OutputPorts("Output"), IOutputPort), CType(subtractBlock.InputPorts("Input2"), IInputPort))
            CreateLink(CType(constant.OutputPorts("Output"), IOutputPort), CType(multiplexerBlock.InputPorts("Input2"), IInputPort))
            CreateLink(CType(constant.OutputPorts("Output"), IOutputPort), CType(multiplexer0.InputPorts("Input0"), IInputPort))
            CreateLink(CType(equal1.OutputPorts("Output"), IOutputPort), CType(switchnumeric.InputPorts("Select"), IInputPort))
            CreateLink(CType(constant4.OutputPorts("Output"), IOutputPort), CType(equal1.InputPorts("Input2"), IInputPort))
            CreateLink(CType(switchnumeric.OutputPorts("Output"), IOutputPort), CType(outgoingTagBlock.InputPorts("Input"), IInputPort))
            ' Above (0) sends the whole deadband to the upper offset and the unnamed constant to
            ' the lower, so Setpoint 20 and Deadband 4 switch on at 24; Below (2) mirrors this,
            ' switching off at 16.
            CreateLink(CType(incomingTag0.OutputPorts("Output"), IOutputPort), CType(multiplexerBlock.InputPorts("Input0"), IInputPort))
            CreateLink(CType(incomingTag0.OutputPorts("Output"), IOutputPort), CType(multiplexer0.InputPorts("Input2"), IInputPort))
            ' The tagged deadband is divided by constant5 (2), so a deadband of 4 yields an offset
            ' of 2 for the centered case.
            CreateLink(CType(incomingTagBlock.OutputPorts("Output"), IOutputPort), CType(divideBlock.InputPorts("Input1"), IInputPort))
            ' Inside the composite an exported input acts as a source, hence the cast to
            ' IOutputPort, while exported outputs are cast to IInputPort as sinks.
            CreateLink(CType(InputPorts("Input"), IOutputPort), CType(hysteresisBlock.InputPorts("Input"), IInputPort))
            CreateLink(CType(InputPorts("Setpoint"), IOutputPort), CType(addBlock.InputPorts("Input1"), IInputPort))

            CreateLink(CType(InputPorts("Setpoint"), IOutputPort), CType(subtractBlock.InputPorts("Input1"), IInputPort))
            CreateLink(CType(InputPorts("Deadband"), IOutputPort), CType(absoluteBlock.InputPorts("Input"), IInputPort))

            hysteresisBlock.PageSize = New Size(1100, 850)
            hysteresisBlock.Bounds = New Rectangle(660, 12, 120, 72)
            addBlock.Bounds = New Rectangle(468, 72, 96, 60)
            subtractBlock.Bounds = New Rectangle(468, 156, 96, 60)
            divideBlock.Bounds = New Rectangle(168, 180, 96, 60)
            ' Divisor for the centered case, which splits the band evenly above and below the
            ' setpoint.
            constant5.SingleValue = 2.0!
            constant5.Bounds = New Rectangle(12, 216, 96, 12)
            notBlock.Bounds = New Rectangle(852, 60, 96, 48)
            absoluteBlock.Bounds = New Rectangle(168, 288, 96, 48)
            ' Substitute band used when the Switch takes its On branch.
            constant2.SingleValue = 0.01!
            constant2.Bounds = New Rectangle(612, 288, 96, 12)
            multiplexerBlock.Bounds = New Rectangle(336, 84, 96, 84)
            constant0.Bounds = New Rectangle(168, 144, 96, 12)
            ' Text metadata describing how the DeadBandType property maps onto this constant's
            ' Value.
            constant0.Description =
                "Prop:Name=DeadBandType;" & Environment.NewLine &
                "DefaultValue=Centered;" & Environment.NewLine &
                "Description=The type of deadband to use;" & Environment.NewLine &
                "Browsable=True;" & Environment.NewLine &
                "DataType=Enum:DeadBandTypeEnum (Above:0, Centered:1, Below:2);" & Environment.NewLine &
                "LinkType=Direct;" & Environment.NewLine &
                "TargetName=Value;"
            multiplexer0.Bounds = New Rectangle(336, 168, 96, 84)
            constant.Bounds = New Rectangle(168, 132, 96, 12)
            equal1.Bounds = New Rectangle(444, 288, 120, 60)
            constant4.Bounds = New Rectangle(276, 324, 96, 12)
            switchnumeric.Bounds = New Rectangle(756, 264, 96, 72)
            ' The outgoing tag and both incoming tags share the name "Deadband", so the
            ' conditioned value, not the raw input, reaches the divider and multiplexers.
            outgoingTagBlock.TagName = "Deadband"
            outgoingTagBlock.Bounds = New Rectangle(924, 288, 96, 12)
            incomingTag0.TagName = "Deadband"
            incomingTag0.Bounds = New Rectangle(168, 108, 96, 12)
            incomingTagBlock.TagName = "Deadband"
            incomingTagBlock.Bounds = New Rectangle(12, 204, 96, 12)
            ' A block takes part in the composite only after it is added to Shapes; these lines
            ' add all 18 inner blocks created above.
            Shapes.Add(hysteresisBlock)
            Shapes.Add(addBlock)
            Shapes.Add(subtractBlock)
            Shapes.Add(divideBlock)
            Shapes.Add(constant5)
            Shapes.Add(notBlock)
            Shapes.Add(absoluteBlock)
            Shapes.Add(constant2)
            Shapes.Add(multiplexerBlock)
            Shapes.Add(constant0)
            Shapes.Add(multiplexer0)
            Shapes.Add(constant)
            Shapes.Add(equal1)
            Shapes.Add(constant4)
            Shapes.Add(switchnumeric)
            Shapes.Add(outgoingTagBlock)
            Shapes.Add(incomingTag0)
            Shapes.Add(incomingTagBlock)
        End Sub

        Public Overrides Function Clone() As Shape

            ' The new instance builds its own inner network in its constructor, and
            ' CopyShapeProperties then transfers this block's shape properties onto it.
            Dim clonedBlock As New Thermostat

            CopyShapeProperties(clonedBlock)

            Return clonedBlock

        End Function

    End Class

End Namespace
