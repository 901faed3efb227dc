' Decodes one numeric EncodedColor into Red, Green, Blue and White outputs by wiring arithmetic,
' bitwise, switch and constant blocks into an internal graph. The input is offset by a constant
' and then compared against that same constant. The comparison result drives both switches and the
' Enabled input of a nested conditional block, so a single test picks the decoding path. On one
' path the offset value is read directly as a packed 0xRRGGBB integer, and White comes from a
' constant. On the other path the nested block splits the value into an even exponent code, sent
' to White, and a 24-bit fraction, sent on as the packed RGB. Both constructors call CreateBlocks,
' and Clone relies on the default constructor to rebuild the graph.
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
    <Serializable, ContextualHelp(2191)> _
    Public Class ColorDecoder
        Inherits CompositeBlock

        Public Overrides ReadOnly Property ProgrammaticName As String = "Color Decoder"

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("ColorBlock")
        End Function
        Public Overrides ReadOnly Property Category As BlockCategory = BlockCategory.General

        ''' <summary>
        ''' Builds the internal graph, then sets Width to 160; the deserialization constructor does
        ''' not set Width.
        ''' </summary>
        Public Sub New()
            MyBase.New
            CreateBlocks()
            Me.Width = 160
        End Sub

        ''' <summary>
        ''' Runs when a serialized ColorDecoder is restored: the base constructor restores its state
        ''' from info first, then CreateBlocks recreates the internal blocks, ports and links.
        ''' Unlike New(), it leaves Width at whatever the base produced.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreateBlocks()
        End Sub

        ''' <summary>
        ''' The exported ports of this block and of the nested block are created before any
        ''' CreateLink call, because the links look those ports up by name through InputPorts(...)
        ''' and OutputPorts(...).
        ''' </summary>
        Public Sub CreateBlocks()
            PageSize = New Size(1100, 850)

            'Create internal blocks
            Dim SWITCH_2 As SWITCH = New SWITCH
            Dim LessThan_3 As LessThan = New LessThan
            Dim Divide_4 As Divide = New Divide
            Dim InternalConstantNumeric_5 As InternalConstantNumeric = New InternalConstantNumeric
            ' This nested conditional block holds the float-unpacking graph built in the second
            ' half of this method.
            Dim RGBfto_RGB_W_1 As SimpleConditionalBlock = New SimpleConditionalBlock
            Dim InternalConstantNumeric_7 As InternalConstantNumeric = New InternalConstantNumeric
            Dim BitwiseAnd_8 As BitwiseAnd = New BitwiseAnd
            Dim InternalConstantNumeric_9 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Divide_10 As Divide = New Divide
            Dim BitwiseAnd_11 As BitwiseAnd = New BitwiseAnd
            Dim InternalConstantNumeric_12 As InternalConstantNumeric = New InternalConstantNumeric
            Dim InternalConstantNumeric_13 As InternalConstantNumeric = New InternalConstantNumeric
            Dim BitwiseAnd_14 As BitwiseAnd = New BitwiseAnd
            Dim InternalConstantNumeric_15 As InternalConstantNumeric = New InternalConstantNumeric
            Dim SWITCH_16 As SWITCH = New SWITCH
            Dim InternalConstantNumeric_17 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Add_18 As Add = New Add

            'Create Input and output Ports
            Me.CreateExportedInput("EncodedColor", PortType.Numeric, New Point(0, 300))

            Me.CreateExportedOutput("Red", PortType.Numeric, New Point(960, 168))
            Me.CreateExportedOutput("Green", PortType.Numeric, New Point(960, 240))
            Me.CreateExportedOutput("Blue", PortType.Numeric, New Point(960, 312))
            Me.CreateExportedOutput("White", PortType.Numeric, New Point(960, 384))

            ' The nested block's RGBWf input and its White and RGB outputs must exist before both
            ' the outer links and the nested block's own inner links refer to them.
            RGBfto_RGB_W_1.CreateExportedInput("RGBWf", PortType.Numeric, New Point(12, 72))
            RGBfto_RGB_W_1.CreateExportedOutput("White", PortType.Numeric, New Point(984, 72))
            RGBfto_RGB_W_1.CreateExportedOutput("RGB", PortType.Numeric, New Point(984, 240))

            'Set block bounds
            SWITCH_2.Bounds = New Rectangle(552, 24, 96, 72)
            LessThan_3.Bounds = New Rectangle(168, 48, 96, 60)
            Divide_4.Bounds = New Rectangle(684, 108, 96, 60)
            ' No SingleValue is assigned to this constant, so it keeps its class's initial value.
            ' That one value serves as the LessThan threshold and is also added twice to the
            ' input.
            InternalConstantNumeric_5.Bounds = New Rectangle(0, 276, 96, 12)
            RGBfto_RGB_W_1.Bounds = New Rectangle(360, 252, 144, 60)
            RGBfto_RGB_W_1.Name = "RGBf to RGB & W"
            ' 65536 = 2^16 shifts the red byte of a 0xRRGGBB value down to the low byte before the
            ' 255 mask is applied.
            InternalConstantNumeric_7.SingleValue = 65536
            InternalConstantNumeric_7.Bounds = New Rectangle(552, 144, 96, 12)
            BitwiseAnd_8.Bounds = New Rectangle(828, 144, 96, 60)
            InternalConstantNumeric_9.SingleValue = 255
            InternalConstantNumeric_9.Bounds = New Rectangle(684, 180, 96, 12)
            Divide_10.Bounds = New Rectangle(684, 216, 96, 60)
            BitwiseAnd_11.Bounds = New Rectangle(828, 216, 96, 60)
            ' 256 shifts the green byte down to the low byte; the 255 mask then removes the red
            ' byte above it.
            InternalConstantNumeric_12.SingleValue = 256
            InternalConstantNumeric_12.Bounds = New Rectangle(552, 252, 96, 12)
            InternalConstantNumeric_13.SingleValue = 255
            InternalConstantNumeric_13.Bounds = New Rectangle(684, 288, 96, 12)
            BitwiseAnd_14.Bounds = New Rectangle(828, 288, 96, 60)
            ' Blue is already the low byte, so it is only masked with 255 and never divided.
            InternalConstantNumeric_15.SingleValue = 255
            InternalConstantNumeric_15.Bounds = New Rectangle(684, 324, 96, 12)
            SWITCH_16.Bounds = New Rectangle(828, 360, 96, 72)
            ' No SingleValue is assigned to this constant either; it is what White reports when
            ' the direct path is selected.
            InternalConstantNumeric_17.Bounds = New Rectangle(720, 396, 96, 12)
            Add_18.Bounds = New Rectangle(180, 252, 96, 72)


            Me.Shapes.Add(SWITCH_2)
            Me.Shapes.Add(LessThan_3)
            Me.Shapes.Add(Divide_4)
            Me.Shapes.Add(InternalConstantNumeric_5)
            Me.Shapes.Add(RGBfto_RGB_W_1)
            Me.Shapes.Add(InternalConstantNumeric_7)
            Me.Shapes.Add(BitwiseAnd_8)
            Me.Shapes.Add(InternalConstantNumeric_9)
            Me.Shapes.Add(Divide_10)
            Me.Shapes.Add(BitwiseAnd_11)
            Me.Shapes.Add(InternalConstantNumeric_12)
            Me.Shapes.Add(InternalConstantNumeric_13)
            Me.Shapes.Add(BitwiseAnd_14)
            Me.Shapes.Add(InternalConstantNumeric_15)
            Me.Shapes.Add(SWITCH_16)
            Me.Shapes.Add(InternalConstantNumeric_17)
            Me.Shapes.Add(Add_18)

            'Create inter-links
            Block.CreateLink(SWITCH_2.OutputPorts("Output"), Divide_4.InputPorts("Input1"))
            Block.CreateLink(SWITCH_2.OutputPorts("Output"), Divide_10.InputPorts("Input1"))
            Block.CreateLink(SWITCH_2.OutputPorts("Output"), BitwiseAnd_14.InputPorts("Input1"))
            ' One comparison result selects both switches and enables the nested block, so RGB and
            ' White always come from the same path.
            Block.CreateLink(LessThan_3.OutputPorts("Output"), SWITCH_2.InputPorts("Select"))
            Block.CreateLink(LessThan_3.OutputPorts("Output"), SWITCH_16.InputPorts("Select"))
            Block.CreateLink(LessThan_3.OutputPorts("Output"), RGBfto_RGB_W_1.InputPorts("Enabled"))
            Block.CreateLink(Divide_4.OutputPorts("Output"), BitwiseAnd_8.InputPorts("Input1"))
            ' Add_18 computes EncodedColor plus twice this constant, and LessThan_3 tests whether
            ' that sum is below the constant.
            Block.CreateLink(InternalConstantNumeric_5.OutputPorts("Output"), LessThan_3.InputPorts("Input2"))
            Block.CreateLink(InternalConstantNumeric_5.OutputPorts("Output"), Add_18.InputPorts("Input2"))
            Block.CreateLink(InternalConstantNumeric_5.OutputPorts("Output"), Add_18.InputPorts("Input1"))
            ' When the switches are on, White and RGB come from the nested block. Otherwise White
            ' is constant 17 and RGB is Add_18's sum itself.
            Block.CreateLink(RGBfto_RGB_W_1.OutputPorts("White"), SWITCH_16.InputPorts("On"))
            Block.CreateLink(RGBfto_RGB_W_1.OutputPorts("RGB"), SWITCH_2.InputPorts("On"))
            Block.CreateLink(InternalConstantNumeric_7.OutputPorts("Output"), Divide_4.InputPorts("Input2"))
            Block.CreateLink(BitwiseAnd_8.OutputPorts("Output"), OutputPorts("Red"))
            Block.CreateLink(InternalConstantNumeric_9.OutputPorts("Output"), BitwiseAnd_8.InputPorts("Input2"))
            Block.CreateLink(Divide_10.OutputPorts("Output"), BitwiseAnd_11.InputPorts("Input1"))
            Block.CreateLink(BitwiseAnd_11.OutputPorts("Output"), OutputPorts("Green"))
            Block.CreateLink(InternalConstantNumeric_12.OutputPorts("Output"), Divide_10.InputPorts("Input2"))
            Block.CreateLink(InternalConstantNumeric_13.OutputPorts("Output"), BitwiseAnd_11.InputPorts("Input2"))
            Block.CreateLink(BitwiseAnd_14.OutputPorts("Output"), OutputPorts("Blue"))
            Block.CreateLink(InternalConstantNumeric_15.OutputPorts("Output"), BitwiseAnd_14.InputPorts("Input2"))
            Block.CreateLink(SWITCH_16.OutputPorts("Output"), OutputPorts("White"))
            Block.CreateLink(InternalConstantNumeric_17.OutputPorts("Output"), SWITCH_16.InputPorts("Off"))
            Block.CreateLink(Add_18.OutputPorts("Output"), RGBfto_RGB_W_1.InputPorts("RGBWf"))
            Block.CreateLink(Add_18.OutputPorts("Output"), SWITCH_2.InputPorts("Off"))
            Block.CreateLink(Add_18.OutputPorts("Output"), LessThan_3.InputPorts("Input1"))

            'Create external links
            Block.CreateLink(InputPorts("EncodedColor"), Add_18.InputPorts("Input3"))

            ' These are the nested graph's blocks. The input is negated before the natural log, so
            ' this path only yields a real result for negative values.
            Dim Multiply_19 As Multiply = New Multiply
            Dim NaturalLog_20 As NaturalLog = New NaturalLog
            Dim Multiply_21 As Multiply = New Multiply
            Dim Add_22 As Add = New Add
            Dim BitwiseAnd_23 As BitwiseAnd = New BitwiseAnd
            Dim InternalConstantNumeric_24 As InternalConstantNumeric = New InternalConstantNumeric
            Dim InternalConstantNumeric_25 As InternalConstantNumeric = New InternalConstantNumeric
            Dim InternalConstantNumeric_26 As InternalConstantNumeric = New InternalConstantNumeric
            Dim InternalConstantNumeric_27 As InternalConstantNumeric = New InternalConstantNumeric
            Dim InternalConstantNumeric_28 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Subtract_29 As Subtract = New Subtract
            Dim Multiply_30 As Multiply = New Multiply
            Dim BitwiseAnd_31 As BitwiseAnd = New BitwiseAnd
            Dim InternalConstantNumeric_32 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Divide_33 As Divide = New Divide
            Dim Power_34 As Power = New Power
            Dim Maximum_35 As Maximum = New Maximum
            Dim Subtract_36 As Subtract = New Subtract
            Dim InternalConstantNumeric_37 As InternalConstantNumeric = New InternalConstantNumeric
            Dim InternalConstantNumeric_38 As InternalConstantNumeric = New InternalConstantNumeric
            Dim InternalConstantNumeric_39 As InternalConstantNumeric = New InternalConstantNumeric
            Dim InternalConstantNumeric_40 As InternalConstantNumeric = New InternalConstantNumeric

            Multiply_19.Bounds = New Rectangle(240, 48, 96, 60)
            NaturalLog_20.Bounds = New Rectangle(372, 48, 96, 48)
            Multiply_21.Bounds = New Rectangle(504, 48, 96, 60)
            Add_22.Bounds = New Rectangle(636, 48, 96, 60)
            BitwiseAnd_23.Bounds = New Rectangle(768, 48, 96, 60)
            ' -1 negates the input so the logarithm receives a positive number. A zero or positive
            ' input has no real logarithm here.
            InternalConstantNumeric_24.SingleValue = -1
            InternalConstantNumeric_24.Bounds = New Rectangle(132, 84, 96, 12)
            ' 1.442695 is 1/ln 2, so ln(-x) × 1.442695 equals log2(-x).
            InternalConstantNumeric_25.SingleValue = 1.442695F
            InternalConstantNumeric_25.Bounds = New Rectangle(372, 108, 96, 12)
            ' 128 biases the exponent. The 254 mask then clears bit 0 and everything above bit 7,
            ' so White is even and at most 254.
            InternalConstantNumeric_26.SingleValue = 128
            InternalConstantNumeric_26.Bounds = New Rectangle(504, 120, 96, 12)
            InternalConstantNumeric_27.SingleValue = 254
            InternalConstantNumeric_27.Bounds = New Rectangle(636, 120, 96, 12)
            ' This -1 is the minuend of Subtract_29, so the fraction is computed as -1 - x /
            ' 2^(White - 128).
            InternalConstantNumeric_28.SingleValue = -1
            InternalConstantNumeric_28.Bounds = New Rectangle(480, 204, 96, 12)
            Subtract_29.Bounds = New Rectangle(612, 216, 96, 60)
            Multiply_30.Bounds = New Rectangle(744, 216, 96, 60)
            BitwiseAnd_31.Bounds = New Rectangle(876, 216, 96, 60)
            ' Power_34 raises this 2 to the power White - 128, undoing the bias to recover the
            ' scale the input is divided by.
            InternalConstantNumeric_32.SingleValue = 2
            InternalConstantNumeric_32.Bounds = New Rectangle(72, 228, 96, 12)
            Divide_33.Bounds = New Rectangle(480, 228, 96, 60)
            Power_34.Bounds = New Rectangle(204, 240, 108, 60)
            Maximum_35.Bounds = New Rectangle(348, 240, 96, 60)
            Subtract_36.Bounds = New Rectangle(72, 252, 96, 60)
            InternalConstantNumeric_37.SingleValue = 128
            InternalConstantNumeric_37.Bounds = New Rectangle(24, 288, 36, 12)
            ' 16777216 = 2^24 moves the fraction into 24 integer bits. 16777215 = 0xFFFFFF then
            ' keeps only those bits, so a fraction of exactly 1 becomes 0.
            InternalConstantNumeric_38.SingleValue = 16777216.0F
            InternalConstantNumeric_38.Bounds = New Rectangle(612, 288, 96, 12)
            InternalConstantNumeric_39.SingleValue = 16777215.0F
            InternalConstantNumeric_39.Bounds = New Rectangle(744, 288, 96, 12)
            ' 1.175494E-38 is the smallest normal Single. Maximum keeps the divisor at or above
            ' it, since White 0 would make 2^-128 fall below that range.
            InternalConstantNumeric_40.SingleValue = 1.175494E-38F
            InternalConstantNumeric_40.Bounds = New Rectangle(216, 312, 96, 12)


            RGBfto_RGB_W_1.Shapes.Add(Multiply_19)
            RGBfto_RGB_W_1.Shapes.Add(NaturalLog_20)
            RGBfto_RGB_W_1.Shapes.Add(Multiply_21)
            RGBfto_RGB_W_1.Shapes.Add(Add_22)
            RGBfto_RGB_W_1.Shapes.Add(BitwiseAnd_23)
            RGBfto_RGB_W_1.Shapes.Add(InternalConstantNumeric_24)
            RGBfto_RGB_W_1.Shapes.Add(InternalConstantNumeric_25)
            RGBfto_RGB_W_1.Shapes.Add(InternalConstantNumeric_26)
            RGBfto_RGB_W_1.Shapes.Add(InternalConstantNumeric_27)
            RGBfto_RGB_W_1.Shapes.Add(InternalConstantNumeric_28)
            RGBfto_RGB_W_1.Shapes.Add(Subtract_29)
            RGBfto_RGB_W_1.Shapes.Add(Multiply_30)
            RGBfto_RGB_W_1.Shapes.Add(BitwiseAnd_31)
            RGBfto_RGB_W_1.Shapes.Add(InternalConstantNumeric_32)
            RGBfto_RGB_W_1.Shapes.Add(Divide_33)
            RGBfto_RGB_W_1.Shapes.Add(Power_34)
            RGBfto_RGB_W_1.Shapes.Add(Maximum_35)
            RGBfto_RGB_W_1.Shapes.Add(Subtract_36)
            RGBfto_RGB_W_1.Shapes.Add(InternalConstantNumeric_37)
            RGBfto_RGB_W_1.Shapes.Add(InternalConstantNumeric_38)
            RGBfto_RGB_W_1.Shapes.Add(InternalConstantNumeric_39)
            RGBfto_RGB_W_1.Shapes.Add(InternalConstantNumeric_40)

            'Create inter-links
            Block.CreateLink(Multiply_19.OutputPorts("Output"), NaturalLog_20.InputPorts("Input"))
            Block.CreateLink(NaturalLog_20.OutputPorts("Output"), Multiply_21.InputPorts("Input1"))
            Block.CreateLink(Multiply_21.OutputPorts("Output"), Add_22.InputPorts("Input1"))
            Block.CreateLink(Add_22.OutputPorts("Output"), BitwiseAnd_23.InputPorts("Input1"))
            ' The masked exponent both leaves as White and, minus 128, becomes Power_34's
            ' exponent. The same rounded value therefore labels White and scales the fraction.
            Block.CreateLink(BitwiseAnd_23.OutputPorts("Output"), RGBfto_RGB_W_1.OutputPorts("White"))
            Block.CreateLink(BitwiseAnd_23.OutputPorts("Output"), Subtract_36.InputPorts("Input1"))
            Block.CreateLink(InternalConstantNumeric_24.OutputPorts("Output"), Multiply_19.InputPorts("Input2"))
            Block.CreateLink(InternalConstantNumeric_25.OutputPorts("Output"), Multiply_21.InputPorts("Input2"))
            Block.CreateLink(InternalConstantNumeric_26.OutputPorts("Output"), Add_22.InputPorts("Input2"))
            Block.CreateLink(InternalConstantNumeric_27.OutputPorts("Output"), BitwiseAnd_23.InputPorts("Input2"))
            Block.CreateLink(InternalConstantNumeric_28.OutputPorts("Output"), Subtract_29.InputPorts("Input1"))
            Block.CreateLink(Subtract_29.OutputPorts("Output"), Multiply_30.InputPorts("Input1"))
            Block.CreateLink(Multiply_30.OutputPorts("Output"), BitwiseAnd_31.InputPorts("Input1"))
            Block.CreateLink(BitwiseAnd_31.OutputPorts("Output"), RGBfto_RGB_W_1.OutputPorts("RGB"))
            Block.CreateLink(InternalConstantNumeric_32.OutputPorts("Output"), Power_34.InputPorts("Input"))
            ' Dividing the raw input by the recovered scale brings it near -1 to -4. Subtracting
            ' it from -1 leaves the positive fraction that is multiplied by 2^24.
            Block.CreateLink(Divide_33.OutputPorts("Output"), Subtract_29.InputPorts("Input2"))
            Block.CreateLink(Power_34.OutputPorts("Output"), Maximum_35.InputPorts("Input1"))
            Block.CreateLink(Maximum_35.OutputPorts("Output"), Divide_33.InputPorts("Input2"))
            Block.CreateLink(Subtract_36.OutputPorts("Output"), Power_34.InputPorts("Exponent"))
            Block.CreateLink(InternalConstantNumeric_37.OutputPorts("Output"), Subtract_36.InputPorts("Input2"))
            Block.CreateLink(InternalConstantNumeric_38.OutputPorts("Output"), Multiply_30.InputPorts("Input2"))
            Block.CreateLink(InternalConstantNumeric_39.OutputPorts("Output"), BitwiseAnd_31.InputPorts("Input2"))
            Block.CreateLink(InternalConstantNumeric_40.OutputPorts("Output"), Maximum_35.InputPorts("Input2"))


            'Create external links
            Block.CreateLink(RGBfto_RGB_W_1.InputPorts("RGBWf"), Multiply_19.InputPorts("Input1"))
            Block.CreateLink(RGBfto_RGB_W_1.InputPorts("RGBWf"), Divide_33.InputPorts("Input1"))
        End Sub

        ''' <summary>
        ''' The new instance gets its internal graph and Width 160 from the default constructor
        ''' before CopyShapeProperties transfers this shape's properties onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim s As New ColorDecoder
            CopyShapeProperties(s)
            Return s
        End Function
    End Class
End Namespace
