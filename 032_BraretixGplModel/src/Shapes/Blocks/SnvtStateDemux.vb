' Builds a fixed composite block that splits one numeric input, SNVT_state, into sixteen numeric
' outputs named Bit0 to Bit15. CreateBlocks wires sixteen identical chains: a BitwiseAnd combines
' the input with a mask constant, and a NotEqual compares that result with a second constant to
' drive one exported output. Both constructors call CreateBlocks, so the inner network is rebuilt
' by code whenever an instance is created or deserialized. Clone relies on the parameterless
' constructor for the same reason. The remaining members supply the block's name, icon and
' category.
Imports System.Drawing
Imports System.Runtime.Serialization
Imports RALNEZO.Network.Data

Namespace Shapes.Blocks
    ''' <summary>
    ''' Serializable works together with the protected SerializationInfo constructor below, which
    ''' the runtime serializer calls to rebuild an instance.
    ''' </summary>
    <Serializable()> _
    <SinglePlatformRequirement("Lon")> _
    <ContextualHelp(163)> _
    Public Class SnvtStateDemux
        Inherits CompositeBlock


        ''' <summary>
        ''' Returns a fixed name string that is the same for every instance of this block.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "SNVT_state Demux"
            End Get
        End Property

        ''' <summary>
        ''' Uses the shared "Conversion" image from Shape.GetBlockImage rather than an image
        ''' specific to this block.
        ''' </summary>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("Conversion")
        End Function

        ''' <summary>
        ''' Places the block in the SnvtConversion category, whatever its inner network contains.
        ''' </summary>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.SnvtConversion
            End Get
        End Property

        ''' <summary>
        ''' Creates a new SnvtStateDemux
        ''' </summary>
        Public Sub New()
            ' CreateBlocks creates the exported SNVT_state input and the Bit outputs as well as
            ' the inner shapes, so it runs before anything else touches the new block's ports.
            CreateBlocks()

            ' Only newly built instances get this width; the deserialization constructor does not
            ' assign Width.
            Width = 132
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' The base constructor restores the serialized state first; the inner network is built
            ' only after that step.
            MyBase.New(info, context)
            ' This constructor does not take the inner blocks from the stream, so CreateBlocks
            ' rebuilds them; without this call a deserialized block would lack the ports, links
            ' and constants that a new one has.
            CreateBlocks()
        End Sub

        ''' <summary>
        ''' Builds sixteen rows of four shapes each, 64 shapes in all: a mask constant, a
        ''' BitwiseAnd, a second constant and a NotEqual. It proceeds in a fixed order: declare the
        ''' shapes, create the exported ports, link everything, set bounds and mask values, then add
        ''' the shapes to Shapes. Each call creates a complete new set of shapes and links.
        ''' </summary>
        Public Sub CreateBlocks()
            ' These are locals only; after the method returns, the shapes are reachable only
            ' through the links and the Shapes collection.
            Dim bit0And As New BitwiseAnd()
            Dim bit0Mask As New InternalConstantNumeric()
            Dim bit0NotEqual As New NotEqual()
            ' None of the bitNZero constants is ever given a SingleValue, so each one outputs
            ' whatever an InternalConstantNumeric holds by default.
            Dim bit0Zero As New InternalConstantNumeric()
            Dim bit1And As New BitwiseAnd()
            Dim bit2And As New BitwiseAnd()
            Dim bit3And As New BitwiseAnd()
            Dim bit4And As New BitwiseAnd()
            Dim bit5And As New BitwiseAnd()
            Dim bit6And As New BitwiseAnd()
            Dim bit7And As New BitwiseAnd()
            Dim bit1NotEqual As New NotEqual()
            Dim bit1Zero As New InternalConstantNumeric()
            Dim bit2Zero As New InternalConstantNumeric()
            Dim bit2NotEqual As New NotEqual()
            Dim bit3NotEqual As New NotEqual()
            Dim bit4NotEqual As New NotEqual()
            Dim bit5NotEqual As New NotEqual()
            Dim bit6NotEqual As New NotEqual()
            Dim bit7NotEqual As New NotEqual()
            Dim bit3Zero As New InternalConstantNumeric()
            Dim bit4Zero As New InternalConstantNumeric()
            Dim bit5Zero As New InternalConstantNumeric()
            Dim bit6Zero As New InternalConstantNumeric()
            Dim bit7Zero As New InternalConstantNumeric()
            Dim bit1Mask As New InternalConstantNumeric()
            Dim bit2Mask As New InternalConstantNumeric()
            Dim bit3Mask As New InternalConstantNumeric()
            Dim bit4Mask As New InternalConstantNumeric()
            Dim bit5Mask As New InternalConstantNumeric()
            Dim bit6Mask As New InternalConstantNumeric()
            Dim bit7Mask As New InternalConstantNumeric()
            Dim bit8Zero As New InternalConstantNumeric()
            Dim bit8And As New BitwiseAnd()
            Dim bit8NotEqual As New NotEqual()
            Dim bit9And As New BitwiseAnd()
            Dim bit9Zero As New InternalConstantNumeric()
            Dim bit10And As New BitwiseAnd()
            Dim bit10Zero As New InternalConstantNumeric()
            Dim bit11And As New BitwiseAnd()
            Dim bit11Zero As New InternalConstantNumeric()
            Dim bit12And As New BitwiseAnd()
            Dim bit12Zero As New InternalConstantNumeric()
            Dim bit13And As New BitwiseAnd()
            Dim bit13Zero As New InternalConstantNumeric()
            Dim bit14And As New BitwiseAnd()
            Dim bit14Zero As New InternalConstantNumeric()
            Dim bit15And As New BitwiseAnd()
            Dim bit15Zero As New InternalConstantNumeric()
            Dim bit9NotEqual As New NotEqual()
            Dim bit10NotEqual As New NotEqual()
            Dim bit15NotEqual As New NotEqual()
            Dim bit14NotEqual As New NotEqual()
            Dim bit13NotEqual As New NotEqual()
            Dim bit12NotEqual As New NotEqual()
            Dim bit11NotEqual As New NotEqual()
            Dim bit8Mask As New InternalConstantNumeric()
            Dim bit9Mask As New InternalConstantNumeric()
            Dim bit10Mask As New InternalConstantNumeric()
            Dim bit11Mask As New InternalConstantNumeric()
            Dim bit12Mask As New InternalConstantNumeric()
            Dim bit13Mask As New InternalConstantNumeric()
            Dim bit14Mask As New InternalConstantNumeric()
            Dim bit15Mask As New InternalConstantNumeric()

            'External Ports
            CreateExportedInput("SNVT_state", PortType.Numeric, New Point(60, 108))
            ' The outputs form two columns, with Bit0–Bit7 at x 504 and Bit8–Bit15 at x 900, on
            ' rows 60 units apart starting at y 144. All ports must exist before the CreateLink
            ' calls below, which look them up by name through InputPorts and OutputPorts.
            CreateExportedOutput("Bit0", PortType.Numeric, New Point(504, 144))
            CreateExportedOutput("Bit1", PortType.Numeric, New Point(504, 204))
            CreateExportedOutput("Bit2", PortType.Numeric, New Point(504, 264))
            CreateExportedOutput("Bit3", PortType.Numeric, New Point(504, 324))
            CreateExportedOutput("Bit4", PortType.Numeric, New Point(504, 384))
            CreateExportedOutput("Bit5", PortType.Numeric, New Point(504, 444))
            CreateExportedOutput("Bit6", PortType.Numeric, New Point(504, 504))
            CreateExportedOutput("Bit7", PortType.Numeric, New Point(504, 564))
            CreateExportedOutput("Bit8", PortType.Numeric, New Point(900, 144))
            CreateExportedOutput("Bit9", PortType.Numeric, New Point(900, 204))
            CreateExportedOutput("Bit10", PortType.Numeric, New Point(900, 264))
            CreateExportedOutput("Bit11", PortType.Numeric, New Point(900, 324))
            CreateExportedOutput("Bit12", PortType.Numeric, New Point(900, 384))
            CreateExportedOutput("Bit13", PortType.Numeric, New Point(900, 444))
            CreateExportedOutput("Bit14", PortType.Numeric, New Point(900, 505))
            CreateExportedOutput("Bit15", PortType.Numeric, New Point(900, 564))

            ' The bit0 chain is complete after these four links: the And output feeds NotEqual
            ' Input1, the mask feeds And Input2, the zero constant feeds NotEqual Input2, and the
            ' NotEqual output drives exported Bit0. The And's Input1 is linked from SNVT_state
            ' further down.
            CreateLink(bit0And.OutputPorts("Output"), bit0NotEqual.InputPorts("Input1"))
            CreateLink(bit0Mask.OutputPorts("Output"), bit0And.InputPorts("Input2"))
            CreateLink(bit0NotEqual.OutputPorts("Output"), OutputPorts("Bit0"))
            CreateLink(bit0Zero.OutputPorts("Output"), bit0NotEqual.InputPorts("Input2"))
            ' From here on, links are grouped by kind rather than by bit. Every bit still ends up
            ' with the same four links as bit0 plus one from SNVT_state, so a change to one bit's
            ' wiring has to be found across several groups.
            CreateLink(bit1And.OutputPorts("Output"), bit1NotEqual.InputPorts("Input1"))
            CreateLink(bit2And.OutputPorts("Output"), bit2NotEqual.InputPorts("Input1"))
            CreateLink(bit3And.OutputPorts("Output"), bit3NotEqual.InputPorts("Input1"))
            CreateLink(bit4And.OutputPorts("Output"), bit4NotEqual.InputPorts("Input1"))
            CreateLink(bit5And.OutputPorts("Output"), bit5NotEqual.InputPorts("Input1"))
            CreateLink(bit6And.OutputPorts("Output"), bit6NotEqual.InputPorts("Input1"))
            CreateLink(bit7And.OutputPorts("Output"), bit7NotEqual.InputPorts("Input1"))
            CreateLink(bit1NotEqual.OutputPorts("Output"), OutputPorts("Bit1"))
            CreateLink(bit1Zero.OutputPorts("Output"), bit1NotEqual.InputPorts("Input2"))
            CreateLink(bit2Zero.OutputPorts("Output"), bit2NotEqual.InputPorts("Input2"))
            CreateLink(bit2NotEqual.OutputPorts("Output"), OutputPorts("Bit2"))
            CreateLink(bit3NotEqual.OutputPorts("Output"), OutputPorts("Bit3"))
            CreateLink(bit4NotEqual.OutputPorts("Output"), OutputPorts("Bit4"))
            CreateLink(bit5NotEqual.OutputPorts("Output"), OutputPorts("Bit5"))
            CreateLink(bit6NotEqual.OutputPorts("Output"), OutputPorts("Bit6"))
            CreateLink(bit7NotEqual.OutputPorts("Output"), OutputPorts("Bit7"))
            CreateLink(bit3Zero.OutputPorts("Output"), bit3NotEqual.InputPorts("Input2"))
            CreateLink(bit4Zero.OutputPorts("Output"), bit4NotEqual.InputPorts("Input2"))
            CreateLink(bit5Zero.OutputPorts("Output"), bit5NotEqual.InputPorts("Input2"))
            CreateLink(bit6Zero.OutputPorts("Output"), bit6NotEqual.InputPorts("Input2"))
            CreateLink(bit7Zero.OutputPorts("Output"), bit7NotEqual.InputPorts("Input2"))
            CreateLink(bit1Mask.OutputPorts("Output"), bit1And.InputPorts("Input2"))
            CreateLink(bit2Mask.OutputPorts("Output"), bit2And.InputPorts("Input2"))
            CreateLink(bit3Mask.OutputPorts("Output"), bit3And.InputPorts("Input2"))
            CreateLink(bit4Mask.OutputPorts("Output"), bit4And.InputPorts("Input2"))
            CreateLink(bit5Mask.OutputPorts("Output"), bit5And.InputPorts("Input2"))
            CreateLink(bit6Mask.OutputPorts("Output"), bit6And.InputPorts("Input2"))
            CreateLink(bit7Mask.OutputPorts("Output"), bit7And.InputPorts("Input2"))
            ' The links for bits 8 to 15 follow the same pattern as the first eight bits: And into
            ' NotEqual Input1, constant into NotEqual Input2, mask into And Input2, and NotEqual
            ' into the matching exported output.
            CreateLink(bit8Zero.OutputPorts("Output"), bit8NotEqual.InputPorts("Input2"))
            CreateLink(bit8And.OutputPorts("Output"), bit8NotEqual.InputPorts("Input1"))
            CreateLink(bit8NotEqual.OutputPorts("Output"), OutputPorts("Bit8"))
            CreateLink(bit9And.OutputPorts("Output"), bit9NotEqual.InputPorts("Input1"))
            CreateLink(bit9Zero.OutputPorts("Output"), bit9NotEqual.InputPorts("Input2"))
            CreateLink(bit10And.OutputPorts("Output"), bit10NotEqual.InputPorts("Input1"))
            CreateLink(bit10Zero.OutputPorts("Output"), bit10NotEqual.InputPorts("Input2"))
            CreateLink(bit11And.OutputPorts("Output"), bit11NotEqual.InputPorts("Input1"))
            CreateLink(bit11Zero.OutputPorts("Output"), bit11NotEqual.InputPorts("Input2"))
            CreateLink(bit12And.OutputPorts("Output"), bit12NotEqual.InputPorts("Input1"))
            CreateLink(bit12Zero.OutputPorts("Output"), bit12NotEqual.InputPorts("Input2"))
            CreateLink(bit13And.OutputPorts("Output"), bit13NotEqual.InputPorts("Input1"))
            CreateLink(bit13Zero.OutputPorts("Output"), bit13NotEqual.InputPorts("Input2"))
            CreateLink(bit14And.OutputPorts("Output"), bit14NotEqual.InputPorts("Input1"))
            CreateLink(bit14Zero.OutputPorts("Output"), bit14NotEqual.InputPorts("Input2"))
            CreateLink(bit15And.OutputPorts("Output"), bit15NotEqual.InputPorts("Input1"))
            CreateLink(bit15Zero.OutputPorts("Output"), bit15NotEqual.InputPorts("Input2"))
            CreateLink(bit9NotEqual.OutputPorts("Output"), OutputPorts("Bit9"))
            CreateLink(bit10NotEqual.OutputPorts("Output"), OutputPorts("Bit10"))
            CreateLink(bit15NotEqual.OutputPorts("Output"), OutputPorts("Bit15"))
            CreateLink(bit14NotEqual.OutputPorts("Output"), OutputPorts("Bit14"))
            CreateLink(bit13NotEqual.OutputPorts("Output"), OutputPorts("Bit13"))
            CreateLink(bit12NotEqual.OutputPorts("Output"), OutputPorts("Bit12"))
            CreateLink(bit11NotEqual.OutputPorts("Output"), OutputPorts("Bit11"))
            CreateLink(bit8Mask.OutputPorts("Output"), bit8And.InputPorts("Input2"))
            CreateLink(bit9Mask.OutputPorts("Output"), bit9And.InputPorts("Input2"))
            CreateLink(bit10Mask.OutputPorts("Output"), bit10And.InputPorts("Input2"))
            CreateLink(bit11Mask.OutputPorts("Output"), bit11And.InputPorts("Input2"))
            CreateLink(bit12Mask.OutputPorts("Output"), bit12And.InputPorts("Input2"))
            CreateLink(bit13Mask.OutputPorts("Output"), bit13And.InputPorts("Input2"))
            CreateLink(bit14Mask.OutputPorts("Output"), bit14And.InputPorts("Input2"))
            CreateLink(bit15Mask.OutputPorts("Output"), bit15And.InputPorts("Input2"))
            ' The single exported input fans out to Input1 of all sixteen BitwiseAnd blocks, so
            ' every output is computed from the same incoming value.
            CreateLink(InputPorts("SNVT_state"), bit0And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit1And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit2And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit3And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit4And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit5And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit6And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit7And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit8And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit9And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit10And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit11And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit12And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit13And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit14And.InputPorts("Input1"))
            CreateLink(InputPorts("SNVT_state"), bit15And.InputPorts("Input1"))

            'bit0
            bit0And.Bounds = New Rectangle(204, 120, 96, 61)
            ' Bit0 gets the largest mask, and each following mask is half the previous one, down
            ' to 0.01 for Bit15. For example, 327.68 × 100 = 32768 = 2^15, and 0.01 × 100 = 1 =
            ' 2^0, so the mask for BitN is 2^(15−N)/100. The bit numbering therefore runs opposite
            ' to mask size.
            bit0Mask.SingleValue = 327.68
            ' In the left half, masks sit at x 60, And blocks at x 204, zero constants at x 300
            ' and NotEqual blocks at x 360. Rows step down by 60 units from y 120 for bit0.
            bit0Mask.Bounds = New Rectangle(60, 156, 48, 12)
            ' Each NotEqual block sits to the right of its row's And block, level with it, which
            ' matches the left-to-right flow of the links.
            bit0NotEqual.Bounds = New Rectangle(360, 120, 96, 61)
            bit0Zero.Bounds = New Rectangle(300, 156, 48, 12)

            'bit1
            bit1And.Bounds = New Rectangle(204, 180, 96, 61)
            ' The And blocks for bits 2 to 7 continue the bit0/bit1 column at x 204, one row of 60
            ' units per bit.
            bit2And.Bounds = New Rectangle(204, 240, 96, 61)
            bit3And.Bounds = New Rectangle(204, 300, 96, 61)
            bit4And.Bounds = New Rectangle(204, 360, 96, 61)
            bit5And.Bounds = New Rectangle(204, 420, 96, 61)
            bit6And.Bounds = New Rectangle(204, 480, 96, 61)
            bit7And.Bounds = New Rectangle(204, 540, 96, 61)
            bit1NotEqual.Bounds = New Rectangle(360, 180, 96, 61)
            ' Each zero constant is placed 36 units below the top of its row, between the And and
            ' the NotEqual it feeds.
            bit1Zero.Bounds = New Rectangle(300, 216, 48, 12)
            bit2Zero.Bounds = New Rectangle(300, 276, 48, 12)
            bit2NotEqual.Bounds = New Rectangle(360, 240, 96, 61)
            bit3NotEqual.Bounds = New Rectangle(360, 300, 96, 61)
            bit4NotEqual.Bounds = New Rectangle(360, 360, 96, 61)
            bit5NotEqual.Bounds = New Rectangle(360, 420, 96, 61)
            bit6NotEqual.Bounds = New Rectangle(360, 480, 96, 61)
            bit7NotEqual.Bounds = New Rectangle(360, 540, 96, 61)
            bit3Zero.Bounds = New Rectangle(300, 336, 48, 12)
            bit4Zero.Bounds = New Rectangle(300, 396, 48, 12)
            bit5Zero.Bounds = New Rectangle(300, 456, 48, 12)
            bit6Zero.Bounds = New Rectangle(300, 516, 48, 12)
            bit7Zero.Bounds = New Rectangle(300, 576, 48, 12)

            ' The mask is 163.84 = 16384/100 = 2^14/100, half of bit0's mask, following the
            ' 2^(15−N)/100 rule.
            bit1Mask.SingleValue = 163.84
            bit1Mask.Bounds = New Rectangle(60, 216, 48, 12)
            bit2Mask.SingleValue = 81.92
            bit2Mask.Bounds = New Rectangle(60, 276, 48, 12)
            bit3Mask.SingleValue = 40.96
            bit3Mask.Bounds = New Rectangle(60, 336, 48, 12)
            ' Bit4's mask is 20.48: 2048/100 = 2^11/100, which matches 15−4 = 11.
            bit4Mask.SingleValue = 20.48
            bit4Mask.Bounds = New Rectangle(60, 396, 48, 12)
            bit5Mask.SingleValue = 10.24
            bit5Mask.Bounds = New Rectangle(60, 456, 48, 12)
            bit6Mask.SingleValue = 5.12
            bit6Mask.Bounds = New Rectangle(60, 516, 48, 12)
            bit7Mask.SingleValue = 2.56
            ' Masks stay in the left column at x 60, each on the same row as the zero constant of
            ' its bit.
            bit7Mask.Bounds = New Rectangle(60, 576, 48, 12)

            ' The right half repeats the left-half layout shifted across: zero constants at x 684,
            ' And blocks at x 588 and NotEqual blocks at x 744. Its rows start at y 96 and step by
            ' 60.
            bit8Zero.Bounds = New Rectangle(684, 132, 48, 12)
            bit8And.Bounds = New Rectangle(588, 96, 96, 61)
            bit8NotEqual.Bounds = New Rectangle(744, 96, 96, 61)
            bit9And.Bounds = New Rectangle(588, 156, 96, 61)
            bit9Zero.Bounds = New Rectangle(684, 192, 48, 12)
            bit10And.Bounds = New Rectangle(588, 216, 96, 61)
            bit10Zero.Bounds = New Rectangle(684, 252, 48, 12)
            bit11And.Bounds = New Rectangle(588, 276, 96, 61)
            bit11Zero.Bounds = New Rectangle(684, 312, 48, 12)
            bit12And.Bounds = New Rectangle(588, 336, 96, 61)
            bit12Zero.Bounds = New Rectangle(684, 372, 48, 12)
            bit13And.Bounds = New Rectangle(588, 396, 96, 61)
            bit13Zero.Bounds = New Rectangle(684, 432, 48, 12)
            bit14And.Bounds = New Rectangle(588, 456, 96, 61)
            bit14Zero.Bounds = New Rectangle(684, 492, 48, 12)
            bit15And.Bounds = New Rectangle(588, 516, 96, 61)
            bit15Zero.Bounds = New Rectangle(684, 552, 48, 12)
            bit9NotEqual.Bounds = New Rectangle(744, 156, 96, 61)
            bit10NotEqual.Bounds = New Rectangle(744, 216, 96, 61)
            bit15NotEqual.Bounds = New Rectangle(744, 516, 96, 61)
            bit14NotEqual.Bounds = New Rectangle(744, 456, 96, 61)
            bit13NotEqual.Bounds = New Rectangle(744, 396, 96, 61)
            bit12NotEqual.Bounds = New Rectangle(744, 336, 96, 61)
            bit11NotEqual.Bounds = New Rectangle(744, 276, 96, 61)

            ' The right half continues the halving: 1.28 = 128/100 = 2^7/100 for Bit8, which
            ' follows on from Bit7's 2.56.
            bit8Mask.SingleValue = 1.28
            ' Right-half masks sit at x 504, on the same rows as their zero constants.
            bit8Mask.Bounds = New Rectangle(504, 132, 48, 12)
            bit9Mask.SingleValue = 0.64
            bit9Mask.Bounds = New Rectangle(504, 192, 48, 12)
            bit10Mask.SingleValue = 0.32
            bit10Mask.Bounds = New Rectangle(504, 252, 48, 12)
            ' Bit11's mask is 0.16 = 16/100 = 2^4/100, which matches 15−11 = 4.
            bit11Mask.SingleValue = 0.16
            bit11Mask.Bounds = New Rectangle(504, 312, 48, 12)
            bit12Mask.SingleValue = 0.08
            bit12Mask.Bounds = New Rectangle(504, 372, 48, 12)
            bit13Mask.SingleValue = 0.04
            bit13Mask.Bounds = New Rectangle(504, 432, 48, 12)
            bit14Mask.SingleValue = 0.02
            bit14Mask.Bounds = New Rectangle(504, 492, 48, 12)
            ' 0.01 = 1/100 = 2^0/100 is the smallest mask, which places Bit15 at the low end of
            ' the sequence.
            bit15Mask.SingleValue = 0.01
            bit15Mask.Bounds = New Rectangle(504, 552, 48, 12)

            ' Adds all 64 inner shapes to the composite, each exactly once. The order of adds
            ' differs from the order of declaration, so a shape added to the wiring also has to be
            ' added here.
            Shapes.Add(bit0And)
            Shapes.Add(bit0Mask)
            Shapes.Add(bit0NotEqual)
            Shapes.Add(bit0Zero)
            'bit1
            Shapes.Add(bit1And)
            Shapes.Add(bit2And)
            Shapes.Add(bit3And)
            Shapes.Add(bit4And)
            Shapes.Add(bit5And)
            Shapes.Add(bit6And)
            Shapes.Add(bit7And)
            Shapes.Add(bit1NotEqual)
            Shapes.Add(bit1Zero)
            Shapes.Add(bit2Zero)
            Shapes.Add(bit2NotEqual)
            Shapes.Add(bit3NotEqual)
            Shapes.Add(bit4NotEqual)
            Shapes.Add(bit5NotEqual)
            Shapes.Add(bit6NotEqual)
            Shapes.Add(bit7NotEqual)
            Shapes.Add(bit3Zero)
            Shapes.Add(bit4Zero)
            Shapes.Add(bit5Zero)
            Shapes.Add(bit6Zero)
            Shapes.Add(bit7Zero)
            Shapes.Add(bit1Mask)
            Shapes.Add(bit2Mask)
            Shapes.Add(bit3Mask)
            Shapes.Add(bit4Mask)
            Shapes.Add(bit5Mask)
            Shapes.Add(bit6Mask)
            Shapes.Add(bit7Mask)
            ' The shapes for bits 8 to 15 are added below in an interleaved order, but each of
            ' their four shapes per bit appears once.
            Shapes.Add(bit8Zero)
            Shapes.Add(bit8And)
            Shapes.Add(bit8NotEqual)
            Shapes.Add(bit9And)
            Shapes.Add(bit9Zero)
            Shapes.Add(bit10And)
            Shapes.Add(bit10Zero)
            Shapes.Add(bit11And)
            Shapes.Add(bit11Zero)
            Shapes.Add(bit12And)
            Shapes.Add(bit12Zero)
            Shapes.Add(bit13And)
            Shapes.Add(bit13Zero)
            Shapes.Add(bit14And)
            Shapes.Add(bit14Zero)
            Shapes.Add(bit15And)
            Shapes.Add(bit15Zero)
            Shapes.Add(bit9NotEqual)
            Shapes.Add(bit10NotEqual)
            Shapes.Add(bit15NotEqual)
            Shapes.Add(bit14NotEqual)
            Shapes.Add(bit13NotEqual)
            Shapes.Add(bit12NotEqual)
            Shapes.Add(bit11NotEqual)
            ' The eight right-half masks are the last shapes added, which completes the 64.
            Shapes.Add(bit8Mask)
            Shapes.Add(bit9Mask)
            Shapes.Add(bit10Mask)
            Shapes.Add(bit11Mask)
            Shapes.Add(bit12Mask)
            Shapes.Add(bit13Mask)
            Shapes.Add(bit14Mask)
            Shapes.Add(bit15Mask)
        End Sub

        Public Overrides Function Clone() As Shape
            ' The clone comes from the parameterless constructor, so it gets its own freshly built
            ' inner network and a Width of 132. Its inner blocks are not copied from this
            ' instance.
            Dim cloned As New SnvtStateDemux()
            ' CopyShapeProperties is passed the new instance after construction, so whatever it
            ' applies is layered over the constructor's defaults.
            CopyShapeProperties(cloned)

            ' The return value is a separate SnvtStateDemux that shares no inner blocks with this
            ' instance.
            Return cloned
        End Function

    End Class
End Namespace
