' Defines two VAV diagram blocks for the IP platform. The first is a pressure-sensor block that
' claims one numbered BacnetIPVavDiffPressureResource; the second is a composite block whose
' built-in inner diagram turns a differential pressure and a K factor into a flow. The sensor
' block has DoZero and a hidden AlarmInhibit input plus one output, and binds its Index to the
' limited resource type. The composite block routes its exported inputs through tag pairs into two
' nested conditional blocks that write values to BACnet analog values at priority 16. Each
' constructor of either class rebuilds the ports or the inner diagram, so deserialized and cloned
' copies get the same structure as new ones.
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Shapes

Namespace Shapes.Blocks.IP

    ''' <summary>
    ''' Single block that occupies one slot of a limited resource pool; the slot number lives in the
    ''' "Index" property and the pool is chosen by ResourceType.
    ''' </summary>
    <Serializable>
    <SinglePlatformRequirement("IP")>
    <SinglePlatformRequirement("Template:VavDiffPressure") _
    , ContextualHelp(ContextualHelpId.BacnetIPVavDiffPressure)> _
    Public Class BacnetIPVavDiffPressure
        Inherits Block
        Implements Configuration.IP.IBacnetIPObject
        Implements ISelfResourceManageable
        Implements ILimitedResource

        ''' <summary>
        ''' The name is read from the resource manager for the same resource type that ResourceType
        ''' returns, so it follows that resource's display name instead of a fixed string.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return Configuration.ResourceManager.GetResourceDisplayName(GetType(Braretix.Gpl.Model.Configuration.IP.BacnetIPVavDiffPressureResource))
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shapes.Shape.GetBlockImage("PressureSensor")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.VAV
            End Get
        End Property

#Region " FIELDS "
        ''' <summary>
        ''' Not serialized, so it is never stored; the initializer runs in both constructors, so the
        ''' flag is True again after deserialization.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True
#End Region

