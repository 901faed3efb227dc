' Builds a fixed internal network of numeric blocks that splits one SNVT_scene input into two
' outputs, Function and Scene_number. CreateBlocks creates the exported ports, wires the child
' blocks to them, sets constants and layout, and then adds the children to Shapes. Both
' constructors call it, so new, deserialized and cloned instances all get the same network.
' Function comes from the input shifted right by 8 bits, then either scaled by 100 or replaced by
' -1, depending on a comparison against 0.23. Scene_number is the input ANDed with 2.55 and then
' scaled by 100.
Imports System.Drawing

Namespace Shapes.Blocks
    ''' <summary>
    ''' Serializable goes with the protected SerializationInfo constructor below, which rebuilds the
    ''' child network after the base class has restored its state.
    ''' </summary>
    <System.Serializable> _
    <SinglePlatformRequirement("Lon")> _
    <ContextualHelp(161)> _
    Public Class SnvtSceneDemux
        Inherits CompositeBlock

        ''' <summary>
        ''' Fixed name reported for this block type; it does not depend on any instance state.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "SNVT_scene Demux"
            End Get
        End Property

        ''' <summary>
        ''' Reuses the shared Conversion image instead of an image specific to this block.
        ''' </summary>
        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("Conversion")
        End Function


        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.SnvtConversion
            End Get
        End Property



        ''' <summary>
        ''' Builds the child network first and then sets the width to 144; the deserialization
        ''' constructor does not set the width.
        ''' </summary>
        Public Sub New()
            CreateBlocks()
            Width = 144
        End Sub

        ''' <summary>
        ''' Runs base deserialization first and then CreateBlocks, so the child blocks and links are
        ''' created by CreateBlocks once the base state is restored.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreateBlocks()
        End Sub

        ''' <summary>
        ''' Each call creates twelve child blocks and fifteen links, and appends the children to
        ''' Shapes.
        ''' </summary>
        Public Sub CreateBlocks()
            Dim RightShift1 As Shapes.Blocks.RightShift
            RightShift1 = New Shapes.Blocks.RightShift
            Dim InternalConstantNumeric1 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric1 = New Shapes.Blocks.InternalConstantNumeric
            Dim Multiply1 As Shapes.Blocks.Multiply
            Multiply1 = New Shapes.Blocks.Multiply
            Dim InternalConstantNumeric2 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric2 = New Shapes.Blocks.InternalConstantNumeric
            Dim BitwiseAnd1 As Shapes.Blocks.BitwiseAnd
            BitwiseAnd1 = New Shapes.Blocks.BitwiseAnd
            Dim InternalConstantNumeric3 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric3 = New Shapes.Blocks.InternalConstantNumeric
            Dim Multiply2 As Shapes.Blocks.Multiply
            Multiply2 = New Shapes.Blocks.Multiply
            Dim InternalConstantNumeric4 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric4 = New Shapes.Blocks.InternalConstantNumeric
            Dim Switch1 As Shapes.Blocks.Switch
            Switch1 = New Shapes.Blocks.Switch
            Dim GreaterThan1 As Shapes.Blocks.GreaterThan
            GreaterThan1 = New Shapes.Blocks.GreaterThan
            Dim InternalConstantNumeric5 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric5 = New Shapes.Blocks.InternalConstantNumeric
            Dim InternalConstantNumeric6 As Shapes.Blocks.InternalConstantNumeric
            InternalConstantNumeric6 = New Shapes.Blocks.InternalConstantNumeric

            ' The links below look up these exported ports by name, so the ports are created
            ' before any link.
            Me.CreateExportedInput("SNVT_scene", PortType.Numeric, New Point(48, 132))
            Me.CreateExportedOutput("Function", PortType.Numeric, New Point(720, 216))
            Me.CreateExportedOutput("Scene_number", PortType.Numeric, New Point(624, 420))

            Block.CreateLink(RightShift1.OutputPorts("Output"), Multiply1.InputPorts("Input1"))
            ' The shifted value feeds both the scaling path and the comparison, so the 0.23
            ' threshold is tested on the value before the multiply by 100.
            Block.CreateLink(RightShift1.OutputPorts("Output"), GreaterThan1.InputPorts("Input1"))
            Block.CreateLink(InternalConstantNumeric1.OutputPorts("Output"), RightShift1.InputPorts("Bits"))
            ' For example, a shifted value of 0.5 puts 50 on Off, while GreaterThan compares that
            ' same 0.5 against 0.23 to drive Select.
            Block.CreateLink(Multiply1.OutputPorts("Output"), Switch1.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric2.OutputPorts("Output"), Multiply1.InputPorts("Input2"))
            Block.CreateLink(BitwiseAnd1.OutputPorts("Output"), Multiply2.InputPorts("Input1"))
            Block.CreateLink(InternalConstantNumeric3.OutputPorts("Output"), BitwiseAnd1.InputPorts("Input2"))
            Block.CreateLink(Multiply2.OutputPorts("Output"), Me.OutputPorts("Scene_number"))
            Block.CreateLink(InternalConstantNumeric4.OutputPorts("Output"), Multiply2.InputPorts("Input2"))
            ' Function carries whatever the Switch outputs: the scaled shift on Off or the
            ' constant -1 on On, as chosen by Select.
            Block.CreateLink(Switch1.OutputPorts("Output"), Me.OutputPorts("Function"))
            Block.CreateLink(GreaterThan1.OutputPorts("Output"), Switch1.InputPorts("Select"))
            Block.CreateLink(InternalConstantNumeric5.OutputPorts("Output"), GreaterThan1.InputPorts("Input2"))
            Block.CreateLink(InternalConstantNumeric6.OutputPorts("Output"), Switch1.InputPorts("On"))
            ' The single exported input fans out to both paths, so Function and Scene_number are
            ' always computed from the same input value.
            Block.CreateLink(Me.InputPorts("SNVT_scene"), RightShift1.InputPorts("Input"))
            Block.CreateLink(Me.InputPorts("SNVT_scene"), BitwiseAnd1.InputPorts("Input1"))

            RightShift1.Bounds = New Rectangle(252, 216, 96, 61)
            InternalConstantNumeric1.SingleValue = 8
            InternalConstantNumeric1.Bounds = New Rectangle(108, 276, 48, 12)
            Multiply1.Bounds = New Rectangle(408, 228, 96, 61)
            InternalConstantNumeric2.SingleValue = 100
            InternalConstantNumeric2.Bounds = New Rectangle(312, 324, 48, 12)
            BitwiseAnd1.Bounds = New Rectangle(168, 384, 96, 61)
            ' Convert.ToSingle turns the Double literal into a Single, matching the other
            ' SingleValue constants; this value is the second operand of BitwiseAnd1.
            InternalConstantNumeric3.SingleValue = Convert.ToSingle(2.55)
            InternalConstantNumeric3.Bounds = New Rectangle(72, 420, 48, 12)
            Multiply2.Bounds = New Rectangle(408, 396, 96, 61)
            InternalConstantNumeric4.SingleValue = 100
            InternalConstantNumeric4.Bounds = New Rectangle(300, 456, 48, 12)
            Switch1.Bounds = New Rectangle(564, 108, 96, 73)
            GreaterThan1.Bounds = New Rectangle(312, 108, 96, 61)
            InternalConstantNumeric5.SingleValue = Convert.ToSingle(0.23)
            InternalConstantNumeric5.Bounds = New Rectangle(228, 144, 48, 12)
            ' This -1 is what Function reports when Select picks the On input.
            InternalConstantNumeric6.SingleValue = -1
            InternalConstantNumeric6.Bounds = New Rectangle(420, 84, 48, 12)

            ' Children are added to Shapes only after their wiring, constants and bounds are set.
            Me.Shapes.Add(RightShift1)
            Me.Shapes.Add(InternalConstantNumeric1)
            Me.Shapes.Add(Multiply1)
            Me.Shapes.Add(InternalConstantNumeric2)
            Me.Shapes.Add(BitwiseAnd1)
            Me.Shapes.Add(InternalConstantNumeric3)
            Me.Shapes.Add(Multiply2)
            Me.Shapes.Add(InternalConstantNumeric4)
            Me.Shapes.Add(Switch1)
            Me.Shapes.Add(GreaterThan1)
            Me.Shapes.Add(InternalConstantNumeric5)
            Me.Shapes.Add(InternalConstantNumeric6)

        End Sub


        ''' <summary>
        ''' Clone goes through the default constructor, so the copy gets its own fresh child network
        ''' and width, and then CopyShapeProperties applies this instance's properties to it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim tmp As New SnvtSceneDemux
            CopyShapeProperties(tmp)
            Return tmp
        End Function

    End Class

End Namespace
