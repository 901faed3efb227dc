' Builds a fixed inner network of blocks for a flow-calculation composite, with five numeric
' inputs and one Flow output. CreateBlocks is the only builder, and both constructors call it, so
' new, deserialized and cloned blocks all get the same wiring. DiffPressure goes through a Max
' floor, a square root and a multiply by KFactor to reach Flow. The square root is also sent out
' on a tag. Two conditional sub-blocks, KFactor_Calc and Flow_CalibReset, are enabled through tags
' and write to BACnet analog values whose numbers arrive on the KFactorNum and FlowCalibNum
' inputs.
Imports System.Drawing

Namespace Shapes.Blocks.Bacnet
    ''' <summary>
    ''' Composite block that computes Flow = sqrt(max(DiffPressure, singleVal)) * KFactor. When
    ''' FlowCalib differs from kFactorOff, it also derives and writes a K-factor. Example:
    ''' DiffPressure 100 with KFactor 2 gives sqrt(100) * 2 = 20, provided singleVal is not above
    ''' 100.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("Bacnet"), ContextualHelp(922)> Public Class BacnetFlowCalculation
        Inherits CompositeBlock

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Flow Calculation"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            ' Reuses the PressureSensor block image, so this composite is drawn with the same icon
            ' as that sensor.
            Return Shape.GetBlockImage("PressureSensor")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.VAV
            End Get
        End Property

        Public Sub New()

            Me.CreateBlocks()
            ' CreateBlocks sets only the inner page size. The outer block's drawn width of 168 is
            ' set here, after the network exists.
            Me.Width = 168

        End Sub

        ''' <summary>
        ''' The inner network is rebuilt here as well, so a loaded block gets the same wiring as a
        ''' new one.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' This runs after the base constructor has read info, so the fresh network is built on
            ' top of whatever state the base restored.
            Me.CreateBlocks()
        End Sub

        ''' <summary>
        ''' This override is empty, so the block adds no properties of its own. Its behaviour comes
        ''' only from the inner network.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
        End Sub

        ''' <summary>
        ''' Each call creates new sub-blocks and appends them to Shapes without removing any
        ''' existing ones, so it runs once per instance, from the constructors.
        ''' </summary>
        Public Sub CreateBlocks()
            Me.PageSize = New Size(1100, 850)

            ' Every endpoint is created before any link is made, because CreateLink needs both
            ' ports to exist already.
            Dim sqrt As New SquareRoot
            Dim multiply As New Multiply
            Dim notEqual As New NotEqual
            Dim kFactorOff As New InternalConstantNumeric
            Dim calibDenVal As New OutgoingTag
            Dim kFactorCalc As New SimpleConditionalBlock
            Dim sqrtDP2 As New IncomingTag
            Dim KFactorNum As New OutgoingTag
            Dim FlowCalibNum As New OutgoingTag
            Dim KFactorNum2 As New IncomingTag
            Dim kFactorNumOffVal As New InternalConstantNumeric
            Dim enFlowCalibOffVal As New IncomingTag
            Dim andCalib As New [And]
            Dim enKFactorCalibVal2 As New OutgoingTag
            Dim enFlowCalibVal As New IncomingTag
            Dim enFlowCalibVal2 As New OutgoingTag
            Dim flowCalibNum2 As New IncomingTag
            Dim flowCalibCalcFalse As New SimpleConditionalBlock
            Dim enKFactorOffVal2 As New IncomingTag
            Dim enFlowCalibOffVal2 As New IncomingTag
            Dim notEqual3 As New NotEqual
            Dim enKFactorCalibVal As New OutgoingTag
            Dim enFlowCalibVal3 As New OutgoingTag
            Dim kFactorVal As New IncomingTag
            Dim flowCalibVal As New IncomingTag
            Dim max As New Maximum
            Dim singleVal As New InternalConstantNumeric

            ' The Point values place each exported port on the inner page. The inputs sit on the
            ' left at x 36, and Flow sits on the right at x 924.
            CreateExportedInput("DiffPressure", PortType.Numeric, New Point(36, 144))
            CreateExportedInput("KFactor", PortType.Numeric, New Point(36, 48))
            CreateExportedInput("KFactorNum", PortType.Numeric, New Point(36, 24))
            CreateExportedInput("FlowCalib", PortType.Numeric, New Point(36, 60))
            CreateExportedInput("FlowCalibNum", PortType.Numeric, New Point(36, 36))
            CreateExportedOutput("Flow", PortType.Numeric, New Point(924, 144))

            ' The exported inputs of the two conditional sub-blocks must exist before the links
            ' below look them up by name.
            kFactorCalc.CreateExportedInput("FlowCalib", PortType.Numeric, New Point(84, 84))
            kFactorCalc.CreateExportedInput("SqrtDP", PortType.Numeric, New Point(84, 96))
            kFactorCalc.CreateExportedInput("KFactorNum", PortType.Numeric, New Point(396, 72))
            flowCalibCalcFalse.CreateExportedInput("FlowCalibNum", PortType.Numeric, New Point(396, 156))

            ' Inside a composite, an exported input acts as a source and an exported output acts
            ' as a sink. That is why Me's ports and the sub-blocks' inputs are cast to IOutputPort
            ' and IInputPort here.
            Block.CreateLink(CType(sqrt.OutputPorts("Output"), IOutputPort), CType(multiply.InputPorts("Input1"), IInputPort))
            ' sqrt(DP) is also sent out on the SqrtDP tag, which feeds the K-factor division and
            ' its enable test.
            Block.CreateLink(CType(sqrt.OutputPorts("Output"), IOutputPort), CType(calibDenVal.InputPorts("Input"), IInputPort))
            ' Flow is the multiply output. The multiply's second input is KFactor, which reaches
            ' it through the KFactor_Value tag pair (enKFactorCalibVal to kFactorVal).
            Block.CreateLink(CType(multiply.OutputPorts("Output"), IOutputPort), CType(Me.OutputPorts("Flow"), IInputPort))
            ' notEqual compares FlowCalib with kFactorOff. Its result feeds the AND and also
            ' enables Flow_CalibReset through the EnFlow_CalibReset tag.
            Block.CreateLink(CType(notEqual.OutputPorts("Output"), IOutputPort), CType(andCalib.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(notEqual.OutputPorts("Output"), IOutputPort), CType(enFlowCalibVal2.InputPorts("Input"), IInputPort))
            ' This method assigns no SingleValue to kFactorOff, so notEqual compares FlowCalib
            ' against whatever that constant outputs by itself.
            Block.CreateLink(CType(kFactorOff.OutputPorts("Output"), IOutputPort), CType(notEqual.InputPorts("Input2"), IInputPort))
            ' KFactor_Calc receives its data only from incoming tags: SqrtDP, KFactor_Num and
            ' FlowCalib_Value feed the division and the write target, and EnKFactor_Calc feeds
            ' Enabled.
            Block.CreateLink(CType(sqrtDP2.OutputPorts("Output"), IOutputPort), CType(kFactorCalc.InputPorts("SqrtDP"), IInputPort))
            Block.CreateLink(CType(KFactorNum2.OutputPorts("Output"), IOutputPort), CType(kFactorCalc.InputPorts("KFactorNum"), IInputPort))
            Block.CreateLink(CType(kFactorNumOffVal.OutputPorts("Output"), IOutputPort), CType(notEqual3.InputPorts("Input2"), IInputPort))
            Block.CreateLink(CType(enFlowCalibOffVal.OutputPorts("Output"), IOutputPort), CType(notEqual3.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(andCalib.OutputPorts("Output"), IOutputPort), CType(enKFactorCalibVal2.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(enFlowCalibVal.OutputPorts("Output"), IOutputPort), CType(kFactorCalc.InputPorts("FlowCalib"), IInputPort))
            ' Flow_CalibReset gets its object number from the FlowCalib_Num tag and its Enabled
            ' signal from the EnFlow_CalibReset tag.
            Block.CreateLink(CType(flowCalibNum2.OutputPorts("Output"), IOutputPort), CType(flowCalibCalcFalse.InputPorts("FlowCalibNum"), IInputPort))
            Block.CreateLink(CType(enKFactorOffVal2.OutputPorts("Output"), IOutputPort), CType(kFactorCalc.InputPorts("Enabled"), IInputPort))
            Block.CreateLink(CType(enFlowCalibOffVal2.OutputPorts("Output"), IOutputPort), CType(flowCalibCalcFalse.InputPorts("Enabled"), IInputPort))
            ' EnKFactor_Calc is true only when FlowCalib differs from kFactorOff and SqrtDP
            ' differs from kFactorNumOffVal.
            Block.CreateLink(CType(notEqual3.OutputPorts("Output"), IOutputPort), CType(andCalib.InputPorts("Input2"), IInputPort))
            ' kFactorVal reads the KFactor_Value tag, so the block's KFactor input reaches the
            ' multiply without a drawn link.
            Block.CreateLink(CType(kFactorVal.OutputPorts("Output"), IOutputPort), CType(multiply.InputPorts("Input2"), IInputPort))
            Block.CreateLink(CType(flowCalibVal.OutputPorts("Output"), IOutputPort), CType(notEqual.InputPorts("Input1"), IInputPort))
            ' The Max puts a floor of singleVal's output under DiffPressure, so sqrt never
            ' receives a value below that floor.
            Block.CreateLink(CType(max.OutputPorts("Output"), IOutputPort), CType(sqrt.InputPorts("Input"), IInputPort))
            ' Example: if DiffPressure is 49 and singleVal outputs 64, max passes 64, sqrt gives
            ' 8, and Flow is 8 times KFactor.
            Block.CreateLink(CType(singleVal.OutputPorts("Output"), IOutputPort), CType(max.InputPorts("Input2"), IInputPort))
            Block.CreateLink(CType(Me.InputPorts("DiffPressure"), IOutputPort), CType(max.InputPorts("Input1"), IInputPort))
            ' The two object-number inputs are only forwarded to tags here. They reach the analog
            ' value blocks inside the sub-blocks through KFactor_Num and FlowCalib_Num.
            Block.CreateLink(CType(Me.InputPorts("KFactorNum"), IOutputPort), CType(KFactorNum.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(Me.InputPorts("FlowCalibNum"), IOutputPort), CType(FlowCalibNum.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(Me.InputPorts("KFactor"), IOutputPort), CType(enKFactorCalibVal.InputPorts("Input"), IInputPort))
            ' FlowCalib_Value has two readers. flowCalibVal feeds the notEqual test, and
            ' enFlowCalibVal feeds the numerator of the division inside KFactor_Calc.
            Block.CreateLink(CType(Me.InputPorts("FlowCalib"), IOutputPort), CType(enFlowCalibVal3.InputPorts("Input"), IInputPort))


            ' Bounds only place shapes on the inner page. The layout runs left to right: incoming
            ' tags and constants sit at x 36, the first logic column at x 204, and later stages
            ' further right.
            sqrt.Bounds = New Rectangle(408, 120, 96, 48)

            multiply.Bounds = New Rectangle(756, 120, 96, 60)

            notEqual.Bounds = New Rectangle(204, 192, 120, 60)

            kFactorOff.Bounds = New Rectangle(36, 228, 96, 12)

            ' Outgoing and incoming tags pair up by TagName, so these strings must match exactly
            ' on both sides. For example, SqrtDP is used by calibDenVal, sqrtDP2 and
            ' enFlowCalibOffVal.
            calibDenVal.TagName = "SqrtDP"
            calibDenVal.Bounds = New Rectangle(564, 132, 96, 12)

            ' The sub-block gets the same 1100 by 850 page as the outer composite, because it
            ' holds its own inner shapes.
            kFactorCalc.PageSize = New Size(1100, 850)
            kFactorCalc.Bounds = New Rectangle(204, 348, 156, 84)
            ' Name is separate from TagName. The tag that enables this sub-block is
            ' EnKFactor_Calc.
            kFactorCalc.Name = "KFactor_Calc"

            sqrtDP2.TagName = "SqrtDP"
            sqrtDP2.Bounds = New Rectangle(36, 384, 96, 12)

            ' This outgoing KFactor_Num tag is read by KFactorNum2, which feeds KFactor_Calc's
            ' KFactorNum input.
            KFactorNum.TagName = "KFactor_Num"
            KFactorNum.Bounds = New Rectangle(204, 24, 96, 12)

            FlowCalibNum.TagName = "FlowCalib_Num"
            FlowCalibNum.Bounds = New Rectangle(204, 36, 96, 12)

            KFactorNum2.TagName = "KFactor_Num"
            KFactorNum2.Bounds = New Rectangle(36, 396, 96, 12)

            ' kFactorNumOffVal gets no SingleValue in this method. It is the value that SqrtDP
            ' must differ from to enable KFactor_Calc.
            kFactorNumOffVal.Bounds = New Rectangle(36, 300, 96, 12)

            ' This tag reads SqrtDP and feeds notEqual3.
            enFlowCalibOffVal.TagName = "SqrtDP"
            enFlowCalibOffVal.Bounds = New Rectangle(36, 288, 96, 12)

            andCalib.Bounds = New Rectangle(408, 252, 96, 60)

            ' This sends the AND result out. enKFactorOffVal2 reads it back and drives
            ' KFactor_Calc's Enabled input.
            enKFactorCalibVal2.TagName = "EnKFactor_Calc"
            enKFactorCalibVal2.Bounds = New Rectangle(576, 276, 96, 12)

            enFlowCalibVal.TagName = "FlowCalib_Value"
            enFlowCalibVal.Bounds = New Rectangle(36, 372, 96, 12)

            ' This sends the notEqual result out. enFlowCalibOffVal2 reads it and drives
            ' Flow_CalibReset's Enabled input.
            enFlowCalibVal2.TagName = "EnFlow_CalibReset"
            enFlowCalibVal2.Bounds = New Rectangle(408, 216, 96, 12)

            flowCalibNum2.TagName = "FlowCalib_Num"
            flowCalibNum2.Bounds = New Rectangle(36, 492, 96, 12)

            flowCalibCalcFalse.PageSize = New Size(1100, 850)
            flowCalibCalcFalse.Bounds = New Rectangle(204, 468, 156, 60)
            ' Flow_CalibReset depends only on notEqual, so FlowCalib differing from kFactorOff
            ' enables it even when the SqrtDP test fails.
            flowCalibCalcFalse.Name = "Flow_CalibReset"

            enKFactorOffVal2.TagName = "EnKFactor_Calc"
            enKFactorOffVal2.Bounds = New Rectangle(36, 408, 96, 12)

            enFlowCalibOffVal2.TagName = "EnFlow_CalibReset"
            enFlowCalibOffVal2.Bounds = New Rectangle(36, 504, 96, 12)

            notEqual3.Bounds = New Rectangle(204, 264, 120, 60)

            ' This outgoing tag takes the block's KFactor input. kFactorVal is its only reader in
            ' this network.
            enKFactorCalibVal.TagName = "KFactor_Value"
            enKFactorCalibVal.Bounds = New Rectangle(204, 48, 96, 12)

            ' This outgoing tag takes the block's FlowCalib input. enFlowCalibVal and flowCalibVal
            ' both read it.
            enFlowCalibVal3.TagName = "FlowCalib_Value"
            enFlowCalibVal3.Bounds = New Rectangle(204, 60, 96, 12)

            kFactorVal.TagName = "KFactor_Value"
            kFactorVal.Bounds = New Rectangle(588, 156, 96, 12)

            flowCalibVal.TagName = "FlowCalib_Value"
            flowCalibVal.Bounds = New Rectangle(36, 216, 96, 12)

            max.Bounds = New Rectangle(204, 120, 96, 60)

            singleVal.Bounds = New Rectangle(36, 156, 96, 12)

            ' Every local created above goes onto the outer page here. The two conditional
            ' sub-blocks are still empty at this point and get their inner blocks below.
            Me.Shapes.Add(sqrt)
            Me.Shapes.Add(multiply)
            Me.Shapes.Add(notEqual)
            Me.Shapes.Add(kFactorOff)
            Me.Shapes.Add(calibDenVal)
            Me.Shapes.Add(kFactorCalc)
            Me.Shapes.Add(sqrtDP2)
            Me.Shapes.Add(KFactorNum)
            Me.Shapes.Add(FlowCalibNum)
            Me.Shapes.Add(KFactorNum2)
            Me.Shapes.Add(kFactorNumOffVal)
            Me.Shapes.Add(enFlowCalibOffVal)
            Me.Shapes.Add(andCalib)
            Me.Shapes.Add(enKFactorCalibVal2)
            Me.Shapes.Add(enFlowCalibVal)
            Me.Shapes.Add(enFlowCalibVal2)
            Me.Shapes.Add(flowCalibNum2)
            Me.Shapes.Add(flowCalibCalcFalse)
            Me.Shapes.Add(enKFactorOffVal2)
            Me.Shapes.Add(enFlowCalibOffVal2)
            Me.Shapes.Add(notEqual3)
            Me.Shapes.Add(enKFactorCalibVal)
            Me.Shapes.Add(enFlowCalibVal3)
            Me.Shapes.Add(kFactorVal)
            Me.Shapes.Add(flowCalibVal)
            Me.Shapes.Add(max)
            Me.Shapes.Add(singleVal)


            ' These three blocks form the inside of KFactor_Calc: the division, the analog value
            ' write, and the constant that feeds its Priority.
            Dim div As New Divide
            Dim bvDamper As New GenericBacnetAnalogValue
            Dim offValNum As New InternalConstantNumeric


            Block.CreateLink(CType(div.OutputPorts("Output"), IOutputPort), CType(bvDamper.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(offValNum.OutputPorts("Output"), IOutputPort), CType(bvDamper.InputPorts("Priority"), IInputPort))
            ' Inside KFactor_Calc, K = FlowCalib / SqrtDP. The result is written to the analog
            ' value whose number comes from KFactorNum. Example: FlowCalib 500 and SqrtDP 10 write
            ' 50.
            Block.CreateLink(CType(kFactorCalc.InputPorts("FlowCalib"), IOutputPort), CType(div.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(kFactorCalc.InputPorts("SqrtDP"), IOutputPort), CType(div.InputPorts("Input2"), IInputPort))
            ' The object number written to comes from the block's KFactorNum input, passed in
            ' through the KFactor_Num tag.
            Block.CreateLink(CType(kFactorCalc.InputPorts("KFactorNum"), IOutputPort), CType(bvDamper.InputPorts("Number"), IInputPort))
            div.Bounds = New Rectangle(252, 60, 96, 60)
            bvDamper.Bounds = New Rectangle(564, 48, 132, 72)
            ' The analog value block is named KFactor inside the sub-block. This is separate from
            ' the outer block's KFactor input.
            bvDamper.Name = "KFactor"
            ' Writes use priority 14, which matches the actuator's default Priority.
            offValNum.SingleValue = 14
            offValNum.Bounds = New Rectangle(396, 96, 96, 12)

            ' These shapes go into kFactorCalc.Shapes, not Me.Shapes, so they are drawn and
            ' evaluated on the sub-block's own page.
            kFactorCalc.Shapes.Add(div)
            kFactorCalc.Shapes.Add(bvDamper)
            kFactorCalc.Shapes.Add(offValNum)

            ' These three blocks form the inside of Flow_CalibReset: the value to write, the
            ' analog value block, and its priority constant.
            Dim offValNum2 As New InternalConstantNumeric
            Dim bvFlowCalib As New GenericBacnetAnalogValue
            Dim offValNum3 As New InternalConstantNumeric

            ' Inside Flow_CalibReset, offValNum2's constant is written at priority 14 to the
            ' analog value numbered by FlowCalibNum. This sub-block uses the same enable signal as
            ' the first AND input.
            Block.CreateLink(CType(offValNum2.OutputPorts("Output"), IOutputPort), CType(bvFlowCalib.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(offValNum3.OutputPorts("Output"), IOutputPort), CType(bvFlowCalib.InputPorts("Priority"), IInputPort))

            ' The target object number comes from the block's FlowCalibNum input, through the
            ' FlowCalib_Num tag.
            Block.CreateLink(CType(flowCalibCalcFalse.InputPorts("FlowCalibNum"), IOutputPort), CType(bvFlowCalib.InputPorts("Number"), IInputPort))
            offValNum2.Bounds = New Rectangle(396, 168, 96, 12)
            bvFlowCalib.Bounds = New Rectangle(564, 132, 132, 72)
            bvFlowCalib.Name = "Flow_Calib"
            offValNum3.SingleValue = 14
            offValNum3.Bounds = New Rectangle(396, 180, 96, 12)

            ' These shapes are added to Flow_CalibReset's own page, which keeps them apart from
            ' the KFactor_Calc contents.
            flowCalibCalcFalse.Shapes.Add(offValNum2)
            flowCalibCalcFalse.Shapes.Add(bvFlowCalib)
            flowCalibCalcFalse.Shapes.Add(offValNum3)
        End Sub

        Public Overrides Function Clone() As Shape
            ' The copy gets its inner network from the parameterless constructor, not from the
            ' source. Only the shape properties are copied across afterwards.
            Dim bacnetFlowCalc As New BacnetFlowCalculation()
            Me.CopyShapeProperties(bacnetFlowCalc)
            Return bacnetFlowCalc
        End Function

    End Class
End Namespace