#Region " PROPERTIES "
        ''' <summary>
        ''' Index has no storage of its own; it reads and writes the "Index" entry of Properties, so
        ''' that entry must already exist.
        ''' </summary>
        Public Property Index() As Int32 Implements ILimitedResource.Index
            Get
                Return IndexProperty.Value
            End Get
            Set(ByVal Value As Int32)
                IndexProperty.Value = Value
            End Set
        End Property
        ''' <summary>
        ''' The lookup is by name and must match the name used in CreateProperties; a mismatch
        ''' leaves Index without a backing property.
        ''' </summary>
        Public ReadOnly Property IndexProperty() As Shapes.LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return Properties("Index")
            End Get
        End Property
        ''' <summary>
        ''' Overridable because CreateProperties also uses this type to build the
        ''' LimitedResourceProperty, so a subclass that overrides it changes both the pool and the
        ''' property.
        ''' </summary>
        Public Overridable ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(Configuration.IP.BacnetIPVavDiffPressureResource)
            End Get
        End Property
        ''' <summary>
        ''' Private, so it can only be reached through the ISelfResourceManageable interface.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_ResourceManagementEnabled = Value
            End Set
        End Property
#End Region

#Region " EXPOSED PORTS "
        ''' <summary>
        ''' Hidden from property grids; each port is found by the same name string that CreatePorts
        ''' gave it, so the two must stay in step.
        ''' </summary>
        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property DoZeroInput() As Blocks.InputPort
            Get
                Return CType(InputPorts("DoZero"), Blocks.InputPort)
            End Get
        End Property
        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property AlarmInhibitInput() As Blocks.InputPort
            Get
                Return CType(InputPorts("AlarmInhibit"), Blocks.InputPort)
            End Get
        End Property
        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property Output() As Blocks.OutputPort
            Get
                Return CType(OutputPorts("Output"), Blocks.OutputPort)
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Width is set only here; the deserialization constructor leaves the width to the base
        ''' class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            CreatePorts()
            Me.Width = 156
        End Sub
        ''' <summary>
        ''' Ports are built again here, so a deserialized block gets the same three ports as a new
        ''' one.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' Both inputs are analog, and each passes its own trailing number to the InputPort
            ' constructor, 1 for DoZero and 2 for AlarmInhibit.
            Me.InputPorts.Add(New Blocks.InputPort(Me, "DoZero", PortType.Analog, False, 1))
            Me.InputPorts.Add(New Blocks.InputPort(Me, "AlarmInhibit", PortType.Analog, False, 2))
            Me.OutputPorts.Add(New Blocks.OutputPort(Me, "Output", PortType.Analog, False))
            ' AlarmInhibit is only hidden; it still exists in InputPorts and AlarmInhibitInput
            ' still returns it.
            AlarmInhibitInput.Visible = False
        End Sub

        ''' <summary>
        ''' Adds the single "Index" property, typed by ResourceType, that the Index and
        ''' IndexProperty accessors depend on.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType))
        End Sub

        ''' <summary>
        ''' The new instance builds its own ports in its constructor, and CopyShapeProperties then
        ''' copies this block's settings onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim copy As New BacnetIPVavDiffPressure()
            CopyShapeProperties(copy)
            Return copy
        End Function

    End Class


    ''' <summary>
    ''' Composite block whose inner diagram is built in code. With the constant floor below the
    ''' pressure, Flow = sqrt(DiffPressure) × KFactor; for example, a pressure of 4 and a K factor
    ''' of 500 give 2 × 500 = 1000.
    ''' </summary>
    <Serializable>
    <SinglePlatformRequirement("IP")> _
    <ContextualHelp(ContextualHelpId.BacnetIPFlowCalculation)> _
    Public Class BacnetIPFlowCalculation
        Inherits CompositeBlock

        ''' <summary>
        ''' A fixed display name, unlike the sensor block, which asks the resource manager.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Flow Calculation"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("PressureSensor")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.VAV
            End Get
        End Property

        Public Sub New()
            MyBase.New()
            Me.CreateBlocks()
            Me.Width = 168
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            Me.CreateBlocks()
        End Sub

        ''' <summary>
        ''' Adds no properties; all behaviour comes from the inner blocks made in CreateBlocks.
        ''' </summary>
        Protected Overrides Sub CreateProperties()

        End Sub

        ''' <summary>
        ''' Builds the whole inner diagram: it creates the blocks, exports the ports, links them,
        ''' places them, and then fills two nested conditional blocks. Both constructors call it, so
        ''' each instance owns a fresh copy.
        ''' </summary>
        Public Sub CreateBlocks()
            Me.PageSize = New Size(1100, 850)

            Dim SqrtCalc = New Blocks.SquareRoot()
            Dim Flow = New Blocks.Multiply
            Dim Num4CalcReset = New Blocks.NotEqual()
            Dim Num4_CalcResetZero = New Blocks.InternalConstantNumeric()
            Dim SqrtTagOut = New Blocks.OutgoingTag()
            Dim Num4CalcVal = New Blocks.SimpleConditionalBlock()
            Dim SqrtTagIn = New Blocks.IncomingTag()
            Dim Num1Out = New Blocks.OutgoingTag()
            Dim Num2Out = New Blocks.OutgoingTag()
            Dim Num2Bac = New Blocks.IncomingTag()
            Dim FlowCalibZero = New Blocks.InternalConstantNumeric()
            Dim Num2VarIn = New Blocks.IncomingTag()
            Dim AndFlowCalibZero = New Blocks.And()
            Dim EnNum4Out = New Blocks.OutgoingTag()
            Dim FlowCalibTagIn = New Blocks.IncomingTag()
            Dim EnNum1Out = New Blocks.OutgoingTag()
            Dim FlowCalibNum1In = New Blocks.IncomingTag()
            Dim FlowCalibFun = New Blocks.SimpleConditionalBlock()
            Dim EnNum1In = New Blocks.IncomingTag()
            Dim EnNum4In = New Blocks.IncomingTag()
            Dim Num1CalibReset = New Blocks.NotEqual()
            Dim Num1Out2 = New Blocks.OutgoingTag()
            Dim Num2Out2 = New Blocks.OutgoingTag()
            Dim Num2BacCalib = New Blocks.IncomingTag()
            Dim Num1BacCalib = New Blocks.IncomingTag()
            Dim FlowMax = New Blocks.Maximum()
            Dim DiffPressConst = New Blocks.InternalConstantNumeric()

            ' The Flow output and the DiffPressure, KFactor, KFactorNum, FlowCalib and
            ' FlowCalibNum inputs are the block's outer ports; the link calls below find them by
            ' these names.
            CreateExportedInput("DiffPressure", PortType.Analog, New Point(36, 144))
            CreateExportedInput("KFactor", PortType.Analog, New Point(36, 48))
            CreateExportedInput("KFactorNum", PortType.Analog, New Point(36, 24))
            CreateExportedInput("FlowCalib", PortType.Analog, New Point(36, 60))
            CreateExportedInput("FlowCalibNum", PortType.Analog, New Point(36, 36))
            CreateExportedOutput("Flow", PortType.Analog, New Point(924, 144))
            ' These inputs are exported on the nested blocks, so that outer tags can link into
            ' them and inner blocks can read them later in this method.
            Num4CalcVal.CreateExportedInput("FlowCalib", PortType.Analog, New Point(84, 84))
            Num4CalcVal.CreateExportedInput("SqrtDP", PortType.Analog, New Point(84, 96))
            Num4CalcVal.CreateExportedInput("KFactorNum", PortType.Analog, New Point(396, 72))
            FlowCalibFun.CreateExportedInput("FlowCalibNum", PortType.Analog, New Point(396, 156))

            ' Main path: the square root of the clamped pressure goes to the multiplier and is
            ' also published as the "SqrtDP" tag for the calibration logic.
            CreateLink(SqrtCalc.OutputPorts("Output"), Flow.InputPorts("Input1"))
            CreateLink(SqrtCalc.OutputPorts("Output"), SqrtTagOut.InputPorts("Input"))
            CreateLink(Flow.OutputPorts("Output"), Me.OutputPorts("Flow"))
            ' Enable logic: FlowCalib differing from its constant enables Flow_CalibReset, and the
            ' AND of that with SqrtDP differing from its own constant enables KFactor_Calc, so no
            ' K factor is computed from a zero calibration.
            CreateLink(Num4CalcReset.OutputPorts("Output"), AndFlowCalibZero.InputPorts("Input1"))
            CreateLink(Num4CalcReset.OutputPorts("Output"), EnNum1Out.InputPorts("Input"))
            CreateLink(Num4_CalcResetZero.OutputPorts("Output"), Num4CalcReset.InputPorts("Input2"))
            CreateLink(SqrtTagIn.OutputPorts("Output"), Num4CalcVal.InputPorts("SqrtDP"))
            CreateLink(Num2Bac.OutputPorts("Output"), Num4CalcVal.InputPorts("KFactorNum"))
            CreateLink(FlowCalibZero.OutputPorts("Output"), Num1CalibReset.InputPorts("Input2"))
            CreateLink(Num2VarIn.OutputPorts("Output"), Num1CalibReset.InputPorts("Input1"))
            CreateLink(AndFlowCalibZero.OutputPorts("Output"), EnNum4Out.InputPorts("Input"))
            CreateLink(FlowCalibTagIn.OutputPorts("Output"), Num4CalcVal.InputPorts("FlowCalib"))
            CreateLink(FlowCalibNum1In.OutputPorts("Output"), FlowCalibFun.InputPorts("FlowCalibNum"))
            CreateLink(EnNum1In.OutputPorts("Output"), Num4CalcVal.InputPorts("Enabled"))
            CreateLink(EnNum4In.OutputPorts("Output"), FlowCalibFun.InputPorts("Enabled"))
            CreateLink(Num1CalibReset.OutputPorts("Output"), AndFlowCalibZero.InputPorts("Input2"))
            ' The multiplier's second factor is the KFactor input, carried through the
            ' "KFactor_Value" tag.
            CreateLink(Num2BacCalib.OutputPorts("Output"), Flow.InputPorts("Input2"))
            CreateLink(Num1BacCalib.OutputPorts("Output"), Num4CalcReset.InputPorts("Input1"))
            ' Maximum takes the larger of DiffPressure and DiffPressConst, which sets a floor on
            ' the value fed to SquareRoot.
            CreateLink(FlowMax.OutputPorts("Output"), SqrtCalc.InputPorts("Input"))
            CreateLink(DiffPressConst.OutputPorts("Output"), FlowMax.InputPorts("Input2"))
            CreateLink(InputPorts("DiffPressure"), FlowMax.InputPorts("Input1"))
            CreateLink(InputPorts("KFactorNum"), Num1Out.InputPorts("Input"))
            CreateLink(InputPorts("FlowCalibNum"), Num2Out.InputPorts("Input"))
            CreateLink(InputPorts("KFactor"), Num1Out2.InputPorts("Input"))
            CreateLink(InputPorts("FlowCalib"), Num2Out2.InputPorts("Input"))

            ' Bounds and page sizes only place shapes on the inner drawing; they do not change the
            ' computed values.
            SqrtCalc.Bounds = New Rectangle(408, 120, 96, 48)
            Flow.Bounds = New Rectangle(756, 120, 96, 60)
            Num4CalcReset.Bounds = New Rectangle(204, 192, 120, 60)
            Num4_CalcResetZero.Bounds = New Rectangle(36, 228, 96, 12)
            ' Each IncomingTag here shares its TagName with exactly one OutgoingTag, and only
            ' these matching strings connect the pairs, so renaming one side breaks the path.
            SqrtTagOut.TagName = "SqrtDP"
            SqrtTagOut.Bounds = New Rectangle(564, 132, 96, 12)
            Num4CalcVal.PageSize = New Size(1100, 850)
            Num4CalcVal.Bounds = New Rectangle(204, 348, 156, 84)
            Num4CalcVal.Name = "KFactor_Calc"
            SqrtTagIn.TagName = "SqrtDP"
            SqrtTagIn.Bounds = New Rectangle(36, 384, 96, 12)
            Num1Out.TagName = "KFactor_Num"
            Num1Out.Bounds = New Rectangle(204, 24, 96, 12)
            Num2Out.TagName = "FlowCalib_Num"
            Num2Out.Bounds = New Rectangle(204, 36, 96, 12)
            Num2Bac.TagName = "KFactor_Num"
            Num2Bac.Bounds = New Rectangle(36, 396, 96, 12)
            FlowCalibZero.Bounds = New Rectangle(36, 300, 96, 12)
            Num2VarIn.TagName = "SqrtDP"
            Num2VarIn.Bounds = New Rectangle(36, 288, 96, 12)
            AndFlowCalibZero.Bounds = New Rectangle(408, 252, 96, 60)
            EnNum4Out.TagName = "EnKFactor_Calc"
            EnNum4Out.Bounds = New Rectangle(576, 276, 96, 12)
            FlowCalibTagIn.TagName = "FlowCalib_Value"
            FlowCalibTagIn.Bounds = New Rectangle(36, 372, 96, 12)
            EnNum1Out.TagName = "EnFlow_CalibReset"
            EnNum1Out.Bounds = New Rectangle(408, 216, 96, 12)
            FlowCalibNum1In.TagName = "FlowCalib_Num"
            FlowCalibNum1In.Bounds = New Rectangle(36, 492, 96, 12)
            FlowCalibFun.PageSize = New Size(1100, 850)
            FlowCalibFun.Bounds = New Rectangle(204, 468, 156, 60)
            FlowCalibFun.Name = "Flow_CalibReset"
            EnNum1In.TagName = "EnKFactor_Calc"
            EnNum1In.Bounds = New Rectangle(36, 408, 96, 12)
            EnNum4In.TagName = "EnFlow_CalibReset"
            EnNum4In.Bounds = New Rectangle(36, 504, 96, 12)
            Num1CalibReset.Bounds = New Rectangle(204, 264, 120, 60)
            Num1Out2.TagName = "KFactor_Value"
            Num1Out2.Bounds = New Rectangle(204, 48, 96, 12)
            Num2Out2.TagName = "FlowCalib_Value"
            Num2Out2.Bounds = New Rectangle(204, 60, 96, 12)
            Num2BacCalib.TagName = "KFactor_Value"
            Num2BacCalib.Bounds = New Rectangle(588, 156, 96, 12)
            Num1BacCalib.TagName = "FlowCalib_Value"
            Num1BacCalib.Bounds = New Rectangle(36, 216, 96, 12)
            FlowMax.Bounds = New Rectangle(204, 120, 96, 60)
            DiffPressConst.Bounds = New Rectangle(36, 156, 96, 12)

            ' All outer shapes are added to this block's Shapes; the nested blocks fill their own
            ' Shapes below.
            Me.Shapes.Add(SqrtCalc)
            Me.Shapes.Add(Flow)
            Me.Shapes.Add(Num4CalcReset)
            Me.Shapes.Add(Num4_CalcResetZero)
            Me.Shapes.Add(SqrtTagOut)
            Me.Shapes.Add(Num4CalcVal)
            Me.Shapes.Add(SqrtTagIn)
            Me.Shapes.Add(Num1Out)
            Me.Shapes.Add(Num2Out)
            Me.Shapes.Add(Num2Bac)
            Me.Shapes.Add(FlowCalibZero)
            Me.Shapes.Add(Num2VarIn)
            Me.Shapes.Add(AndFlowCalibZero)
            Me.Shapes.Add(EnNum4Out)
            Me.Shapes.Add(FlowCalibTagIn)
            Me.Shapes.Add(EnNum1Out)
            Me.Shapes.Add(FlowCalibNum1In)
            Me.Shapes.Add(FlowCalibFun)
            Me.Shapes.Add(EnNum1In)
            Me.Shapes.Add(EnNum4In)
            Me.Shapes.Add(Num1CalibReset)
            Me.Shapes.Add(Num1Out2)
            Me.Shapes.Add(Num2Out2)
            Me.Shapes.Add(Num2BacCalib)
            Me.Shapes.Add(Num1BacCalib)
            Me.Shapes.Add(FlowMax)
            Me.Shapes.Add(DiffPressConst)

            '----------------------------------------------------------------------------
            '-----------------------Inner I.C KFactor_Calc---------------------------------------
            Dim SqrtDiv = New Blocks.Divide()
            ' Inside KFactor_Calc, FlowCalib is divided by SqrtDP and the result is written to the
            ' analog value named "KFactor"; for example, 1000 / 2 = 500, which reproduces a flow
            ' of 1000 at that pressure.
            Dim OutResultNum4 = New GenericBacnetIPAnalogValue()
            Dim SixteenNum4 = New Blocks.InternalConstantNumeric()

            'Link
            CreateLink(SqrtDiv.OutputPorts("Output"), OutResultNum4.InputPorts("Input"))
            CreateLink(SixteenNum4.OutputPorts("Output"), OutResultNum4.InputPorts("Priority"))
            ' The nested block's exported inputs act as pass-throughs, carrying the outer tag
            ' values to the inner Divide and to the object number.
            CreateLink(Num4CalcVal.InputPorts("FlowCalib"), SqrtDiv.InputPorts("Input1"))
            CreateLink(Num4CalcVal.InputPorts("SqrtDP"), SqrtDiv.InputPorts("Input2"))
            ' The BACnet object number comes from the KFactorNum input, through the "KFactor_Num"
            ' tag.
            CreateLink(Num4CalcVal.InputPorts("KFactorNum"), OutResultNum4.InputPorts("Number"))

            'Bounds
            SqrtDiv.Bounds = New Rectangle(252, 60, 96, 60)
            OutResultNum4.Bounds = New Rectangle(564, 48, 132, 72)
            OutResultNum4.Name = "KFactor"
            ' This constant feeds the Priority input, so the write uses priority 16.
            SixteenNum4.SingleValue = 16.0F
            SixteenNum4.Bounds = New Rectangle(396, 96, 96, 12)

            'Add
            Num4CalcVal.Shapes.Add(SqrtDiv)
            Num4CalcVal.Shapes.Add(OutResultNum4)
            Num4CalcVal.Shapes.Add(SixteenNum4)

            '-----------------------Inner I.C Flow_CalibReset---------------------------------------
            Dim SixteenCalibNum4 = New Blocks.InternalConstantNumeric()
            ' Inside Flow_CalibReset, the SixteenCalibNum4 constant, whose value is not set here,
            ' is written to the "Flow_Calib" analog value numbered by FlowCalibNum, at priority
            ' 16.
            Dim OutResultCalibNum4 = New GenericBacnetIPAnalogValue()
            Dim SixteenCalibNum4Var = New Blocks.InternalConstantNumeric()

            'Link
            CreateLink(SixteenCalibNum4.OutputPorts("Output"), OutResultCalibNum4.InputPorts("Input"))
            CreateLink(SixteenCalibNum4Var.OutputPorts("Output"), OutResultCalibNum4.InputPorts("Priority"))
            ' The object number comes from the FlowCalibNum input, through the "FlowCalib_Num"
            ' tag.
            CreateLink(FlowCalibFun.InputPorts("FlowCalibNum"), OutResultCalibNum4.InputPorts("Number"))

            'Bounds
            SixteenCalibNum4.Bounds = New Rectangle(396, 168, 96, 12)
            OutResultCalibNum4.Bounds = New Rectangle(564, 132, 132, 72)
            OutResultCalibNum4.Name = "Flow_Calib"
            SixteenCalibNum4Var.SingleValue = 16.0F
            SixteenCalibNum4Var.Bounds = New Rectangle(396, 180, 96, 12)

            'Add
            FlowCalibFun.Shapes.Add(SixteenCalibNum4)
            FlowCalibFun.Shapes.Add(OutResultCalibNum4)
            FlowCalibFun.Shapes.Add(SixteenCalibNum4Var)

        End Sub

        ''' <summary>
        ''' The constructor of the new instance rebuilds the full inner diagram, so only this
        ''' block's own properties need copying.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim copy As New BacnetIPFlowCalculation()
            CopyShapeProperties(copy)
            Return copy
        End Function

    End Class

End Namespace
