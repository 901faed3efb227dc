' Builds a composite block that turns sixteen numeric Bit inputs into one numeric output named
' SNVT_state. Each Bit input drives the Select of its own Switch, which passes either a fixed
' weight constant on its On input or a separate constant on its Off input. Eight switches feed
' BitwiseOr1; the other eight, plus BitwiseOr1's result, feed BitwiseOr2, which drives the
' exported output. The whole inner graph is made by CreateBlocks, which both constructors call,
' and Clone reaches it through the parameterless constructor. The three overridden properties and
' InternalGetImage return fixed values: a name, a category and an image key.
Imports System.Drawing

Namespace Shapes.Blocks
    ''' <summary>
    ''' The Serializable mark goes with the protected constructor below that takes SerializationInfo
    ''' and StreamingContext, the one used when a saved block is read back.
    ''' </summary>
    <System.Serializable> _
    <SinglePlatformRequirement("Lon")> _
    <ContextualHelp(164)> _
    Public Class SnvtStateMux
        Inherits CompositeBlock

        ''' <summary>
        ''' The name is a fixed string containing a space, the same for every instance, so it does
        ''' not follow the class name.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "SNVT_state Mux"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            ' The image is fetched by the key "Conversion", not by this block's own name.
            Return Shape.GetBlockImage("Conversion")
        End Function


        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                ' Every instance reports the same category, whatever its inputs or state.
                Return BlockCategory.SnvtConversion
            End Get
        End Property


        Public Sub New()
            ' CreateBlocks runs before Width is set, so by the time this constructor returns the
            ' fifty inner shapes and the seventeen exported ports are in place.
            CreateBlocks()
            ' New blocks get width 132. Clone picks this up as well, because it calls this
            ' constructor before copying any properties.
            Width = 132
        End Sub

        ''' <summary>
        ''' CreateBlocks runs here as well, so a loaded block gets the same sixteen-switch graph as
        ''' a new one. Width is set only by the parameterless constructor.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' The base reads its part of the state first. Only after that does CreateBlocks set
            ' the children, their links and the weight values.
            MyBase.New(info, context)
            CreateBlocks()
        End Sub

        ''' <summary>
        ''' Both constructors call this. The exported ports must exist before the links, because the
        ''' last links look them up through InputPorts and Me.OutputPorts by name. Switch and
        ''' constant numbers do not follow bit numbers or weights. Trace each chain through the
        ''' links before changing one.
        ''' </summary>
        Public Sub CreateBlocks()
            ' Each local is used only inside this method: it is linked, given a value and bounds,
            ' and finally handed to Me.Shapes. The declaration order matches the order of the Add
            ' calls at the end, not the bit order or the weight order.
            Dim Switch0 As Shapes.Blocks.Switch
            Switch0 = New Shapes.Blocks.Switch
            Dim InternalConstantNumeric0 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric0 = New Shapes.Blocks.InternalConstantNumeric
            Dim Switch1 As Shapes.Blocks.Switch
            Switch1 = New Shapes.Blocks.Switch
            Dim InternalConstantNumeric1 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric1 = New Shapes.Blocks.InternalConstantNumeric
            Dim Switch2 As Shapes.Blocks.Switch
            Switch2 = New Shapes.Blocks.Switch
            Dim Switch3 As Shapes.Blocks.Switch
            Switch3 = New Shapes.Blocks.Switch
            Dim InternalConstantNumeric2 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric2 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric3 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric3 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric4 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric4 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric5 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric5 = New Shapes.Blocks.InternalConstantNumeric
            Dim Switch4 As Shapes.Blocks.Switch
            Switch4 = New Shapes.Blocks.Switch
            Dim Switch5 As Shapes.Blocks.Switch
            Switch5 = New Shapes.Blocks.Switch
            Dim Switch6 As Shapes.Blocks.Switch
            Switch6 = New Shapes.Blocks.Switch
            Dim InternalConstantNumeric6 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric6 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric7 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric7 = New Shapes.Blocks.InternalConstantNumeric
            Dim Switch7 As Shapes.Blocks.Switch
            Switch7 = New Shapes.Blocks.Switch
            Dim InternalConstantNumeric8 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric8 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric9 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric9 = New Shapes.Blocks.InternalConstantNumeric
            Dim Switch8 As Shapes.Blocks.Switch
            Switch8 = New Shapes.Blocks.Switch
            Dim Switch9 As Shapes.Blocks.Switch
            Switch9 = New Shapes.Blocks.Switch
            Dim InternalConstantNumeric10 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric10 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric11 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric11 = New Shapes.Blocks.InternalConstantNumeric
            Dim Switch10 As Shapes.Blocks.Switch
            Switch10 = New Shapes.Blocks.Switch
            Dim Switch11 As Shapes.Blocks.Switch
            Switch11 = New Shapes.Blocks.Switch
            Dim Switch12 As Shapes.Blocks.Switch
            Switch12 = New Shapes.Blocks.Switch
            Dim Switch13 As Shapes.Blocks.Switch
            Switch13 = New Shapes.Blocks.Switch
            Dim Switch14 As Shapes.Blocks.Switch
            Switch14 = New Shapes.Blocks.Switch
            Dim InternalConstantNumeric12 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric12 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric13 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric13 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric14 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric14 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric15 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric15 = New Shapes.Blocks.InternalConstantNumeric
            Dim Switch15 As Shapes.Blocks.Switch
            Switch15 = New Shapes.Blocks.Switch
            Dim InternalConstantNumeric16 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric16 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric17 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric17 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric18 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric18 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric19 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric19 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric20 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric20 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric21 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric21 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric22 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric22 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric23 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric23 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric24 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric24 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric25 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric25 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric26 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric26 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric27 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric27 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric28 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric28 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric29 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric29 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric30 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric30 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric31 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric31 = New Shapes.Blocks.InternalConstantNumeric
            ' BitwiseOr1 takes eight inputs and BitwiseOr2 takes nine, the ninth being
            ' BitwiseOr1's result, so the two are wired differently and are not interchangeable.
            Dim BitwiseOr1 As Shapes.Blocks.BitwiseOr
            BitwiseOr1 = New Shapes.Blocks.BitwiseOr
            Dim BitwiseOr2 As Shapes.Blocks.BitwiseOr
            BitwiseOr2 = New Shapes.Blocks.BitwiseOr

            ' Each input point sits beside the switch it drives. Bit0 to Bit7 are in the column at
            ' x 468, running from bottom to top. Bit8 to Bit15 are in the column at x 84, in the
            ' same order.
            Me.CreateExportedInput("Bit0", PortType.Numeric, New Point(468, 612))
            Me.CreateExportedInput("Bit1", PortType.Numeric, New Point(468, 540))
            Me.CreateExportedInput("Bit2", PortType.Numeric, New Point(468, 468))
            Me.CreateExportedInput("Bit3", PortType.Numeric, New Point(468, 396))
            Me.CreateExportedInput("Bit4", PortType.Numeric, New Point(468, 324))
            Me.CreateExportedInput("Bit5", PortType.Numeric, New Point(468, 252))
            Me.CreateExportedInput("Bit6", PortType.Numeric, New Point(468, 180))
            Me.CreateExportedInput("Bit7", PortType.Numeric, New Point(468, 108))
            Me.CreateExportedInput("Bit8", PortType.Numeric, New Point(84, 612))
            Me.CreateExportedInput("Bit9", PortType.Numeric, New Point(84, 540))
            Me.CreateExportedInput("Bit10", PortType.Numeric, New Point(84, 468))
            Me.CreateExportedInput("Bit11", PortType.Numeric, New Point(84, 396))
            Me.CreateExportedInput("Bit12", PortType.Numeric, New Point(84, 324))
            Me.CreateExportedInput("Bit13", PortType.Numeric, New Point(84, 252))
            Me.CreateExportedInput("Bit14", PortType.Numeric, New Point(84, 180))
            Me.CreateExportedInput("Bit15", PortType.Numeric, New Point(84, 108))

            ' SNVT_state must match the Me.OutputPorts lookup in the final link below.
            Me.CreateExportedOutput("SNVT_state", PortType.Numeric, New Point(864, 204), True)

            ' BitwiseOr1 collects the eight low-weight switches, 0.01 to 1.28. Input1 is Bit15
            ' (Switch0) and Input8 is Bit8 (Switch6).
            Block.CreateLink(Switch0.OutputPorts("Output"), BitwiseOr1.InputPorts("Input1"))
            ' Switch0 pairs with InternalConstantNumeric0 (0.01). With Bit15 on, that weight
            ' reaches BitwiseOr1 on Input1.
            Block.CreateLink(InternalConstantNumeric0.OutputPorts("Output"), Switch0.InputPorts("On"))
            Block.CreateLink(Switch1.OutputPorts("Output"), BitwiseOr1.InputPorts("Input2"))
            Block.CreateLink(InternalConstantNumeric1.OutputPorts("Output"), Switch1.InputPorts("On"))
            Block.CreateLink(Switch2.OutputPorts("Output"), BitwiseOr1.InputPorts("Input3"))
            ' Across the BitwiseOr1 links, input n carries 0.01 × 2^(n−1): Input1 gets 0.01 from
            ' Switch0, Input4 gets 0.08 from Switch3, and Input8 gets 1.28 from Switch6.
            Block.CreateLink(Switch3.OutputPorts("Output"), BitwiseOr1.InputPorts("Input4"))
            Block.CreateLink(InternalConstantNumeric2.OutputPorts("Output"), Switch2.InputPorts("On"))
            ' InternalConstantNumeric2 (0.04) and InternalConstantNumeric3 (0.08) go to Switch2
            ' and Switch3, which sit on Input3 and Input4 and are selected by Bit13 and Bit12.
            Block.CreateLink(InternalConstantNumeric3.OutputPorts("Output"), Switch3.InputPorts("On"))
            ' Switch7, not Switch4, takes the 0.16 constant and sits on BitwiseOr1 Input5 for
            ' Bit11. The numbering of switches is out of step with the weights here.
            Block.CreateLink(InternalConstantNumeric4.OutputPorts("Output"), Switch7.InputPorts("On"))
            ' InternalConstantNumeric5 (0.32) goes to Switch4, which feeds Input6 and is selected
            ' by Bit10.
            Block.CreateLink(InternalConstantNumeric5.OutputPorts("Output"), Switch4.InputPorts("On"))
            Block.CreateLink(Switch4.OutputPorts("Output"), BitwiseOr1.InputPorts("Input6"))
            Block.CreateLink(Switch5.OutputPorts("Output"), BitwiseOr1.InputPorts("Input7"))
            Block.CreateLink(Switch6.OutputPorts("Output"), BitwiseOr1.InputPorts("Input8"))
            ' InternalConstantNumeric6 (0.64) and InternalConstantNumeric7 (1.28) go to Switch5
            ' and Switch6, on Input7 and Input8, for Bit9 and Bit8.
            Block.CreateLink(InternalConstantNumeric6.OutputPorts("Output"), Switch5.InputPorts("On"))
            Block.CreateLink(InternalConstantNumeric7.OutputPorts("Output"), Switch6.InputPorts("On"))
            ' Input5 is the last BitwiseOr1 input to get a source. Until this link, Switch7's
            ' output reaches no other block.
            Block.CreateLink(Switch7.OutputPorts("Output"), BitwiseOr1.InputPorts("Input5"))
            ' BitwiseOr2 collects the eight high-weight switches, 2.56 to 327.68. Input1 is Bit7
            ' (Switch10) and Input8 is Bit0 (Switch13).
            Block.CreateLink(InternalConstantNumeric8.OutputPorts("Output"), Switch10.InputPorts("On"))
            ' InternalConstantNumeric9 (5.12) drives Switch8, which lands on Input2 and is
            ' selected by Bit6.
            Block.CreateLink(InternalConstantNumeric9.OutputPorts("Output"), Switch8.InputPorts("On"))
            Block.CreateLink(Switch8.OutputPorts("Output"), BitwiseOr2.InputPorts("Input2"))
            ' Switch9 sits on Input4. Its On constant is InternalConstantNumeric11 (20.48), linked
            ' two lines down, and Bit4 selects it.
            Block.CreateLink(Switch9.OutputPorts("Output"), BitwiseOr2.InputPorts("Input4"))
            ' InternalConstantNumeric10 (10.24) goes to Switch15, the last-numbered switch, whose
            ' output reaches Input3 further down. Bit5 selects it.
            Block.CreateLink(InternalConstantNumeric10.OutputPorts("Output"), Switch15.InputPorts("On"))
            Block.CreateLink(InternalConstantNumeric11.OutputPorts("Output"), Switch9.InputPorts("On"))
            Block.CreateLink(Switch10.OutputPorts("Output"), BitwiseOr2.InputPorts("Input1"))
            ' BitwiseOr2 input numbers rise with weight, so input n carries 2.56 × 2^(n−1): Input5
            ' gets 40.96 via Switch14 (Bit3), Input6 gets 81.92 via Switch11 (Bit2), Input7 gets
            ' 163.84 via Switch12 (Bit1), and Input8 gets 327.68 via Switch13 (Bit0).
            Block.CreateLink(Switch11.OutputPorts("Output"), BitwiseOr2.InputPorts("Input6"))
            Block.CreateLink(Switch12.OutputPorts("Output"), BitwiseOr2.InputPorts("Input7"))
            Block.CreateLink(Switch13.OutputPorts("Output"), BitwiseOr2.InputPorts("Input8"))
            Block.CreateLink(Switch14.OutputPorts("Output"), BitwiseOr2.InputPorts("Input5"))
            Block.CreateLink(InternalConstantNumeric12.OutputPorts("Output"), Switch14.InputPorts("On"))
            Block.CreateLink(InternalConstantNumeric13.OutputPorts("Output"), Switch11.InputPorts("On"))
            Block.CreateLink(InternalConstantNumeric14.OutputPorts("Output"), Switch12.InputPorts("On"))
            ' InternalConstantNumeric15 carries 327.68, the heaviest weight, into Switch13, which
            ' Bit0 selects and which sits on Input8.
            Block.CreateLink(InternalConstantNumeric15.OutputPorts("Output"), Switch13.InputPorts("On"))
            Block.CreateLink(Switch15.OutputPorts("Output"), BitwiseOr2.InputPorts("Input3"))
            ' Each switch's Off input gets its own constant, InternalConstantNumeric16 to 31.
            ' Their SingleValue is never set here, so they keep the value they are created with.
            ' The OR equals the sum of the active weights only as long as those Off values
            ' contribute no bits.
            Block.CreateLink(InternalConstantNumeric16.OutputPorts("Output"), Switch0.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric17.OutputPorts("Output"), Switch1.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric18.OutputPorts("Output"), Switch2.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric19.OutputPorts("Output"), Switch3.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric20.OutputPorts("Output"), Switch7.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric21.OutputPorts("Output"), Switch4.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric22.OutputPorts("Output"), Switch5.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric23.OutputPorts("Output"), Switch6.InputPorts("Off"))
            ' From InternalConstantNumeric24 the numbering climbs the right column from the
            ' bottom: InternalConstantNumeric24 serves Switch13 (Bit0), and
            ' InternalConstantNumeric31 serves Switch10 (Bit7).
            Block.CreateLink(InternalConstantNumeric24.OutputPorts("Output"), Switch13.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric25.OutputPorts("Output"), Switch12.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric26.OutputPorts("Output"), Switch11.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric27.OutputPorts("Output"), Switch14.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric28.OutputPorts("Output"), Switch9.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric29.OutputPorts("Output"), Switch15.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric30.OutputPorts("Output"), Switch8.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric31.OutputPorts("Output"), Switch10.InputPorts("Off"))
            ' BitwiseOr1's result enters BitwiseOr2 on Input9, so SNVT_state is the OR of all
            ' sixteen switch outputs.
            Block.CreateLink(BitwiseOr1.OutputPorts("Output"), BitwiseOr2.InputPorts("Input9"))
            Block.CreateLink(BitwiseOr2.OutputPorts("Output"), Me.OutputPorts("SNVT_state"))
            ' Bit numbering runs opposite to the weights: Bit0 selects 327.68 and Bit15 selects
            ' 0.01. For example, with only Bit0 and Bit15 on, the output is 327.68 OR 0.01 =
            ' 327.69, which is 32769 / 100.
            Block.CreateLink(InputPorts("Bit0"), Switch13.InputPorts("Select"))
            ' With only Bit1 and Bit2 on, Switch12 and Switch11 pass 163.84 and 81.92 into
            ' BitwiseOr2 on Input7 and Input6, and every other switch passes its Off constant.
            Block.CreateLink(InputPorts("Bit1"), Switch12.InputPorts("Select"))
            Block.CreateLink(InputPorts("Bit2"), Switch11.InputPorts("Select"))
            Block.CreateLink(InputPorts("Bit3"), Switch14.InputPorts("Select"))
            Block.CreateLink(InputPorts("Bit4"), Switch9.InputPorts("Select"))
            Block.CreateLink(InputPorts("Bit5"), Switch15.InputPorts("Select"))
            Block.CreateLink(InputPorts("Bit6"), Switch8.InputPorts("Select"))
            Block.CreateLink(InputPorts("Bit7"), Switch10.InputPorts("Select"))
            ' Bit8 selects 1.28, the largest weight on the BitwiseOr1 side. With Bit7 and Bit8
            ' both on, 2.56 reaches BitwiseOr2 directly, while 1.28 arrives through Input9.
            Block.CreateLink(InputPorts("Bit8"), Switch6.InputPorts("Select"))
            Block.CreateLink(InputPorts("Bit9"), Switch5.InputPorts("Select"))
            Block.CreateLink(InputPorts("Bit10"), Switch4.InputPorts("Select"))
            Block.CreateLink(InputPorts("Bit11"), Switch7.InputPorts("Select"))
            Block.CreateLink(InputPorts("Bit12"), Switch3.InputPorts("Select"))
            Block.CreateLink(InputPorts("Bit13"), Switch2.InputPorts("Select"))
            Block.CreateLink(InputPorts("Bit14"), Switch1.InputPorts("Select"))
            Block.CreateLink(InputPorts("Bit15"), Switch0.InputPorts("Select"))

            ' Switches are 96 by 73 and stand 72 apart vertically, so neighbours overlap by one
            ' pixel. Each switch's On constant sits 24 below its top, its Off constant 36 below
            ' and its Bit input 48 below: Switch0 at y 60 has its constants at 84 and 96 and Bit15
            ' at 108.
            Switch0.Bounds = New Rectangle(144, 60, 96, 73)
            ' The On constants are 0.01 × 2^n, starting here with n = 0 for Bit15. Because every
            ' weight is a different single power of two, no two inputs overlap in the OR.
            InternalConstantNumeric0.SingleValue = Convert.ToSingle(0.01)
            InternalConstantNumeric0.Bounds = New Rectangle(84, 84, 48, 12)
            Switch1.Bounds = New Rectangle(144, 132, 96, 73)
            InternalConstantNumeric1.SingleValue = Convert.ToSingle(0.02)
            InternalConstantNumeric1.Bounds = New Rectangle(84, 156, 48, 12)
            Switch2.Bounds = New Rectangle(144, 204, 96, 73)
            Switch3.Bounds = New Rectangle(144, 276, 96, 73)
            InternalConstantNumeric2.SingleValue = Convert.ToSingle(0.04)
            InternalConstantNumeric2.Bounds = New Rectangle(84, 228, 48, 12)
            InternalConstantNumeric3.SingleValue = Convert.ToSingle(0.08)
            InternalConstantNumeric3.Bounds = New Rectangle(84, 300, 48, 12)
            ' The value 0.16 goes on InternalConstantNumeric4, which the link above routes to
            ' Switch7, not Switch4.
            InternalConstantNumeric4.SingleValue = Convert.ToSingle(0.16)
            InternalConstantNumeric4.Bounds = New Rectangle(84, 372, 48, 12)
            InternalConstantNumeric5.SingleValue = Convert.ToSingle(0.32)
            InternalConstantNumeric5.Bounds = New Rectangle(84, 444, 48, 12)
            Switch4.Bounds = New Rectangle(144, 420, 96, 73)
            Switch5.Bounds = New Rectangle(144, 492, 96, 73)
            Switch6.Bounds = New Rectangle(144, 564, 96, 73)
            InternalConstantNumeric6.SingleValue = Convert.ToSingle(0.64)
            InternalConstantNumeric6.Bounds = New Rectangle(84, 516, 48, 12)
            InternalConstantNumeric7.SingleValue = Convert.ToSingle(1.28)
            InternalConstantNumeric7.Bounds = New Rectangle(84, 588, 48, 12)
            ' Switch7 is placed at y 348, between Switch3 at 276 and Switch4 at 420. Its position
            ' follows its 0.16 weight and Bit11, not its number.
            Switch7.Bounds = New Rectangle(144, 348, 96, 73)
            ' 2.56 is the first weight on the BitwiseOr2 side, belonging to Bit7. From here each
            ' constant doubles, up to 327.68 for Bit0.
            InternalConstantNumeric8.SingleValue = Convert.ToSingle(2.56)
            ' Right-column constants sit at x 468, the same x as the Bit0 to Bit7 input points and
            ' 60 to the left of their switches at x 528. The left side uses x 84 and 144 in the
            ' same way.
            InternalConstantNumeric8.Bounds = New Rectangle(468, 84, 48, 12)
            InternalConstantNumeric9.SingleValue = Convert.ToSingle(5.12)
            InternalConstantNumeric9.Bounds = New Rectangle(468, 156, 48, 12)
            Switch8.Bounds = New Rectangle(528, 132, 96, 73)
            Switch9.Bounds = New Rectangle(528, 276, 96, 73)
            ' This 10.24 belongs to Switch15 through the link above. Switch15 is placed at y 204
            ' below, between Switch8 at 132 and Switch9 at 276.
            InternalConstantNumeric10.SingleValue = Convert.ToSingle(10.24)
            InternalConstantNumeric10.Bounds = New Rectangle(468, 228, 48, 12)
            InternalConstantNumeric11.SingleValue = Convert.ToSingle(20.48)
            InternalConstantNumeric11.Bounds = New Rectangle(468, 300, 48, 12)
            Switch10.Bounds = New Rectangle(528, 60, 96, 73)
            Switch11.Bounds = New Rectangle(528, 420, 96, 73)
            Switch12.Bounds = New Rectangle(528, 492, 96, 73)
            Switch13.Bounds = New Rectangle(528, 564, 96, 73)
            ' Switch14 (40.96, Bit3) takes y 348, the same row as Switch7 on the left. This keeps
            ' the right column ordered by weight, from 2.56 at the top to 327.68 at the bottom.
            Switch14.Bounds = New Rectangle(528, 348, 96, 73)
            ' Through the links above, InternalConstantNumeric12 (40.96) serves Switch14 and Bit3,
            ' InternalConstantNumeric13 (81.92) serves Switch11 and Bit2, and
            ' InternalConstantNumeric14 (163.84) serves Switch12 and Bit1.
            InternalConstantNumeric12.SingleValue = Convert.ToSingle(40.96)
            InternalConstantNumeric12.Bounds = New Rectangle(468, 372, 48, 12)
            InternalConstantNumeric13.SingleValue = Convert.ToSingle(81.92)
            InternalConstantNumeric13.Bounds = New Rectangle(468, 444, 48, 12)
            InternalConstantNumeric14.SingleValue = Convert.ToSingle(163.84)
            InternalConstantNumeric14.Bounds = New Rectangle(468, 516, 48, 12)
            ' 327.68 = 32768 / 100 is the highest of the sixteen weights. Changing any weight so
            ' it is no longer a distinct power of two over 100 lets two inputs share a bit.
            InternalConstantNumeric15.SingleValue = Convert.ToSingle(327.68)
            InternalConstantNumeric15.Bounds = New Rectangle(468, 588, 48, 12)
            Switch15.Bounds = New Rectangle(528, 204, 96, 73)
            ' The Off constants only get positions. Their values stay as created, which the
            ' one-bit-per-input rule relies on.
            InternalConstantNumeric16.Bounds = New Rectangle(84, 96, 48, 12)
            InternalConstantNumeric17.Bounds = New Rectangle(84, 168, 48, 12)
            InternalConstantNumeric18.Bounds = New Rectangle(84, 240, 48, 12)
            InternalConstantNumeric19.Bounds = New Rectangle(84, 312, 48, 12)
            InternalConstantNumeric20.Bounds = New Rectangle(84, 384, 48, 12)
            InternalConstantNumeric21.Bounds = New Rectangle(84, 456, 48, 12)
            InternalConstantNumeric22.Bounds = New Rectangle(84, 528, 48, 12)
            InternalConstantNumeric23.Bounds = New Rectangle(84, 600, 48, 12)
            ' InternalConstantNumeric24 at y 600 lies just under InternalConstantNumeric15 at 588,
            ' the pair for Switch13. The right column's Off constants are numbered from the bottom
            ' up, so InternalConstantNumeric31 at y 96 sits beside InternalConstantNumeric8.
            InternalConstantNumeric24.Bounds = New Rectangle(468, 600, 48, 12)
            InternalConstantNumeric25.Bounds = New Rectangle(468, 528, 48, 12)
            InternalConstantNumeric26.Bounds = New Rectangle(468, 456, 48, 12)
            InternalConstantNumeric27.Bounds = New Rectangle(468, 384, 48, 12)
            InternalConstantNumeric28.Bounds = New Rectangle(468, 312, 48, 12)
            InternalConstantNumeric29.Bounds = New Rectangle(468, 240, 48, 12)
            InternalConstantNumeric30.Bounds = New Rectangle(468, 168, 48, 12)
            InternalConstantNumeric31.Bounds = New Rectangle(468, 96, 48, 12)
            ' BitwiseOr1 sits at x 324, between the left switches, which end at x 240, and the
            ' right column's constants at 468. BitwiseOr2 at x 720 lies right of the switches
            ' ending at 624 and is 12 pixels taller than BitwiseOr1. The SNVT_state point at (864,
            ' 204) lies to its right, within its vertical span.
            BitwiseOr1.Bounds = New Rectangle(324, 192, 96, 133)
            BitwiseOr2.Bounds = New Rectangle(720, 180, 96, 145)

            ' All fifty children (16 switches, 32 constants and the two ORs) are added only after
            ' their links, values and bounds are set. The Add order follows the declarations, not
            ' the wiring.
            Me.Shapes.Add(Switch0)
            Me.Shapes.Add(InternalConstantNumeric0)
            Me.Shapes.Add(Switch1)
            Me.Shapes.Add(InternalConstantNumeric1)
            Me.Shapes.Add(Switch2)
            Me.Shapes.Add(Switch3)
            Me.Shapes.Add(InternalConstantNumeric2)
            Me.Shapes.Add(InternalConstantNumeric3)
            Me.Shapes.Add(InternalConstantNumeric4)
            Me.Shapes.Add(InternalConstantNumeric5)
            Me.Shapes.Add(Switch4)
            Me.Shapes.Add(Switch5)
            Me.Shapes.Add(Switch6)
            Me.Shapes.Add(InternalConstantNumeric6)
            Me.Shapes.Add(InternalConstantNumeric7)
            Me.Shapes.Add(Switch7)
            Me.Shapes.Add(InternalConstantNumeric8)
            Me.Shapes.Add(InternalConstantNumeric9)
            Me.Shapes.Add(Switch8)
            Me.Shapes.Add(Switch9)
            Me.Shapes.Add(InternalConstantNumeric10)
            Me.Shapes.Add(InternalConstantNumeric11)
            Me.Shapes.Add(Switch10)
            Me.Shapes.Add(Switch11)
            Me.Shapes.Add(Switch12)
            Me.Shapes.Add(Switch13)
            Me.Shapes.Add(Switch14)
            Me.Shapes.Add(InternalConstantNumeric12)
            Me.Shapes.Add(InternalConstantNumeric13)
            Me.Shapes.Add(InternalConstantNumeric14)
            Me.Shapes.Add(InternalConstantNumeric15)
            Me.Shapes.Add(Switch15)
            Me.Shapes.Add(InternalConstantNumeric16)
            Me.Shapes.Add(InternalConstantNumeric17)
            Me.Shapes.Add(InternalConstantNumeric18)
            Me.Shapes.Add(InternalConstantNumeric19)
            Me.Shapes.Add(InternalConstantNumeric20)
            Me.Shapes.Add(InternalConstantNumeric21)
            Me.Shapes.Add(InternalConstantNumeric22)
            Me.Shapes.Add(InternalConstantNumeric23)
            Me.Shapes.Add(InternalConstantNumeric24)
            Me.Shapes.Add(InternalConstantNumeric25)
            Me.Shapes.Add(InternalConstantNumeric26)
            Me.Shapes.Add(InternalConstantNumeric27)
            Me.Shapes.Add(InternalConstantNumeric28)
            Me.Shapes.Add(InternalConstantNumeric29)
            Me.Shapes.Add(InternalConstantNumeric30)
            Me.Shapes.Add(InternalConstantNumeric31)
            Me.Shapes.Add(BitwiseOr1)
            Me.Shapes.Add(BitwiseOr2)
        End Sub


        ''' <summary>
        ''' The new instance builds its sixteen-switch graph in its own constructor.
        ''' CopyShapeProperties then copies this shape's properties onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            ' Using New here runs the parameterless constructor, so the copy starts with width 132
            ' and the fixed weights before any of this shape's properties are copied over.
            Dim tmp As New SnvtStateMux
            CopyShapeProperties(tmp)
            Return tmp
        End Function

    End Class

End Namespace
