' Builds a General-category composite block around an inner SimpleCompositeBlock named "Last
' Value" that holds an And and a Not block. The outer Input feeds the inner composite, whose Next
' output is linked back to its own In-1 input. Inside, Input goes through Not into And.Input1,
' In-1 goes into And.Input2, and the And result leaves through the composite to the outer Output.
' CreateBlocks rebuilds this wiring in both constructors; the points and rectangles only place
' shapes in the diagram.
Imports System.Drawing

Namespace Shapes.Blocks

<Serializable()> _
<ContextualHelp(107)> _
Public Class FallingEdge
  Inherits CompositeBlock

  Public Overrides ReadOnly Property ProgrammaticName() As String
    Get
      Return "Falling Edge"
    End Get
  End Property

  Protected Overrides Function InternalGetImage() As System.Drawing.Image
    Return GetBlockImage("FallingEdge")
  End Function

  Public Overrides ReadOnly Property Category() As BlockCategory
    Get
      Return BlockCategory.General
    End Get
  End Property

  Public Sub New()
    CreateBlocks()
    ' Must run after CreateBlocks, which creates the only output port. Only new instances get the
    ' Boolean format here; Clone obtains it because it calls this constructor.
    OutputPorts(0).Format = New BooleanFormat
  End Sub

  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
    CreateBlocks()
  End Sub

  Private Sub CreateBlocks()
    'Export the input and output ports
    Dim outerCompositeBlock As New SimpleCompositeBlock()

    CreateExportedInput("Input", PortType.Numeric, New Point(50, 190), True)
    CreateExportedOutput("Output", PortType.Numeric, New Point(410, 200), True)

    outerCompositeBlock.CreateExportedInput("Input", PortType.Numeric, New Point(30, 120))
    outerCompositeBlock.CreateExportedInput("In-1", PortType.Numeric, New Point(220, 240))
    outerCompositeBlock.CreateExportedOutput("Output", PortType.Numeric, New Point(680, 130))
    outerCompositeBlock.CreateExportedOutput("Next", PortType.Numeric, New Point(140, 350))

    'Set the Outer CompositeBlock
    Dim graphicalBlockIn As Boolean = CreateLink(InputPorts("Input"), outerCompositeBlock.InputPorts("Input"))
    Dim graphicalBlockOut As Boolean = CreateLink(outerCompositeBlock.OutputPorts("Output"), OutputPorts("Output"))
    ' Feedback loop: whatever leaves on Next re-enters on In-1, so In-1 does not take its value
    ' directly from the outer input.
    Dim graphicalBlockOutIn As Boolean = CreateLink(outerCompositeBlock.OutputPorts("Next"), outerCompositeBlock.InputPorts("In-1"))

    outerCompositeBlock.Bounds = New Rectangle(200, 170, 100, 67)
    Me.Shapes.Add(outerCompositeBlock)


    'Set the inner blocks
    Dim andDeriv As New [And]
    Dim notBlock As New [Not]

    ' Next is driven straight from Input, so the loop carries the input value around to In-1.
    Dim graphicalBlock As Boolean = CreateLink(outerCompositeBlock.InputPorts("Input"), outerCompositeBlock.OutputPorts("Next"))
    Dim graphicalBlockOutput As Boolean = CreateLink(outerCompositeBlock.InputPorts("Input"), notBlock.InputPorts("Input"))
    Dim graphicalBlockIn1 As Boolean = CreateLink(outerCompositeBlock.InputPorts("In-1"), andDeriv.InputPorts("Input2"))
    Dim graphicalBlockFalse As Boolean = CreateLink(andDeriv.OutputPorts("Output"), outerCompositeBlock.OutputPorts("Output"))
    ' This completes the And inputs: Input1 gets the inverted input and Input2 gets the
    ' looped-back value. For example, input 0 with looped value 1 presents 1 and 1 to the And.
    Dim graphicalBlockNot As Boolean = CreateLink(notBlock.OutputPorts("Output"), andDeriv.InputPorts("Input1"))

    andDeriv.Bounds = New Rectangle(460, 140, 100, 67)
    notBlock.Bounds = New Rectangle(210, 120, 100, 50)


    outerCompositeBlock.Name = "Last Value"
    ' The inner blocks are added to the inner composite, not to Me.Shapes, so they live one level
    ' down.
    outerCompositeBlock.Shapes.Add(andDeriv)
    outerCompositeBlock.Shapes.Add(notBlock)

  End Sub

  Public Overrides Function Clone() As Shape
    Dim clonedShape As New FallingEdge
    CopyShapeProperties(clonedShape)
    Return clonedShape
  End Function

End Class

End Namespace
