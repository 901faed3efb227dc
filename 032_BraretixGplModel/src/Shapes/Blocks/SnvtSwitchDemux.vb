' Builds a fixed network of inner blocks that splits one numeric input, SNVT_switch, into two
' numeric outputs, Value and State. The input feeds two branches. A RightShift and Multiply chain
' produces Value. A BitwiseAnd and Multiply chain drives a Multiplexer's Select port, and that
' multiplexer produces State. Both constructors call CreateBlocks, the deserialization one after
' the base constructor, so loaded and cloned instances get the same inner network.
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
   ''' <summary>
   ''' Composite block that converts SNVT_switch into a 'State' and a 'Value'
   ''' </summary>
   <Serializable()> <SinglePlatformRequirement("Lon")>
   <ContextualHelp(165)>
   Public Class SnvtSwitchDemux
      Inherits CompositeBlock

      Public Overrides ReadOnly Property ProgrammaticName() As String
         Get
            Return "SNVT_switch Demux"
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

         ' Width is set only here, not in the deserialization constructor.
         Me.Width = 132
      End Sub

      Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
         MyBase.New(info, context)

         Me.CreateBlocks()
      End Sub

      Public Sub CreateBlocks()
         Dim shiftBlock As RightShift = New RightShift
         Dim cnst As InternalConstantNumeric = New InternalConstantNumeric
         Dim mul As Multiply = New Multiply
         Dim cnst2 As InternalConstantNumeric = New InternalConstantNumeric
         Dim andBlock As BitwiseAnd = New BitwiseAnd
         Dim cnst3 As InternalConstantNumeric = New InternalConstantNumeric
         Dim cnst4 As InternalConstantNumeric = New InternalConstantNumeric
         Dim mul2 As Multiply = New Multiply
         Dim cnst5 As InternalConstantNumeric = New InternalConstantNumeric
         Dim mux As Multiplexer = New Multiplexer
         Dim cnst6 As InternalConstantNumeric = New InternalConstantNumeric
         Dim cnst7 As InternalConstantNumeric = New InternalConstantNumeric
         ' Unlike those in the two Mux blocks, these exported ports are created without the extra
         ' True argument.
         Me.CreateExportedInput("SNVT_switch", PortType.Numeric, New Point(48, 168))
         Me.CreateExportedOutput("Value", PortType.Numeric, New Point(684, 180))
         Me.CreateExportedOutput("State", PortType.Numeric, New Point(708, 444))
         ' Value branch: SNVT_switch is shifted right by 8 bits (cnst), and the result is
         ' multiplied by 50 (cnst2).
         Block.CreateLink(shiftBlock.OutputPorts("Output"), mul.InputPorts("Input1"))
         Block.CreateLink(cnst.OutputPorts("Output"), shiftBlock.InputPorts("Bits"))
         Block.CreateLink(mul.OutputPorts("Output"), Me.OutputPorts("Value"))
         Block.CreateLink(cnst2.OutputPorts("Output"), mul.InputPorts("Input2"))
         ' State branch: SNVT_switch is ANDed with 2.55 (cnst3) and multiplied by 100 (cnst5). The
         ' product drives mux Select, whose Input0, Input1 and Input2 are fed by cnst4, 1 and -1.
         Block.CreateLink(andBlock.OutputPorts("Output"), mul2.InputPorts("Input1"))
         Block.CreateLink(cnst3.OutputPorts("Output"), andBlock.InputPorts("Input2"))
         Block.CreateLink(cnst4.OutputPorts("Output"), mux.InputPorts("Input0"))
         Block.CreateLink(mul2.OutputPorts("Output"), mux.InputPorts("Select"))
         Block.CreateLink(cnst5.OutputPorts("Output"), mul2.InputPorts("Input2"))
         Block.CreateLink(mux.OutputPorts("Output"), Me.OutputPorts("State"))
         Block.CreateLink(cnst6.OutputPorts("Output"), mux.InputPorts("Input1"))
         Block.CreateLink(cnst7.OutputPorts("Output"), mux.InputPorts("Input2"))
         ' The one exported input feeds both branches, so two links start at this same port.
         Block.CreateLink(Me.InputPorts("SNVT_switch"), shiftBlock.InputPorts("Input"))
         Block.CreateLink(Me.InputPorts("SNVT_switch"), andBlock.InputPorts("Input1"))
         shiftBlock.Bounds = New Rectangle(240, 144, 96, 61)
         cnst.SingleValue = 8
         cnst.Bounds = New Rectangle(132, 264, 48, 12)
         mul.Bounds = New Rectangle(468, 156, 96, 61)
         cnst2.SingleValue = 50
         cnst2.Bounds = New Rectangle(288, 252, 48, 12)
         andBlock.Bounds = New Rectangle(144, 540, 96, 61)
         cnst3.SingleValue = 2.55F
         cnst3.Bounds = New Rectangle(48, 576, 48, 12)
         ' cnst4 gets no SingleValue here, so mux Input0 carries whatever the constant holds by
         ' default.
         cnst4.Bounds = New Rectangle(444, 516, 48, 12)
         mul2.Bounds = New Rectangle(336, 540, 96, 61)
         cnst5.SingleValue = 100
         cnst5.Bounds = New Rectangle(240, 624, 48, 12)
         ' mux is 85 high where the other operators are 61, with its three constants stacked at y
         ' 516, 528 and 540 beside it.
         mux.Bounds = New Rectangle(552, 516, 96, 85)
         cnst6.SingleValue = 1
         cnst6.Bounds = New Rectangle(444, 528, 48, 12)
         cnst7.SingleValue = -1
         cnst7.Bounds = New Rectangle(444, 540, 48, 12)
         ' The inner blocks join the composite only here, after all links are already made.
         Me.Shapes.Add(shiftBlock)
         Me.Shapes.Add(cnst)
         Me.Shapes.Add(mul)
         Me.Shapes.Add(cnst2)
         Me.Shapes.Add(andBlock)
         Me.Shapes.Add(cnst3)
         Me.Shapes.Add(cnst4)
         Me.Shapes.Add(mul2)
         Me.Shapes.Add(cnst5)
         Me.Shapes.Add(mux)
         Me.Shapes.Add(cnst6)
         Me.Shapes.Add(cnst7)
      End Sub

      Public Overrides Function Clone() As Shape
         ' The new instance builds its own inner network before CopyShapeProperties copies this
         ' block's shape properties onto it.
         Dim copy As SnvtSwitchDemux = New SnvtSwitchDemux
         Me.CopyShapeProperties(copy)
         Return copy
      End Function
   End Class
End Namespace
