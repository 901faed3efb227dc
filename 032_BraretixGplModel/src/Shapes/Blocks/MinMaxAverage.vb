' Composite math block that contains a Maximum, a Minimum and an Average block and exposes them
' through ten exported inputs and three exported outputs. Each exported input InputN fans out to
' the input of the same name on all three inner blocks. Each inner block's Output drives the
' exported output named after it. Both constructors call CreateBlocks, so deserialization also
' rebuilds the inner graph. Ports are linked by name, so the names used here must match the ones
' the inner blocks create.
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
<Serializable()>
<ContextualHelp(HelpId.MINMAXAVERAGE)>
Public Class MinMaxAverage
    Inherits CompositeBlock

    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            Return "Min/Max/Average"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return GetBlockImage("MinMaxAverage")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
        Get
            Return BlockCategory.Math
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        CreateBlocks()

        ' Only the public constructor sets Width. The deserializing constructor leaves whatever
        ' width the base constructor produced.
        Width = 120
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        CreateBlocks()
    End Sub


    ''' <summary>
    ''' Creates the shapes in the minmaxaverage container
    ''' </summary>
    Public Sub CreateBlocks()
        Dim max As New Maximum()
        Dim min As New Minimum()
        Dim average As New Average()

        ' Exported inputs sit at x=120 and are spaced 24 apart, from y=288 for Input1 to
        ' 288+9*24=504 for Input10. Input3 to Input10 are hidden, which matches the inner blocks
        ' that also hide their Input3 to Input10, so the block starts with two visible inputs.
        CreateExportedInput("Input1", PortType.Numeric, New Point(120, 288))
        CreateExportedInput("Input2", PortType.Numeric, New Point(120, 312))
        CreateExportedInput("Input3", PortType.Numeric, New Point(120, 336)).Visible = False
        CreateExportedInput("Input4", PortType.Numeric, New Point(120, 360)).Visible = False
        CreateExportedInput("Input5", PortType.Numeric, New Point(120, 384)).Visible = False
        CreateExportedInput("Input6", PortType.Numeric, New Point(120, 408)).Visible = False
        CreateExportedInput("Input7", PortType.Numeric, New Point(120, 432)).Visible = False
        CreateExportedInput("Input8", PortType.Numeric, New Point(120, 456)).Visible = False
        CreateExportedInput("Input9", PortType.Numeric, New Point(120, 480)).Visible = False
        CreateExportedInput("Input10", PortType.Numeric, New Point(120, 504)).Visible = False

        ' Each output sits 24 below the top of its inner block: Minimum at 132+24=156, Maximum at
        ' 312+24=336 and Average at 492+24=516. This keeps the top-to-bottom order of the outputs
        ' the same as that of the blocks.
        CreateExportedOutput("Minimum", PortType.Numeric, New Point(660, 156))
        CreateExportedOutput("Maximum", PortType.Numeric, New Point(660, 336))
        CreateExportedOutput("Average", PortType.Numeric, New Point(660, 516))

        ' Output links run from the inner block's Output to the exported output. The input links
        ' below run the other way, from the exported input to the inner input.
        Block.CreateLink(max.OutputPorts("Output"), OutputPorts("Maximum"))
        Block.CreateLink(min.OutputPorts("Output"), OutputPorts("Minimum"))
        Block.CreateLink(average.OutputPorts("Output"), OutputPorts("Average"))

        ' The same exported input is linked to three inner inputs, so every input value reaches
        ' the minimum, the maximum and the average alike.
        Block.CreateLink(InputPorts("Input1"), min.InputPorts("Input1"))
        Block.CreateLink(InputPorts("Input1"), max.InputPorts("Input1"))
        Block.CreateLink(InputPorts("Input1"), average.InputPorts("Input1"))

        Block.CreateLink(InputPorts("Input2"), min.InputPorts("Input2"))
        Block.CreateLink(InputPorts("Input2"), max.InputPorts("Input2"))
        Block.CreateLink(InputPorts("Input2"), average.InputPorts("Input2"))

        Block.CreateLink(InputPorts("Input3"), min.InputPorts("Input3"))
        Block.CreateLink(InputPorts("Input3"), max.InputPorts("Input3"))
        Block.CreateLink(InputPorts("Input3"), average.InputPorts("Input3"))

        Block.CreateLink(InputPorts("Input4"), min.InputPorts("Input4"))
        Block.CreateLink(InputPorts("Input4"), max.InputPorts("Input4"))
        Block.CreateLink(InputPorts("Input4"), average.InputPorts("Input4"))

        Block.CreateLink(InputPorts("Input5"), min.InputPorts("Input5"))
        Block.CreateLink(InputPorts("Input5"), max.InputPorts("Input5"))
        Block.CreateLink(InputPorts("Input5"), average.InputPorts("Input5"))

        Block.CreateLink(InputPorts("Input6"), min.InputPorts("Input6"))
        Block.CreateLink(InputPorts("Input6"), max.InputPorts("Input6"))
        Block.CreateLink(InputPorts("Input6"), average.InputPorts("Input6"))

        Block.CreateLink(InputPorts("Input7"), min.InputPorts("Input7"))
        Block.CreateLink(InputPorts("Input7"), max.InputPorts("Input7"))
        Block.CreateLink(InputPorts("Input7"), average.InputPorts("Input7"))

        Block.CreateLink(InputPorts("Input8"), min.InputPorts("Input8"))
        Block.CreateLink(InputPorts("Input8"), max.InputPorts("Input8"))
        Block.CreateLink(InputPorts("Input8"), average.InputPorts("Input8"))

        Block.CreateLink(InputPorts("Input9"), min.InputPorts("Input9"))
        Block.CreateLink(InputPorts("Input9"), max.InputPorts("Input9"))
        Block.CreateLink(InputPorts("Input9"), average.InputPorts("Input9"))

        Block.CreateLink(InputPorts("Input10"), min.InputPorts("Input10"))
        Block.CreateLink(InputPorts("Input10"), max.InputPorts("Input10"))
        Block.CreateLink(InputPorts("Input10"), average.InputPorts("Input10"))

        ' All three inner blocks are 96 by 157 at x=480 and are stacked 180 apart, at y=132, 312
        ' and 492. Since 132+157=289 is less than 312, they do not overlap.
        max.Bounds = New Rectangle(480, 312, 96, 157)
        min.Bounds = New Rectangle(480, 132, 96, 157)
        average.Bounds = New Rectangle(480, 492, 96, 157)

        Shapes.Add(max)
        Shapes.Add(min)
        Shapes.Add(average)
    End Sub

    Public Overrides Function Clone() As Shape
        ' Constructing the copy runs CreateBlocks, so the clone gets its own inner blocks and
        ' links rather than sharing this instance's blocks.
        Dim ouput As New MinMaxAverage()
        CopyShapeProperties(ouput)
        Return ouput
    End Function
End Class
End Namespace
