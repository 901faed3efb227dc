' Builds a fixed network of inner blocks that packs two numeric inputs, Value and State, into one
' numeric output, SNVT_switch. Value passes through a Limit, a Divide and a LeftShift. State
' passes through a Limit, a Divide and a BitwiseAnd. A BitwiseOr joins the two into the exported
' output. Both constructors call CreateBlocks, the deserialization one after the base constructor,
' so loaded and cloned instances share the same inner links, constants and layout.
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
   ''' <summary>
   ''' Composite block that converts a 'Value' and a 'State' into an SNVT_switch
   ''' </summary>
   <Serializable()> <SinglePlatformRequirement("Lon")>
   <ContextualHelp(166)>
   Public Class SnvtSwitchMux
      Inherits CompositeBlock

      Public Overrides ReadOnly Property ProgrammaticName() As String
         Get
            Return "SNVT_switch Mux"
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

         ' Width is set only by this constructor.
         Me.Width = 132
      End Sub

      Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
         MyBase.New(info, context)

         Me.CreateBlocks()
      End Sub

      Public Sub CreateBlocks()
         Dim limit1 As Limit = New Limit
         Dim cnst As InternalConstantNumeric = New InternalConstantNumeric
         Dim cnst2 As InternalConstantNumeric = New InternalConstantNumeric
         Dim div As Divide = New Divide
         Dim cnst3 As InternalConstantNumeric = New InternalConstantNumeric
         Dim shiftBlock As LeftShift = New LeftShift
         Dim cnst4 As InternalConstantNumeric = New InternalConstantNumeric
         Dim orBlock As BitwiseOr = New BitwiseOr
         Dim limit2 As Limit = New Limit
         Dim cnst5 As InternalConstantNumeric = New InternalConstantNumeric
         Dim cnst6 As InternalConstantNumeric = New InternalConstantNumeric
         Dim div2 As Divide = New Divide
         Dim cnst7 As InternalConstantNumeric = New InternalConstantNumeric
         Dim andBlock As BitwiseAnd = New BitwiseAnd
         Dim cnst8 As InternalConstantNumeric = New InternalConstantNumeric
         Me.CreateExportedInput("Value", PortType.Numeric, New Point(36, 108))
         Me.CreateExportedInput("State", PortType.Numeric, New Point(36, 252))
         ' Only the exported output gets the extra True argument here; the two inputs are created
         ' without it.
         Me.CreateExportedOutput("SNVT_switch", PortType.Numeric, New Point(744, 252), True)
         ' Value branch: limit1 (High 100, Low from cnst) feeds div by 50 (cnst3), then LeftShift
         ' by 8 (cnst4), into orBlock Input1.
         Block.CreateLink(limit1.OutputPorts("Output"), div.InputPorts("Input1"))
         Block.CreateLink(cnst.OutputPorts("Output"), limit1.InputPorts("Low"))
         Block.CreateLink(cnst2.OutputPorts("Output"), limit1.InputPorts("High"))
         Block.CreateLink(div.OutputPorts("Output"), shiftBlock.InputPorts("Input"))
         Block.CreateLink(cnst3.OutputPorts("Output"), div.InputPorts("Input2"))
         Block.CreateLink(shiftBlock.OutputPorts("Output"), orBlock.InputPorts("Input1"))
         Block.CreateLink(cnst4.OutputPorts("Output"), shiftBlock.InputPorts("Bits"))
         Block.CreateLink(orBlock.OutputPorts("Output"), Me.OutputPorts("SNVT_switch"))
         ' State branch: limit2 (Low -1, High 1) feeds div2 by 100 (cnst7), then BitwiseAnd with
         ' 2.55 (cnst8), into orBlock Input2.
         Block.CreateLink(limit2.OutputPorts("Output"), div2.InputPorts("Input1"))
         Block.CreateLink(cnst5.OutputPorts("Output"), limit2.InputPorts("Low"))
         Block.CreateLink(cnst6.OutputPorts("Output"), limit2.InputPorts("High"))
         Block.CreateLink(div2.OutputPorts("Output"), andBlock.InputPorts("Input1"))
         Block.CreateLink(cnst7.OutputPorts("Output"), div2.InputPorts("Input2"))
         Block.CreateLink(andBlock.OutputPorts("Output"), orBlock.InputPorts("Input2"))
         Block.CreateLink(cnst8.OutputPorts("Output"), andBlock.InputPorts("Input2"))
         Block.CreateLink(Me.InputPorts("Value"), limit1.InputPorts("Input"))
         Block.CreateLink(Me.InputPorts("State"), limit2.InputPorts("Input"))
         limit1.Bounds = New Rectangle(108, 84, 96, 73)
         ' cnst is given no SingleValue, so the Low of limit1 is whatever the constant holds by
         ' default.
         cnst.Bounds = New Rectangle(36, 132, 48, 12)
         cnst2.SingleValue = 100
         cnst2.Bounds = New Rectangle(36, 120, 48, 12)
         div.Bounds = New Rectangle(276, 84, 96, 61)
         cnst3.SingleValue = 50
         cnst3.Bounds = New Rectangle(216, 120, 48, 12)
         shiftBlock.Bounds = New Rectangle(456, 156, 96, 61)
         ' The 8-bit shift leaves the low 8 bits of the Value branch clear for the State branch to
         ' fill through the OR.
         cnst4.SingleValue = 8
         cnst4.Bounds = New Rectangle(372, 192, 48, 12)
         orBlock.Bounds = New Rectangle(600, 228, 96, 61)
         limit2.Bounds = New Rectangle(108, 228, 96, 73)
         ' State is bounded to -1 through 1 before scaling, while Value is bounded above by 100.
         cnst5.SingleValue = -1
         cnst5.Bounds = New Rectangle(36, 276, 48, 12)
         cnst6.SingleValue = 1
         cnst6.Bounds = New Rectangle(36, 264, 48, 12)
         div2.Bounds = New Rectangle(324, 300, 96, 61)
         cnst7.SingleValue = 100
         cnst7.Bounds = New Rectangle(156, 408, 48, 12)
         andBlock.Bounds = New Rectangle(480, 360, 96, 61)
         ' The same 2.55 constant feeds the BitwiseAnd in SnvtSwitchDemux's State branch.
         cnst8.SingleValue = 2.55F
         cnst8.Bounds = New Rectangle(372, 432, 48, 12)
         ' The inner blocks join the composite only here, after every link above has been made.
         Me.Shapes.Add(limit1)
         Me.Shapes.Add(cnst)
         Me.Shapes.Add(cnst2)
         Me.Shapes.Add(div)
         Me.Shapes.Add(cnst3)
         Me.Shapes.Add(shiftBlock)
         Me.Shapes.Add(cnst4)
         Me.Shapes.Add(orBlock)
         Me.Shapes.Add(limit2)
         Me.Shapes.Add(cnst5)
         Me.Shapes.Add(cnst6)
         Me.Shapes.Add(div2)
         Me.Shapes.Add(cnst7)
         Me.Shapes.Add(andBlock)
         Me.Shapes.Add(cnst8)
      End Sub

      Public Overrides Function Clone() As Shape
         ' The copy's own constructor builds its inner network and width; CopyShapeProperties then
         ' copies this block's shape properties onto it.
         Dim copy As SnvtSwitchMux = New SnvtSwitchMux
         Me.CopyShapeProperties(copy)
         Return copy
      End Function
   End Class
End Namespace
