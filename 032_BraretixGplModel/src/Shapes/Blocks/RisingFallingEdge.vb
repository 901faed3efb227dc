' A composite block that builds its internal network in code. An inner SimpleCompositeBlock holds
' an Xor that compares the current input with the previous input, which is fed back through a Next
' output into LastIn. The Xor result becomes the block's output. Both constructors call
' CreateBlocks, and only the parameterless one gives the output a Boolean format.
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Shapes.Blocks.Logic
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks

    <Serializable()>
    <SinglePlatformRequirement("DEBUG")>
    Public Class RisingFallingEdge
        Inherits CompositeBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Rising & Falling Edge"
            End Get
        End Property

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

        Public Sub New()
            CreateBlocks()
            ' OutputPorts(0) exists only because CreateBlocks has already created the exported
            ' output.
            OutputPorts(0).Format = New BooleanFormat()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreateBlocks()
        End Sub

        ''' <summary>
        ''' Empty on purpose: this block has no editable properties.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
        End Sub

        Public Sub CreateBlocks()
            Me.PageSize = New Size(1100, 850)
            Dim edge As SimpleCompositeBlock = New SimpleCompositeBlock()
            ' Inputs

            ' ... Current input
            CreateExportedInput("Input", PortType.Numeric, New Point(60, 84))

            ' Outputs

            ' ... Output
            CreateExportedOutput("Output", PortType.Numeric, New Point(324, 84))

            ' Build internal block
            edge.CreateExportedInput("Input", PortType.Numeric, New Point(144, 216))

            ' ... Last input
            edge.CreateExportedInput("LastIn", PortType.Numeric, New Point(144, 228))

            edge.CreateExportedOutput("Output", PortType.Numeric, New Point(396, 180))

            ' Create next output
            edge.CreateExportedOutput("Next", PortType.Numeric, New Point(252, 264))

            ' The feedback link: the inner Next output returns to LastIn, so LastIn carries the
            ' earlier sample of Input.
            CreateLink(edge.OutputPorts("Next"), edge.InputPorts("LastIn"))
            CreateLink(edge.OutputPorts("Output"), OutputPorts("Output"))
            CreateLink(InputPorts("Input"), edge.InputPorts("Input"))

            edge.PageSize = New Size(1100, 850)
            edge.Bounds = New Rectangle(144, 60, 144, 60)
            Me.Shapes.Add(edge)

            Dim xorBlock As New [Xor]()
            ' Inside the inner block, Input feeds Xor Input1 and also Next, and LastIn feeds
            ' Input2. For example, previous 0 and current 1 give 1, and an unchanged input gives
            ' 0.
            CreateLink(xorBlock.OutputPorts("Output"), edge.OutputPorts("Output"))
            CreateLink(edge.InputPorts("Input"), xorBlock.InputPorts("Input1"))
            CreateLink(edge.InputPorts("Input"), edge.OutputPorts("Next"))
            CreateLink(edge.InputPorts("LastIn"), xorBlock.InputPorts("Input2"))
            xorBlock.Bounds = New Rectangle(252, 192, 96, 60)

            edge.Shapes.Add(xorBlock)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim copy As RisingFallingEdge = New RisingFallingEdge()
            CopyShapeProperties(copy)
            Return copy
        End Function

    End Class

End Namespace
