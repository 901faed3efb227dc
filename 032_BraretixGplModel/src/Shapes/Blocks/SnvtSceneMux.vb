' Builds a fixed network of inner blocks that packs two numeric inputs, Function and Scene_number,
' into one numeric output, SNVT_scene. Each input passes through a Limit and a Divide; the
' Function branch is then shifted left, and both branches meet in a BitwiseOr that feeds the
' exported output. Both constructors call CreateBlocks, the deserialization one only after the
' base constructor, so new, cloned and loaded instances all get the same inner links, constants
' and layout.
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
   ''' <summary>
   ''' Composite block that converts a 'Function' and a 'Scene_number' into an SNVT_scene
   ''' </summary>
   <Serializable()> <SinglePlatformRequirement("Lon")>
   <ContextualHelp(162)>
   Public Class SnvtSceneMux
      Inherits CompositeBlock

      Public Overrides ReadOnly Property ProgrammaticName() As String
         Get
            Return "SNVT_scene Mux"
         End Get
      End Property

      Protected Overrides Function InternalGetImage() As System.Drawing.Image
         Return Shape.GetBlockImage("Conversion")
      End Function

      Public Overrides ReadOnly Property Category() As BlockCategory
         Get
            Return BlockCategory.SnvtConversion
         End Get
      End Property

      Public Sub New()
         Me.CreateBlocks()

         ' Only the parameterless constructor sets the width; the deserialization path leaves it
         ' as the base constructor left it.
         Me.Width = 156
      End Sub

      Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
         MyBase.New(info, context)

         Me.CreateBlocks()
      End Sub

      ''' <summary>
      ''' Traced wiring: Function goes to limit1 (High 23, Low -1), then div by 100 (cnst6), then
      ''' LeftShift by 8 bits (cnst7) into orBlock Input1. Scene_number goes to limit2 (High 255,
      ''' Low 1), then div2 by 100 (cnst5) into orBlock Input2, and orBlock drives SNVT_scene.
      ''' </summary>
      Public Sub CreateBlocks()
         Dim limit1 As Limit = New Limit
         Dim limit2 As Limit = New Limit
         Dim cnst As InternalConstantNumeric = New InternalConstantNumeric
         Dim cnst2 As InternalConstantNumeric = New InternalConstantNumeric
         Dim cnst3 As InternalConstantNumeric = New InternalConstantNumeric
         Dim cnst4 As InternalConstantNumeric = New InternalConstantNumeric
         Dim div As Divide = New Divide
         Dim div2 As Divide = New Divide
         Dim cnst5 As InternalConstantNumeric = New InternalConstantNumeric
         Dim cnst6 As InternalConstantNumeric = New InternalConstantNumeric
         Dim orBlock As BitwiseOr = New BitwiseOr
         Dim shiftBlock As LeftShift = New LeftShift
         Dim cnst7 As InternalConstantNumeric = New InternalConstantNumeric
         ' The exported ports must exist before the links below, which look them up by name
         ' through InputPorts and OutputPorts.
         Me.CreateExportedInput("Function", PortType.Numeric, New Point(84, 108), True)
         Me.CreateExportedInput("Scene_number", PortType.Numeric, New Point(96, 216), True)
         Me.CreateExportedOutput("SNVT_scene", PortType.Numeric, New Point(828, 204), True)
         ' Links are made while the inner blocks are not yet in Shapes; they join the composite
         ' only at the end.
         Block.CreateLink(limit1.OutputPorts("Output"), div.InputPorts("Input1"))
         Block.CreateLink(limit2.OutputPorts("Output"), div2.InputPorts("Input1"))
         Block.CreateLink(cnst.OutputPorts("Output"), limit2.InputPorts("High"))
         Block.CreateLink(cnst2.OutputPorts("Output"), limit2.InputPorts("Low"))
         Block.CreateLink(cnst3.OutputPorts("Output"), limit1.InputPorts("High"))
         Block.CreateLink(cnst4.OutputPorts("Output"), limit1.InputPorts("Low"))
         Block.CreateLink(div.OutputPorts("Output"), shiftBlock.InputPorts("Input"))
         Block.CreateLink(div2.OutputPorts("Output"), orBlock.InputPorts("Input2"))
         Block.CreateLink(cnst5.OutputPorts("Output"), div2.InputPorts("Input2"))
         Block.CreateLink(cnst6.OutputPorts("Output"), div.InputPorts("Input2"))
         Block.CreateLink(orBlock.OutputPorts("Output"), Me.OutputPorts("SNVT_scene"))
         Block.CreateLink(shiftBlock.OutputPorts("Output"), orBlock.InputPorts("Input1"))
         Block.CreateLink(cnst7.OutputPorts("Output"), shiftBlock.InputPorts("Bits"))
         Block.CreateLink(Me.InputPorts("Function"), limit1.InputPorts("Input"))
         Block.CreateLink(Me.InputPorts("Scene_number"), limit2.InputPorts("Input"))
         ' Constants are 48 by 12 and operator blocks 96 wide, laid out left to right from the
         ' inputs at x 84 and 96 to the output at x 828.
         limit1.Bounds = New Rectangle(216, 84, 96, 73)
         limit2.Bounds = New Rectangle(216, 192, 96, 73)
         cnst.SingleValue = 255
         cnst.Bounds = New Rectangle(96, 228, 48, 12)
         cnst2.SingleValue = 1
         cnst2.Bounds = New Rectangle(96, 240, 48, 12)
         cnst3.SingleValue = 23
         cnst3.Bounds = New Rectangle(84, 120, 48, 12)
         cnst4.SingleValue = -1
         cnst4.Bounds = New Rectangle(84, 132, 48, 12)
         div.Bounds = New Rectangle(396, 84, 96, 61)
         div2.Bounds = New Rectangle(396, 192, 96, 61)
         cnst5.SingleValue = 100
         cnst5.Bounds = New Rectangle(324, 228, 48, 12)
         cnst6.SingleValue = 100
         cnst6.Bounds = New Rectangle(324, 120, 48, 12)
         orBlock.Bounds = New Rectangle(696, 180, 96, 61)
         shiftBlock.Bounds = New Rectangle(576, 84, 96, 61)
         ' Shifting by 8 leaves the low 8 bits of the Function branch clear for the Scene_number
         ' branch in the OR.
         cnst7.SingleValue = 8
         cnst7.Bounds = New Rectangle(492, 120, 48, 12)
         ' Adding to Shapes is what makes each inner block part of the composite, after every link
         ' above is in place.
         Me.Shapes.Add(limit1)
         Me.Shapes.Add(limit2)
         Me.Shapes.Add(cnst)
         Me.Shapes.Add(cnst2)
         Me.Shapes.Add(cnst3)
         Me.Shapes.Add(cnst4)
         Me.Shapes.Add(div)
         Me.Shapes.Add(div2)
         Me.Shapes.Add(cnst5)
         Me.Shapes.Add(cnst6)
         Me.Shapes.Add(orBlock)
         Me.Shapes.Add(shiftBlock)
         Me.Shapes.Add(cnst7)
      End Sub

      Public Overrides Function Clone() As Shape
         ' The parameterless constructor gives the copy its own inner network and width before
         ' CopyShapeProperties copies this block's shape properties onto it.
         Dim copy As SnvtSceneMux = New SnvtSceneMux
         Me.CopyShapeProperties(copy)
         Return copy
      End Function
   End Class
End Namespace
