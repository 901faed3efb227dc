' Builds a rising-edge detector as a composite holding one inner SimpleCompositeBlock named Last
' Value. Inside it, the current input goes out on Next and is fed back into Input-1, and the
' output is Input AND NOT Input-1. The public constructor also gives the output a BooleanFormat,
' and Clone relies on that constructor to rebuild the network.
Imports System.Drawing

Imports RALNEZO.Shared.Configuration
Imports RALNEZO.Shared.CDA.Interfaces

Namespace Shapes.Blocks


    <Serializable(), ContextualHelp(115)> Public Class RisingEdge
        Inherits CompositeBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Rising Edge"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("RisingEdge")
        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

        ''' <summary>
        ''' OutputPorts(0) is the Output port, the only output CreateBlocks exports; only this
        ''' constructor sets its BooleanFormat.
        ''' </summary>
        Public Sub New()
            CreateBlocks()
            OutputPorts(0).Format = New BooleanFormat
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreateBlocks()
        End Sub

        ''' <summary>
        ''' The outer ports pass straight through to compo; all the logic lives inside it.
        ''' </summary>
        Private Sub CreateBlocks()
            Dim compo As New SimpleCompositeBlock
            CreateExportedInput("Input", PortType.Numeric, New System.Drawing.Point(50, 190), True)
            CreateExportedOutput("Output", PortType.Numeric, New System.Drawing.Point(410, 200), True)

            compo.CreateExportedInput("Input", PortType.Numeric, New System.Drawing.Point(30, 120))
            compo.CreateExportedInput("Input-1", PortType.Numeric, New System.Drawing.Point(190, 240))
            compo.CreateExportedOutput("Output", PortType.Numeric, New System.Drawing.Point(680, 130))
            compo.CreateExportedOutput("Next", PortType.Numeric, New System.Drawing.Point(140, 350))

            Block.CreateLink(InputPorts("Input"), compo.InputPorts("Input"))
            Block.CreateLink(compo.OutputPorts("Output"), OutputPorts("Output"))
            ' The loop from compo's Next output back to its Input-1 input carries the input value
            ' around for the next comparison.
            Block.CreateLink(compo.OutputPorts("Next"), compo.InputPorts("Input-1"))
            compo.Bounds = New Rectangle(200, 170, 100, 67)
            Shapes.Add(compo)

            Dim and1 As New [And]
            Dim not1 As New [Not]

            ' Inside compo, Input goes both to Next and to and1, and Input-1 is inverted before it
            ' reaches and1. Example: Input 1 with Input-1 0 gives Output 1; Input 1 with Input-1 1
            ' gives 0.
            Block.CreateLink(compo.InputPorts("Input"), compo.OutputPorts("Next"))
            Block.CreateLink(compo.InputPorts("Input"), and1.InputPorts("Input1"))
            Block.CreateLink(compo.InputPorts("Input-1"), not1.InputPorts("Input"))
            Block.CreateLink(and1.OutputPorts("Output"), compo.OutputPorts("Output"))
            Block.CreateLink(not1.OutputPorts("Output"), and1.InputPorts("Input2"))

            and1.Bounds = New Rectangle(460, 140, 100, 67)
            not1.Bounds = New Rectangle(280, 210, 100, 50)

            compo.Name = "Last Value"

            compo.Shapes.Add(and1)
            compo.Shapes.Add(not1)

        End Sub

        ''' <summary>
        ''' The new instance builds its own inner blocks in its constructor before
        ''' CopyShapeProperties is applied.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim cloned As New RisingEdge()
            CopyShapeProperties(cloned)
            Return cloned
        End Function

    End Class

End Namespace
