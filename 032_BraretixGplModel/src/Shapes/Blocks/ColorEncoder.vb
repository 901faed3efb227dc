' Packs four numeric channels into one numeric output by wiring a fixed network of arithmetic,
' bitwise and comparison blocks inside a composite block. CreateBlocks builds this network, and
' both constructors call it, so new, cloned and deserialized instances all get the same internal
' graph. Red, Green and Blue are each masked to 0–255 and combined as Red*65536 + Green*256 +
' Blue. White is also masked to 0–255 and decides the result. Below 2, the 24-bit RGB value is
' output. Otherwise a nested conditional block scales a value derived from RGB by a power of two
' chosen from White.
Imports System.Drawing
Imports Braretix.Gpl.Model.Ports
Imports Braretix.Gpl.Model.Shapes.Blocks.BasicMath
Imports Braretix.Gpl.Model.Shapes.Blocks.Comparison
Imports Braretix.Gpl.Model.Shapes.Blocks.InternalConstants
Imports Braretix.Gpl.Model.Shapes.Blocks.Logic
Imports Braretix.Gpl.Model.Shapes.Blocks.Selector
Imports Braretix.Gpl.Model.Shapes.Blocks.Shift

Namespace Shapes.Blocks
    <Serializable(), ContextualHelp(2190)>
    Public Class ColorEncoder
        Inherits CompositeBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' Fixed display name that does not depend on any port values.
                Return "Color Encoder"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            ' Reuses the image stored under the key ColorBlock instead of drawing one.
            Return Shape.GetBlockImage("ColorBlock")
        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

        ''' <summary>
        ''' Builds the internal network and then widens the block to 160; the deserialization
        ''' constructor does not set Width.
        ''' </summary>
        Public Sub New()
            CreateBlocks()
            Me.Width = 160
        End Sub

        ''' <summary>
        ''' The base deserialization runs first, and CreateBlocks then recreates the internal blocks
        ''' and links from this code.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreateBlocks()
        End Sub

        ''' <summary>
        ''' Each call creates fresh blocks and adds them to Shapes; each constructor calls it once.
        ''' </summary>
        Public Sub CreateBlocks()
            ' Sets the inner page size; the Points and Rectangles below, including negative Y
            ' values, only place ports and blocks on this page.
            PageSize = New Size(1100, 850)

            ' full color encoding part
            CreateExportedInput("Red", PortType.Numeric, New Point(0, 0))
            CreateExportedInput("Green", PortType.Numeric, New Point(0, 84))
            CreateExportedInput("Blue", PortType.Numeric, New Point(0, 192))
            CreateExportedInput("White", PortType.Numeric, New Point(0, 300))
            ' The only exported output, fed by the switch block's Output.
            CreateExportedOutput("EncodedColor", PortType.Numeric, New Point(924, 204))

            ' white encoding part
            Dim coloredEncoder As New SimpleConditionalBlock
            ' Nested conditional block with its own exported ports; its inner network is built at
            ' the end of this method, and its Enabled input is driven by the White >= 2 test.
            coloredEncoder.CreateExportedInput("RGB", PortType.Numeric, New Point(60, 48))
            coloredEncoder.CreateExportedInput("White", PortType.Numeric, New Point(60, 204))
            coloredEncoder.CreateExportedOutput("EncodedColor", PortType.Numeric, New Point(948, 48))


            Dim color2 As New Multiply
            Dim switchBlock As New [Switch]
            Dim internalConstant3 As New InternalConstantNumeric
            Dim addBlock As New Add
            Dim bitwiseAndBlock As New BitwiseAnd
            Dim multiplyBlock As New Multiply
            Dim internalConstant As New InternalConstantNumeric
            Dim internalConstant2 As New InternalConstantNumeric
            Dim greaterOrEqual3 As New GreaterOrEqual
            Dim internalConstant4 As New InternalConstantNumeric
            Dim add2 As New Add
            Dim internalConstant5 As New InternalConstantNumeric
            Dim add3 As New Add
            Dim add4 As New Add
            Dim add5 As New Add
            Dim bitwiseAnd2 As New BitwiseAnd
            Dim internalConstant6 As New InternalConstantNumeric
            Dim bitwiseAnd3 As New BitwiseAnd
            Dim bitwiseAnd4 As New BitwiseAnd
            Dim bitwiseAnd5 As New BitwiseAnd


            color2.Bounds = New Rectangle(420, -48, 96, 60)
            switchBlock.Bounds = New Rectangle(816, 180, 96, 72)
            ' Red multiplier: 65536 moves a 0–255 value into bits 16–23, so 1 becomes 65536.
            internalConstant3.SingleValue = 65536
            internalConstant3.Bounds = New Rectangle(276, 12, 96, 12)
            addBlock.Bounds = New Rectangle(552, 24, 96, 72)
            bitwiseAndBlock.Bounds = New Rectangle(684, 60, 96, 60)
            multiplyBlock.Bounds = New Rectangle(420, 36, 96, 60)
            ' The mask 16777215 covers bits 0–23 and is applied to the RGB sum before that sum
            ' reaches the switch's Off input.
            internalConstant.SingleValue = 16777215
            internalConstant.Bounds = New Rectangle(552, 96, 96, 12)
            ' Green multiplier: 256 moves a 0–255 value into bits 8–15, so 2 becomes 512.
            internalConstant2.SingleValue = 256
            internalConstant2.Bounds = New Rectangle(276, 96, 96, 12)

            coloredEncoder.Bounds = New Rectangle(684, 180, 96, 72)
            coloredEncoder.Name = "RGB & W to RGBW"

            greaterOrEqual3.Bounds = New Rectangle(420, 276, 96, 60)
            ' Threshold for White: the comparison is true for a masked White of 2 or more.
            internalConstant4.SingleValue = 2
            internalConstant4.Bounds = New Rectangle(276, 312, 96, 12)

            add2.Bounds = New Rectangle(132, 252, 96, 72)
            ' Zero feeds the two spare inputs of each three-input Add below, so each Add outputs
            ' just its channel, for example 0 + 0 + Red = Red.
            internalConstant5.SingleValue = 0
            internalConstant5.Bounds = New Rectangle(0, 156, 96, 12)
            add3.Bounds = New Rectangle(132, -48, 96, 72)
            add4.Bounds = New Rectangle(132, 36, 96, 72)
            add5.Bounds = New Rectangle(132, 144, 96, 72)
            bitwiseAnd2.Bounds = New Rectangle(276, -48, 96, 60)
            ' Channel mask 255 keeps the low 8 bits: a Red of 300 becomes 300 And 255 = 44, and
            ' 256 becomes 0.
            internalConstant6.SingleValue = 255
            internalConstant6.Bounds = New Rectangle(132, 120, 96, 12)
            bitwiseAnd3.Bounds = New Rectangle(276, 36, 96, 60)
            bitwiseAnd4.Bounds = New Rectangle(276, 144, 96, 60)
            bitwiseAnd5.Bounds = New Rectangle(276, 252, 96, 60)

            Me.Shapes.Add(color2)
            Me.Shapes.Add(switchBlock)
            Me.Shapes.Add(internalConstant3)
            Me.Shapes.Add(addBlock)
            Me.Shapes.Add(bitwiseAndBlock)
            Me.Shapes.Add(multiplyBlock)
            Me.Shapes.Add(internalConstant)
            Me.Shapes.Add(internalConstant2)
            Me.Shapes.Add(coloredEncoder)
            Me.Shapes.Add(greaterOrEqual3)
            Me.Shapes.Add(internalConstant4)
            Me.Shapes.Add(add2)
            Me.Shapes.Add(internalConstant5)
            Me.Shapes.Add(add3)
            Me.Shapes.Add(add4)
            Me.Shapes.Add(add5)
            Me.Shapes.Add(bitwiseAnd2)
            Me.Shapes.Add(internalConstant6)
            Me.Shapes.Add(bitwiseAnd3)
            Me.Shapes.Add(bitwiseAnd4)
            Me.Shapes.Add(bitwiseAnd5)



            ' The Red path ends here: (Red And 255) * 65536 becomes the first term of the RGB sum.
            CreateLink(color2.OutputPorts("Output"), addBlock.InputPorts("Input1"))
            CreateLink(switchBlock.OutputPorts("Output"), OutputPorts("EncodedColor"))
            CreateLink(internalConstant3.OutputPorts("Output"), color2.InputPorts("Input2"))
            CreateLink(addBlock.OutputPorts("Output"), bitwiseAndBlock.InputPorts("Input1"))
            ' The nested encoder receives the sum without the 24-bit mask. For example, R=1, G=2,
            ' B=3 gives 65536 + 512 + 3 = 66051.
            CreateLink(addBlock.OutputPorts("Output"), coloredEncoder.InputPorts("RGB"))
            ' Off branch: the masked RGB value is the result whenever the switch's Select input is
            ' false.
            CreateLink(bitwiseAndBlock.OutputPorts("Output"), switchBlock.InputPorts("Off"))
            CreateLink(multiplyBlock.OutputPorts("Output"), addBlock.InputPorts("Input2"))
            CreateLink(internalConstant.OutputPorts("Output"), bitwiseAndBlock.InputPorts("Input2"))
            CreateLink(internalConstant2.OutputPorts("Output"), multiplyBlock.InputPorts("Input2"))
            ' On branch: the nested encoder's result is the output when Select is true.
            CreateLink(coloredEncoder.OutputPorts("EncodedColor"), switchBlock.InputPorts("On"))
            ' One comparison feeds both the nested block's Enabled input and the switch's Select,
            ' so the nested block is enabled under the same condition that picks its result.
            CreateLink(greaterOrEqual3.OutputPorts("Output"), coloredEncoder.InputPorts("Enabled"))
            CreateLink(greaterOrEqual3.OutputPorts("Output"), switchBlock.InputPorts("Select"))
            CreateLink(internalConstant4.OutputPorts("Output"), greaterOrEqual3.InputPorts("Input2"))
            CreateLink(add2.OutputPorts("Output"), bitwiseAnd5.InputPorts("Input1"))
            CreateLink(internalConstant5.OutputPorts("Output"), add2.InputPorts("Input1"))
            CreateLink(internalConstant5.OutputPorts("Output"), add2.InputPorts("Input2"))
            CreateLink(internalConstant5.OutputPorts("Output"), add4.InputPorts("Input1"))
            CreateLink(internalConstant5.OutputPorts("Output"), add4.InputPorts("Input2"))
            CreateLink(internalConstant5.OutputPorts("Output"), add3.InputPorts("Input1"))
            CreateLink(internalConstant5.OutputPorts("Output"), add3.InputPorts("Input2"))
            CreateLink(internalConstant5.OutputPorts("Output"), add5.InputPorts("Input1"))
            CreateLink(internalConstant5.OutputPorts("Output"), add5.InputPorts("Input2"))
            CreateLink(add3.OutputPorts("Output"), bitwiseAnd2.InputPorts("Input1"))
            CreateLink(add4.OutputPorts("Output"), bitwiseAnd3.InputPorts("Input1"))
            CreateLink(add5.OutputPorts("Output"), bitwiseAnd4.InputPorts("Input1"))
            CreateLink(bitwiseAnd2.OutputPorts("Output"), color2.InputPorts("Input1"))
            CreateLink(internalConstant6.OutputPorts("Output"), bitwiseAnd3.InputPorts("Input2"))
            CreateLink(internalConstant6.OutputPorts("Output"), bitwiseAnd2.InputPorts("Input2"))
            CreateLink(internalConstant6.OutputPorts("Output"), bitwiseAnd4.InputPorts("Input2"))
            CreateLink(internalConstant6.OutputPorts("Output"), bitwiseAnd5.InputPorts("Input2"))
            ' The Green path is (Green And 255) * 256, and Blue enters the sum below as (Blue And
            ' 255) without a multiplier.
            CreateLink(bitwiseAnd3.OutputPorts("Output"), multiplyBlock.InputPorts("Input1"))
            CreateLink(bitwiseAnd4.OutputPorts("Output"), addBlock.InputPorts("Input3"))
            CreateLink(bitwiseAnd5.OutputPorts("Output"), coloredEncoder.InputPorts("White"))
            ' Selection examples: White 1 gives 1 < 2, so plain RGB is output; White 200 gives 200
            ' >= 2, so the nested result is output; White 256 masks to 0 and also gives plain RGB.
            CreateLink(bitwiseAnd5.OutputPorts("Output"), greaterOrEqual3.InputPorts("Input1"))
            ' Each exported channel enters through the third input of its pass-through Add.
            CreateLink(InputPorts("Red"), add3.InputPorts("Input3"))
            CreateLink(InputPorts("Green"), add4.InputPorts("Input3"))
            CreateLink(InputPorts("Blue"), add5.InputPorts("Input3"))
            CreateLink(InputPorts("White"), add2.InputPorts("Input3"))

            ' white encoding part - inside
            Dim bitwiseAnd6 As New BitwiseAnd
            Dim divideBlock As New Divide
            Dim subtractBlock As New Subtract
            Dim maximumBlock As New Maximum
            Dim multiply2 As New Multiply
            Dim internalConstant11 As New InternalConstantNumeric
            Dim internalConstant12 As New InternalConstantNumeric
            Dim internalConstant13 As New InternalConstantNumeric
            Dim internalConstant14 As New InternalConstantNumeric
            Dim powerBlock As New Power
            Dim internalConstant15 As New InternalConstantNumeric
            Dim bitwiseAnd7 As New BitwiseAnd
            Dim subtract2 As New Subtract
            Dim internalConstant16 As New InternalConstantNumeric
            Dim internalConstant17 As New InternalConstantNumeric

            bitwiseAnd6.Bounds = New Rectangle(288, 24, 96, 60)
            divideBlock.Bounds = New Rectangle(420, 24, 96, 60)
            subtractBlock.Bounds = New Rectangle(552, 24, 96, 60)
            maximumBlock.Bounds = New Rectangle(684, 24, 96, 60)
            multiply2.Bounds = New Rectangle(816, 24, 96, 60)
            ' 16777214 is the 24-bit mask without bit 0, so the lowest bit of the RGB value is
            ' cleared; for example, 66051 becomes 66050.
            internalConstant11.SingleValue = 16777214
            internalConstant11.Bounds = New Rectangle(180, 60, 96, 12)
            ' Divisor for the cleared RGB value; 1 is then subtracted from the quotient, and the
            ' result is compared with -2 by the Maximum block.
            internalConstant12.SingleValue = -16777216
            internalConstant12.Bounds = New Rectangle(288, 96, 96, 12)
            internalConstant13.SingleValue = 1
            internalConstant13.Bounds = New Rectangle(420, 96, 96, 12)
            internalConstant14.SingleValue = -2
            internalConstant14.Bounds = New Rectangle(552, 96, 96, 12)
            powerBlock.Bounds = New Rectangle(540, 132, 108, 60)
            ' Base 2 for the Power block; its exponent is (White And 254) - 128.
            internalConstant15.SingleValue = 2
            internalConstant15.Bounds = New Rectangle(408, 156, 96, 12)
            bitwiseAnd7.Bounds = New Rectangle(276, 180, 96, 60)
            subtract2.Bounds = New Rectangle(408, 180, 96, 60)
            ' 254 clears bit 0 of White, so White 201 becomes 200 and White 3 becomes 2.
            internalConstant16.SingleValue = 254
            internalConstant16.Bounds = New Rectangle(168, 216, 96, 12)
            ' Offset 128 is subtracted from the masked White, so White 200 gives exponent 72 and
            ' White 2 gives -126.
            internalConstant17.SingleValue = 128
            internalConstant17.Bounds = New Rectangle(276, 252, 96, 12)

            coloredEncoder.Shapes.Add(bitwiseAnd6)
            coloredEncoder.Shapes.Add(divideBlock)
            coloredEncoder.Shapes.Add(subtractBlock)
            coloredEncoder.Shapes.Add(maximumBlock)
            coloredEncoder.Shapes.Add(multiply2)
            coloredEncoder.Shapes.Add(internalConstant11)
            coloredEncoder.Shapes.Add(internalConstant12)
            coloredEncoder.Shapes.Add(internalConstant13)
            coloredEncoder.Shapes.Add(internalConstant14)
            coloredEncoder.Shapes.Add(powerBlock)
            coloredEncoder.Shapes.Add(internalConstant15)
            coloredEncoder.Shapes.Add(bitwiseAnd7)
            coloredEncoder.Shapes.Add(subtract2)
            coloredEncoder.Shapes.Add(internalConstant16)
            coloredEncoder.Shapes.Add(internalConstant17)

            ' The chain is (RGB And 16777214) / -16777216 - 1, then the Maximum block against -2,
            ' then a multiply by 2 ^ ((White And 254) - 128).
            CreateLink(bitwiseAnd6.OutputPorts("Output"), divideBlock.InputPorts("Input1"))
            CreateLink(divideBlock.OutputPorts("Output"), subtractBlock.InputPorts("Input1"))
            CreateLink(subtractBlock.OutputPorts("Output"), maximumBlock.InputPorts("Input1"))
            CreateLink(maximumBlock.OutputPorts("Output"), multiply2.InputPorts("Input1"))
            ' The product is the nested block's EncodedColor, which reaches the outer switch's On
            ' input.
            CreateLink(multiply2.OutputPorts("Output"), coloredEncoder.OutputPorts("EncodedColor"))
            CreateLink(internalConstant11.OutputPorts("Output"), bitwiseAnd6.InputPorts("Input2"))
            CreateLink(internalConstant12.OutputPorts("Output"), divideBlock.InputPorts("Input2"))
            CreateLink(internalConstant13.OutputPorts("Output"), subtractBlock.InputPorts("Input2"))
            CreateLink(internalConstant14.OutputPorts("Output"), maximumBlock.InputPorts("Input2"))
            CreateLink(powerBlock.OutputPorts("Output"), multiply2.InputPorts("Input2"))
            CreateLink(internalConstant15.OutputPorts("Output"), powerBlock.InputPorts("Input"))
            CreateLink(bitwiseAnd7.OutputPorts("Output"), subtract2.InputPorts("Input1"))
            CreateLink(subtract2.OutputPorts("Output"), powerBlock.InputPorts("Exponent"))
            CreateLink(internalConstant16.OutputPorts("Output"), bitwiseAnd7.InputPorts("Input2"))
            CreateLink(internalConstant17.OutputPorts("Output"), subtract2.InputPorts("Input2"))

            ' The nested block's exported inputs start the two chains: RGB feeds the division
            ' chain and White feeds the exponent chain.
            CreateLink(coloredEncoder.InputPorts("RGB"), bitwiseAnd6.InputPorts("Input1"))
            CreateLink(coloredEncoder.InputPorts("White"), bitwiseAnd7.InputPorts("Input1"))

        End Sub

        Public Overrides Function Clone() As Shape
            ' The clone is built with New, so its constructor creates its internal network before
            ' CopyShapeProperties runs.
            Dim result As New ColorEncoder
            CopyShapeProperties(result)

            Return result
        End Function

    End Class
End Namespace
