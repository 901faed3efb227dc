' Defines a composite comparator block with a fixed inner diagram. Input and LowLimit go into a
' GreaterOrEqual block, Input and HighLimit go into a LessOrEqual block, and an And block joins
' both results to drive the exported Output. Both constructors call CreateBlocks, so new and
' deserialized instances carry the same ports and inner shapes, and users cannot customize the
' block.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
<Serializable()> _
<ContextualHelp(646)> _
Public Class Between
   Inherits CompositeBlock

   Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
         Return "Between"
      End Get
   End Property
   Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return Shape.GetBlockImage("Between")
   End Function

   Public Overrides ReadOnly Property Category() As BlockCategory
      Get
         Return BlockCategory.Comparator
      End Get
   End Property

   ''' <summary>
   ''' False keeps the inner diagram out of user editing, and BlockState captures or restores page
   ''' setup only for composite blocks where this is True.
   ''' </summary>
   <Browsable(False)> _
   Public Overrides ReadOnly Property UserCustomizable() As Boolean
      Get
         Return False
      End Get
   End Property

#Region "Constructors"
   Public Sub New()
      MyBase.New()
      CreateBlocks()
      Me.Width = 120
      ' CreateBlocks creates the exported Output as a numeric port, and its format is switched to
      ' BooleanFormat afterwards, so CreateBlocks must run first.
      Me.OutputPorts(0).Format = New BooleanFormat()
   End Sub

   ''' <summary>
   ''' Serialization constructor for the Between class
   ''' </summary>
   Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      Me.CreateBlocks()
   End Sub
#End Region

#Region "Methods (Overrides)"
   ''' <summary>
   ''' MyBase.CreateProperties is not called, so this override adds no properties at all.
   ''' </summary>
   Protected Overrides Sub CreateProperties()
   End Sub
#End Region

#Region "Private Methods, functions"
   Public Sub CreateBlocks()
      Me.PageSize = New Size(1100, 850)
      Dim greaterBloc As New GreaterOrEqual()
      Dim lessBloc As New LessOrEqual()
      Dim andBloc As New [And]()
      Me.CreateExportedInput("Input", PortType.Numeric, New Point(276, 204))
      Me.CreateExportedInput("LowLimit", PortType.Numeric, New Point(276, 216))
      Me.CreateExportedInput("HighLimit", PortType.Numeric, New Point(276, 336))

      Me.CreateExportedOutput("Output", PortType.Numeric, New Point(840, 264), True)

      'Then, create the requires links.
      'The outputs of the two large blocks need to go into the inputs of the and block.
      Block.CreateLink(greaterBloc.OutputPorts.Item("Output"), andBloc.InputPorts.Item("Input1"))
      Block.CreateLink(lessBloc.OutputPorts.Item("Output"), andBloc.InputPorts.Item("Input2"))


      ' Input fans out to Input1 of both comparators, while the And output feeds the exported
      ' Output; all links exist before the inner blocks are added to Shapes at the end.
      Block.CreateLink(andBloc.OutputPorts.Item("Output"), OutputPorts("Output"))
      Block.CreateLink(InputPorts.Item("Input"), greaterBloc.InputPorts("Input1"))
      Block.CreateLink(InputPorts.Item("Input"), lessBloc.InputPorts.Item("Input1"))
      Block.CreateLink(InputPorts.Item("LowLimit"), greaterBloc.InputPorts.Item("Input2"))
      Block.CreateLink(InputPorts.Item("HighLimit"), lessBloc.InputPorts.Item("Input2"))

      ' Layout only: the two comparators are stacked at y 180 and 300, and the And block sits at y
      ' 240 between them.
      greaterBloc.Bounds = New Rectangle(444, 180, 120, 60)
      lessBloc.Bounds = New Rectangle(444, 300, 120, 60)
      andBloc.Bounds = New Rectangle(672, 240, 96, 60)

      ' Finally, add the newly created shapes, including the links, to the block's shapes.
      Me.Shapes.Add(greaterBloc)
      Me.Shapes.Add(lessBloc)
      Me.Shapes.Add(andBloc)

   End Sub
   Public Overrides Function Clone() As Braretix.Gpl.Model.Shapes.Shape
      ' The new instance builds its own inner diagram in its constructor before properties are
      ' copied onto it.
      Dim between As New Between()
      Me.CopyShapeProperties(between)
      Return between
   End Function

#End Region

End Class
End Namespace
