' Builds a ramp-limiting block: the output follows the Input port, but when Enable is set it moves
' toward Input by a bounded step per pass and never overshoots it. CreateBlocks wires a fixed
' inner diagram. A timer-driven sub-block (oInputSc) yields an elapsed count. That count, scaled
' by the selected up or down percentage, feeds oRampSc, which divides it by the selected time
' times a time-base constant and carries the remainder between passes. The output feeds back to
' pick direction and clamp. The TimeBase property drives that constant through
' AssignConstantValues, called at build time and on each TimeBase change.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Configuration


Namespace Shapes.Blocks

#Region " Ramp "

    ''' <summary>
    ''' Composite block whose inner diagram is built entirely in code by CreateBlocks rather than
    ''' stored. It owns one internal timer resource index that it shares with its two inner timer
    ''' blocks, which is why it implements ISelfResourceManageable.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("Lon"), ContextualHelp(114)>
    Public Class Ramp
        Inherits CompositeBlock
        Implements ISelfResourceManageable

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Ramp"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("Ramp")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

        ''' <summary>
        ''' Gets the property holding the internal timer resource dynamic block index.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property InternalTimerIndexProperty As LimitedResourceProperty
            Get
                ' Looks up by name the property that CreateProperties adds, so the name strings
                ' must stay in step; the cast assumes it is a LimitedResourceProperty.
                Return CType(Properties.Item("InternalTimerIndex"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the dynamic internal timer block index assigned to this block.
        ''' </summary>
        <Browsable(False)>
        Public Property InternalTimerIndex() As Integer
            Get
                ' Both inner InternalTimer blocks have their IndexProperty linked to this
                ' property, so changing it moves both timers together.
                Return CInt(InternalTimerIndexProperty.Value)
            End Get
            Set(ByVal value As Integer)
                InternalTimerIndexProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Not serialized, so both constructors set it back to True after creation or
        ''' deserialization.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean

        ''' <summary>
        ''' Indicates whether this block handles automatically the internal resource of the block. 
        ''' </summary>
        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the property holding the time base used for the ramp time.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property TimeBaseProperty As IntegerProperty
            Get
                ' The time base is stored as an integer property; TimeBase below casts it to and
                ' from the enum, with 0 meaning Second.
                Return CType(Properties.Item("TimeBase"), IntegerProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the time base applied to the ramp up and ramp down times.
        ''' </summary>
        ''' <remarks>
        ''' Valid values are 'Second', 'Minute' and 'Hour' => Default Second
        ''' </remarks>
        <DCDescription("Ramp_TimeBase_DescriptionAttribute"),
        DCCategory("General_CategoryAttribute_Design"),
        DefaultValue(GetType(TimeBase), "Second")>
        Public Property TimeBase() As TimeBase
            Get
                ' Any stored integer outside the three enum members casts without error, but
                ' AssignConstantValues then leaves the time-base constant unchanged.
                Return CType(TimeBaseProperty.Value, TimeBase)
            End Get
            Set(ByVal value As TimeBase)
                TimeBaseProperty.Value = value
            End Set
        End Property

        ' Constructor
        ''' <summary>
        ''' Creates a new instance of the Ramp class.
        ''' </summary>
        Public Sub New()
            ' Set before the inner diagram is built, because this field is not serialized and has
            ' no other initializer.
            m_ResourceManagementEnabled = True
            ' CreateBlocks ends by calling AssignConstantValues, which reads TimeBase, so the
            ' properties from CreateProperties must already exist here.
            CreateBlocks()
            Width = 156
        End Sub

        ' Constructor used for serialization.
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' The base deserialization restores the stored properties first, so the rebuilt
            ' diagram below picks up the restored TimeBase.
            MyBase.New(info, context)
            m_ResourceManagementEnabled = True
            ' The inner blocks and m_InternalConstant are not taken from the stream; they are
            ' recreated here. Without this call, m_InternalConstant would stay Nothing and
            ' TimeBase changes would have no effect.
            CreateBlocks()
        End Sub

        ' Creates the block properties.
        Protected Overrides Sub CreateProperties()
            ' Index of one InternalTimerResource; CreateBlocks links both inner timers to this
            ' property so they use the same index.
            Properties.Add(New LimitedResourceProperty("InternalTimerIndex", GetType(InternalTimerResource)))
            ' Starts at 0, which the enum mapping in CreateBlocks lists as Second, matching the
            ' DefaultValue attribute on TimeBase.
            Properties.Add(New IntegerProperty("TimeBase", 0, 0))
        End Sub

#Region " Create Blocks "

        ' Creates the internal blocks.
        Public Sub CreateBlocks()
            PageSize = New Size(1200, 850)

            ' Blocks for the outer page: selection of up or down inputs, scaling, clamping and the
            ' Enable bypass, plus the two sub-composites.
            Dim oInputSc As New SimpleCompositeBlock
            Dim oInputTimeSw As New Switch
            Dim oInputPercentSw As New Switch
            Dim oInputTimeMpy As New Multiply
            Dim oInputGT As New GreaterThan
            Dim oInputTimeAdd As New Add
            Dim oInputPercentMax As New Maximum
            Dim oInputPercentMin As New Minimum
            Dim oInputTimeOrPercentSw As New Switch
            Dim oInputTimeOrPercentSub As New Subtract
            Dim oInputTimeOrPercentEnableSw As New Switch
            Dim oInputPercentToTimeMpy As New Multiply
            Dim oTimeBase As New InternalConstantNumeric
            ' Kept in a field so AssignConstantValues can rewrite its value whenever TimeBase
            ' changes.
            Me.m_InternalConstant = oTimeBase
            Dim oPercentToTimeMpy As New Multiply
            ' Constant 0.01 that scales the elapsed count from oInputSc before it is multiplied by
            ' the selected percentage.
            Dim oFF As New InternalConstantNumeric

            ' The blocks that compute the direction code fed to oRampSc's UpDown input: 1 when
            ' rising, 2 when falling, 0 when level.
            Dim oRampSc As New SimpleCompositeBlock
            ' Although named like a greater-than, this is a LessThan: it is true when Input is
            ' below the current output, meaning the ramp goes down.
            Dim oNormalModeGT As New LessThan
            Dim oNormalModeShift As New LeftShift
            Dim oTo1Const As New InternalConstantNumeric
            Dim oDiscreteRamp As New Add

            ' Creates the block input and outputs.
            CreateExportedInput("Input", PortType.[Numeric], New Point(36, 588))
            CreateExportedInput("RampUp%", PortType.[Numeric], New Point(36, 84))
            CreateExportedInput("RampUpTm", PortType.[Numeric], New Point(36, 276))
            CreateExportedInput("RampDown%", PortType.[Numeric], New Point(36, 108))
            CreateExportedInput("RampDownTm", PortType.[Numeric], New Point(36, 300))
            CreateExportedInput("Enable", PortType.[Numeric], New Point(36, 768))
            CreateExportedOutput("Output", PortType.Numeric, New Point(1116, 744))

            ' RecurOut is linked back to RecurIn, so the value computed in one pass is read as
            ' RecurIn in the next.
            oInputSc.CreateExportedInput("RecurIn", PortType.Numeric, New Point(60, 168))
            oInputSc.CreateExportedOutput("Output", PortType.Numeric, New Point(924, 168))
            oInputSc.CreateExportedOutput("RecurOut", PortType.[Numeric], New Point(924, 276))

            ' RemIn and LastDiv are fed from RemOut and DivOut, so oRampSc carries its remainder
            ' and last divisor from one pass to the next.
            oRampSc.CreateExportedInput("Input", PortType.Numeric, New Point(24, 372))
            oRampSc.CreateExportedInput("Divisor", PortType.Numeric, New Point(24, 708))
            oRampSc.CreateExportedInput("UpDown", PortType.Numeric, New Point(24, 144))
            oRampSc.CreateExportedInput("RemIn", PortType.Numeric, New Point(24, 84))
            oRampSc.CreateExportedInput("LastDiv", PortType.Numeric, New Point(24, 204))
            oRampSc.CreateExportedOutput("Output", PortType.Numeric, New Point(1320, 504))
            oRampSc.CreateExportedOutput("RemOut", PortType.Numeric, New Point(1320, 348))
            oRampSc.CreateExportedOutput("DivOut", PortType.Numeric, New Point(1320, 636))

            ' Creates internal links.
            CreateLink(oInputSc.OutputPorts("RecurOut"), oInputSc.InputPorts("RecurIn"))
            ' Elapsed count times 0.01 (oFF), later multiplied by the selected percentage.
            CreateLink(oInputSc.OutputPorts("Output"), oPercentToTimeMpy.InputPorts("Input1"))
            ' Selected percentage times the scaled elapsed count becomes the amount oRampSc
            ' divides into steps.
            CreateLink(oInputTimeSw.OutputPorts("Output"), oInputTimeMpy.InputPorts("Input1"))
            CreateLink(oInputPercentSw.OutputPorts("Output"), oInputPercentToTimeMpy.InputPorts("Input1"))
            CreateLink(oInputTimeMpy.OutputPorts("Output"), oRampSc.InputPorts("Input"))
            ' oInputGT is true when Input is above the current output. The same signal picks the
            ' up or down inputs, chooses between the Min and Max clamps, and adds 1 to the
            ' direction code.
            CreateLink(oInputGT.OutputPorts("Output"), oInputTimeSw.InputPorts("Select"))
            CreateLink(oInputGT.OutputPorts("Output"), oInputPercentSw.InputPorts("Select"))
            CreateLink(oInputGT.OutputPorts("Output"), oInputTimeOrPercentSw.InputPorts("Select"))
            CreateLink(oInputGT.OutputPorts("Output"), oDiscreteRamp.InputPorts("Input2"))
            ' Rising case: output plus step, then Min with Input. For example, Input 100, output
            ' 90 and step 15 give Min(100, 105) = 100, so the output stops at Input.
            CreateLink(oInputTimeAdd.OutputPorts("Output"), oInputPercentMin.InputPorts("Input2"))
            CreateLink(oInputPercentMax.OutputPorts("Output"), oInputTimeOrPercentSw.InputPorts("Off"))
            CreateLink(oInputPercentMin.OutputPorts("Output"), oInputTimeOrPercentSw.InputPorts("On"))
            ' When Enable is off, the switch passes Input straight through, bypassing all ramp
            ' logic; when on, it passes the clamped ramp value.
            CreateLink(oInputTimeOrPercentSw.OutputPorts("Output"), oInputTimeOrPercentEnableSw.InputPorts("On"))
            CreateLink(oInputTimeOrPercentSub.OutputPorts("Output"), oInputPercentMax.InputPorts("Input1"))
            ' The final output feeds back into both comparisons and both the Add and Subtract, so
            ' each pass steps from the previous pass's output.
            CreateLink(oInputTimeOrPercentEnableSw.OutputPorts("Output"), oInputGT.InputPorts("Input2"))
            CreateLink(oInputTimeOrPercentEnableSw.OutputPorts("Output"), oInputTimeAdd.InputPorts("Input1"))
            CreateLink(oInputTimeOrPercentEnableSw.OutputPorts("Output"), oInputTimeOrPercentSub.InputPorts("Input1"))
            CreateLink(oInputTimeOrPercentEnableSw.OutputPorts("Output"), OutputPorts("Output"))
            CreateLink(oInputTimeOrPercentEnableSw.OutputPorts("Output"), oNormalModeGT.InputPorts("Input2"))
            ' Divisor = selected time × time-base constant. For example, RampUpTm 5 with TimeBase
            ' Minute gives 5 × 0.6 = 3.0.
            CreateLink(oInputPercentToTimeMpy.OutputPorts("Output"), oRampSc.InputPorts("Divisor"))
            CreateLink(oTimeBase.OutputPorts("Output"), oInputPercentToTimeMpy.InputPorts("Input2"))
            CreateLink(oPercentToTimeMpy.OutputPorts("Output"), oInputTimeMpy.InputPorts("Input2"))
            CreateLink(oFF.OutputPorts("Output"), oPercentToTimeMpy.InputPorts("Input2"))
            ' Remainder and packed divisor/direction are fed back so the next pass can rescale the
            ' leftover instead of dropping it.
            CreateLink(oRampSc.OutputPorts("RemOut"), oRampSc.InputPorts("RemIn"))
            CreateLink(oRampSc.OutputPorts("DivOut"), oRampSc.InputPorts("LastDiv"))
            ' The step from oRampSc is subtracted for the falling branch and added for the rising
            ' branch, then clamped against Input.
            CreateLink(oRampSc.OutputPorts("Output"), oInputTimeOrPercentSub.InputPorts("Input2"))
            CreateLink(oRampSc.OutputPorts("Output"), oInputTimeAdd.InputPorts("Input2"))
            ' Shifting the less-than result left by oTo1Const (1 bit) turns true into 2, so adding
            ' oInputGT gives 1 when rising, 2 when falling and 0 when level.
            CreateLink(oNormalModeGT.OutputPorts("Output"), oNormalModeShift.InputPorts("Input"))
            CreateLink(oNormalModeShift.OutputPorts("Output"), oDiscreteRamp.InputPorts("Input1"))
            CreateLink(oTo1Const.OutputPorts("Output"), oNormalModeShift.InputPorts("Bits"))
            CreateLink(oDiscreteRamp.OutputPorts("Output"), oRampSc.InputPorts("UpDown"))

            CreateLink(InputPorts("Input"), oInputGT.InputPorts("Input1"))
            CreateLink(InputPorts("Input"), oInputPercentMin.InputPorts("Input1"))
            CreateLink(InputPorts("Input"), oInputTimeOrPercentEnableSw.InputPorts("Off"))
            CreateLink(InputPorts("Input"), oInputPercentMax.InputPorts("Input2"))
            CreateLink(InputPorts("Input"), oNormalModeGT.InputPorts("Input1"))
            ' The percentage inputs go to oInputTimeSw and the time inputs to oInputPercentSw.
            ' Each switch takes the up value when oInputGT is true and the down value otherwise.
            CreateLink(InputPorts("RampUp%"), oInputTimeSw.InputPorts("On"))
            CreateLink(InputPorts("RampUpTm"), oInputPercentSw.InputPorts("On"))
            CreateLink(InputPorts("RampDown%"), oInputTimeSw.InputPorts("Off"))
            CreateLink(InputPorts("RampDownTm"), oInputPercentSw.InputPorts("Off"))
            ' Enable drives only the final bypass switch; the rest of the diagram keeps computing
            ' either way.
            CreateLink(InputPorts("Enable"), oInputTimeOrPercentEnableSw.InputPorts("Select"))

            oInputSc.PageSize = New Size(1100, 850)

            ' Sets the composite and internal blocks bounds.
            oInputSc.Bounds = New Rectangle(264, 156, 96, 60)
            oInputTimeSw.Bounds = New Rectangle(264, 60, 84, 72)
            oInputPercentSw.Bounds = New Rectangle(264, 264, 84, 72)
            oInputTimeMpy.Bounds = New Rectangle(516, 60, 84, 60)
            oInputGT.Bounds = New Rectangle(144, 612, 84, 60)
            oInputTimeAdd.Bounds = New Rectangle(780, 408, 84, 60)
            oInputPercentMax.Bounds = New Rectangle(900, 552, 84, 60)
            oInputPercentMin.Bounds = New Rectangle(900, 348, 84, 60)
            oInputTimeOrPercentSw.Bounds = New Rectangle(1020, 540, 84, 72)
            oInputTimeOrPercentSub.Bounds = New Rectangle(780, 492, 84, 60)
            oInputTimeOrPercentEnableSw.Bounds = New Rectangle(144, 720, 84, 72)
            oInputPercentToTimeMpy.Bounds = New Rectangle(384, 264, 84, 60)
            ' Initial value matches Second; AssignConstantValues at the end of CreateBlocks
            ' overwrites it from the current TimeBase.
            oTimeBase.SingleValue = 0.01
            ' The description text repeats the same Second/Minute/Hour to 0.01/0.60/36.00 mapping
            ' that AssignConstantValues applies in code. Keep the two in step if either changes.
            oTimeBase.Description = _
                "Prop:Name=TimeBase;" & Environment.NewLine & _
                "DefaultValue=Second;" & Environment.NewLine & _
                "Description=Time base for the ramp up & down time;" & Environment.NewLine & _
                "Browsable=True;" & Environment.NewLine & _
                "DataType=Enum:TimeBase(Second:0, Minute:1, Hour:2);" & Environment.NewLine & _
                "LinkType=Conditional;" & Environment.NewLine & _
                "Condition=" & Environment.NewLine & _
                "If Me.TimeBase = TimeBase.Second Then" & Environment.NewLine & _
                    "<varName>.Value = 0.01" & Environment.NewLine & _
                "ElseIf Me.TimeBase = TimeBase.Minute Then" & Environment.NewLine & _
                    "<varName>.Value = 0.60" & Environment.NewLine & _
                "ElseIf Me.TimeBase = TimeBase.Hour Then" & Environment.NewLine & _
                    "<varName>.Value = 36.00" & Environment.NewLine & _
                "End If" & Environment.NewLine
            oTimeBase.Bounds = New Rectangle(300, 348, 48, 12)
            oPercentToTimeMpy.Bounds = New Rectangle(396, 156, 84, 60)
            ' Fixed scale for the elapsed count; it does not depend on TimeBase.
            oFF.SingleValue = 0.01
            oFF.Bounds = New Rectangle(312, 228, 48, 12)

            oRampSc.PageSize = New Size(1400, 850)
            oRampSc.Bounds = New Rectangle(636, 252, 96, 96)
            oNormalModeGT.Bounds = New Rectangle(144, 504, 84, 60)
            oNormalModeShift.Bounds = New Rectangle(264, 504, 84, 60)
            ' Shift count of 1 used to turn the falling flag into the value 2.
            oTo1Const.SingleValue = 1
            oTo1Const.Bounds = New Rectangle(180, 576, 48, 12)
            oDiscreteRamp.Bounds = New Rectangle(384, 504, 96, 60)

            ' Adds the blocks to the page.
            Shapes.Add(oInputSc)
            Shapes.Add(oInputTimeSw)
            Shapes.Add(oInputPercentSw)
            Shapes.Add(oInputTimeMpy)
            Shapes.Add(oInputGT)
            Shapes.Add(oInputTimeAdd)
            Shapes.Add(oInputPercentMax)
            Shapes.Add(oInputPercentMin)
            Shapes.Add(oInputTimeOrPercentSw)
            Shapes.Add(oInputTimeOrPercentSub)
            Shapes.Add(oInputTimeOrPercentEnableSw)
            Shapes.Add(oInputPercentToTimeMpy)
            Shapes.Add(oTimeBase)
            Shapes.Add(oPercentToTimeMpy)
            Shapes.Add(oFF)

            Shapes.Add(oRampSc)
            Shapes.Add(oNormalModeGT)
            Shapes.Add(oNormalModeShift)
            Shapes.Add(oTo1Const)
            Shapes.Add(oDiscreteRamp)

            ' Creates the resources. The internal timer indexes are managed by this block.
            Dim oEnableTimer As New InternalTimer
            ' Self-management is turned off so this timer does not take an index of its own; it
            ' uses the Ramp's index through the link below.
            CType(oEnableTimer, ISelfResourceManageable).ResourceManagementEnabled = False
            ' Links the timer's index to the Ramp's InternalTimerIndex property, so the Ramp
            ' manages one index for both inner timers.
            Me.InternalTimerIndexProperty.AddLinkedProperty(oEnableTimer.IndexProperty)

            Dim oRampSub As Subtract
            Dim oRampMax As InternalConstantNumeric
            Dim oRampLT As LessThan
            Dim oRampMod As Switch
            Dim oIsZero As InternalConstantNumeric
            Dim oIf2 As SimpleConditionalBlock

            oRampSub = New Subtract
            oRampMax = New InternalConstantNumeric
            oRampLT = New LessThan
            oRampMod = New Switch
            oIsZero = New InternalConstantNumeric
            oIf2 = New SimpleConditionalBlock

            CreateLink(oEnableTimer.OutputPorts("Output"), oRampLT.InputPorts("Input1"))
            CreateLink(oEnableTimer.OutputPorts("Output"), oRampMod.InputPorts("Off"))
            CreateLink(oEnableTimer.OutputPorts("Output"), oRampSub.InputPorts("Input2"))
            ' Output is the previous pass's RecurOut minus the current timer reading, i.e. the
            ' count elapsed since then.
            CreateLink(oRampSub.OutputPorts("Output"), oInputSc.OutputPorts("Output"))
            CreateLink(oRampMax.OutputPorts("Output"), oRampLT.InputPorts("Input2"))
            ' The timer-below-65500 test both enables oIf2 and selects what RecurOut carries
            ' forward.
            CreateLink(oRampLT.OutputPorts("Output"), oIf2.InputPorts("Enabled"))
            CreateLink(oRampLT.OutputPorts("Output"), oRampMod.InputPorts("Select"))
            ' RecurOut is 65535 when the timer reads below 65500, otherwise the timer reading
            ' itself, so the next pass subtracts from that value.
            CreateLink(oRampMod.OutputPorts("Output"), oInputSc.OutputPorts("RecurOut"))
            CreateLink(oIsZero.OutputPorts("Output"), oRampMod.InputPorts("On"))
            CreateLink(oInputSc.InputPorts("RecurIn"), oRampSub.InputPorts("Input1"))

            oEnableTimer.Bounds = New Rectangle(240, 264, 108, 48)
            oRampSub.Bounds = New Rectangle(432, 144, 84, 60)
            ' Threshold below which the timer is reloaded through oIf2 and RecurOut is set to
            ' 65535.
            oRampMax.SingleValue = 65500
            oRampMax.Bounds = New Rectangle(300, 408, 48, 12)
            oRampLT.Bounds = New Rectangle(432, 372, 84, 60)
            oRampMod.Bounds = New Rectangle(600, 252, 84, 72)
            ' Value carried in RecurOut when the threshold test is true; it equals the value
            ' oRampTimer is given.
            oIsZero.SingleValue = 65535
            oIsZero.Bounds = New Rectangle(468, 276, 48, 12)
            oIf2.PageSize = New Size(1100, 850)
            oIf2.Bounds = New Rectangle(600, 372, 144, 48)
            ' These blocks live on oInputSc's own page, so their links refer to oInputSc's ports
            ' rather than the Ramp's.
            oInputSc.Shapes.Add(oEnableTimer)
            oInputSc.Shapes.Add(oRampSub)
            oInputSc.Shapes.Add(oRampMax)
            oInputSc.Shapes.Add(oRampLT)
            oInputSc.Shapes.Add(oRampMod)
            oInputSc.Shapes.Add(oIsZero)
            oInputSc.Shapes.Add(oIf2)

            ' Creates the resources. The internal timer indexes are managed by this block.
            Dim oRampTimer As New InternalTimer
            ' Second timer on the same shared index, also with self-management off so it does not
            ' get a separate index.
            CType(oRampTimer, ISelfResourceManageable).ResourceManagementEnabled = False
            Me.InternalTimerIndexProperty.AddLinkedProperty(oRampTimer.IndexProperty)

            Dim oTimerIncrement As InternalConstantNumeric
            oTimerIncrement = New InternalConstantNumeric

            ' Constant 65535 feeds the timer block inside oIf2, which runs under the control of
            ' oRampLT through the Enabled input.
            CreateLink(oTimerIncrement.OutputPorts("Output"), oRampTimer.InputPorts("Input"))

            oRampTimer.Bounds = New Rectangle(456, 180, 108, 48)
            oTimerIncrement.SingleValue = 65535
            oTimerIncrement.Bounds = New Rectangle(384, 204, 48, 12)
            ' Placed inside oIf2, so this timer is gated by the Enabled input driven by oRampLT.
            oIf2.Shapes.Add(oRampTimer)
            oIf2.Shapes.Add(oTimerIncrement)

#Region " RampSc "

            ' Creates the internal shapes
            Dim oRateMpy As Multiply
            ' Inner blocks of oRampSc: divide the incoming amount into a step and a remainder, and
            ' rescale the carried remainder when the divisor changes.
            Dim oRateDiv As Divide
            Dim oRateSub As Subtract
            Dim oRateAdd As Add
            Dim oLastDivMpy As Multiply
            Dim oLastDivDiv As Divide
            Dim oLastDivSw As Switch
            Dim oRemSw As Switch
            Dim oLastDivShift As RightShift
            Dim oFromMin2Const As InternalConstantNumeric
            Dim oDividerConst As InternalConstantNumeric
            Dim oDividerAnd As BitwiseAnd
            Dim oRemConst As InternalConstantNumeric
            Dim oLastDivOr As BitwiseOr
            Dim oOrShift As LeftShift
            Dim oOrShiftConst As InternalConstantNumeric
            Dim oLastDivBump As Multiply
            Dim oBumpClk As InternalConstantNumeric
            Dim oRemTestNE As NotEqual
            Dim oLastDivTestNE As NotEqual
            Dim oToZeroConst As InternalConstantNumeric
            Dim oRate As Absolute

            oRateMpy = New Multiply
            oRateDiv = New Divide
            oRateSub = New Subtract
            oRateAdd = New Add
            oLastDivMpy = New Multiply
            oLastDivDiv = New Divide
            oLastDivSw = New Switch
            oRemSw = New Switch
            oLastDivShift = New RightShift
            oFromMin2Const = New InternalConstantNumeric
            oDividerConst = New InternalConstantNumeric
            oDividerAnd = New BitwiseAnd
            oRemConst = New InternalConstantNumeric
            oLastDivOr = New BitwiseOr
            oOrShift = New LeftShift
            oOrShiftConst = New InternalConstantNumeric
            oLastDivBump = New Multiply
            oBumpClk = New InternalConstantNumeric
            oRemTestNE = New NotEqual
            oLastDivTestNE = New NotEqual
            oToZeroConst = New InternalConstantNumeric
            oRate = New Absolute

            ' Creates the links
            CreateLink(oRateMpy.OutputPorts("Output"), oRateSub.InputPorts("Input2"))
            ' RateDiv = (rescaled carried remainder + Input) / Divisor.
            CreateLink(oRateDiv.OutputPorts("Output"), oRateMpy.InputPorts("Input1"))
            ' The step leaving oRampSc is the absolute value of the quotient; the outer Add or
            ' Subtract supplies the sign.
            CreateLink(oRateDiv.OutputPorts("Output"), oRate.InputPorts("Input"))
            ' RateSub = RateAdd − (RateAdd / Divisor) × Divisor. It is non-zero only when Divide
            ' drops a fractional part, e.g. 55 and 20 with a quotient of 2 leave 15.
            CreateLink(oRateSub.OutputPorts("Output"), oLastDivSw.InputPorts("On"))
            CreateLink(oRateAdd.OutputPorts("Output"), oRateDiv.InputPorts("Input1"))
            CreateLink(oRateAdd.OutputPorts("Output"), oRateSub.InputPorts("Input1"))
            ' Carried remainder × current Divisor / previous divisor. For example, remainder 6,
            ' previous divisor 12 and new divisor 24 give 12.
            CreateLink(oLastDivMpy.OutputPorts("Output"), oLastDivDiv.InputPorts("Input1"))
            CreateLink(oLastDivDiv.OutputPorts("Output"), oRateAdd.InputPorts("Input1"))
            CreateLink(oLastDivSw.OutputPorts("Output"), oRampSc.OutputPorts("RemOut"))
            ' When Input equals oToZeroConst, RemOut keeps the carried remainder from oRemSw
            ' instead of the newly computed one.
            CreateLink(oRemSw.OutputPorts("Output"), oLastDivSw.InputPorts("Off"))
            CreateLink(oRemSw.OutputPorts("Output"), oLastDivMpy.InputPorts("Input1"))
            ' LastDiv shifted right by 2 bits recovers the previous divisor that was shifted left
            ' by 2 when packed into DivOut.
            CreateLink(oLastDivShift.OutputPorts("Output"), oLastDivDiv.InputPorts("Input2"))
            CreateLink(oFromMin2Const.OutputPorts("Output"), oLastDivShift.InputPorts("Bits"))
            CreateLink(oDividerConst.OutputPorts("Output"), oDividerAnd.InputPorts("Input2"))
            ' LastDiv masked by 0.03 is compared with the current direction code times 0.01.
            CreateLink(oDividerAnd.OutputPorts("Output"), oRemTestNE.InputPorts("Input2"))
            ' When the comparison differs, oRemSw replaces the carried remainder with oRemConst,
            ' whose value is left at its default.
            CreateLink(oRemConst.OutputPorts("Output"), oRemSw.InputPorts("On"))
            ' DivOut = (Divisor shifted left 2 bits) OR (direction code × 0.01), so one value
            ' carries both the divisor and the direction into the next pass.
            CreateLink(oLastDivOr.OutputPorts("Output"), oRampSc.OutputPorts("DivOut"))
            CreateLink(oOrShift.OutputPorts("Output"), oLastDivOr.InputPorts("Input2"))
            CreateLink(oOrShiftConst.OutputPorts("Output"), oOrShift.InputPorts("Bits"))
            CreateLink(oLastDivBump.OutputPorts("Output"), oRemTestNE.InputPorts("Input1"))
            CreateLink(oLastDivBump.OutputPorts("Output"), oLastDivOr.InputPorts("Input1"))
            CreateLink(oBumpClk.OutputPorts("Output"), oLastDivBump.InputPorts("Input2"))
            CreateLink(oRemTestNE.OutputPorts("Output"), oRemSw.InputPorts("Select"))
            ' LastDivSw takes the new remainder when Input differs from oToZeroConst (left at its
            ' default value); otherwise it keeps oRemSw's output.
            CreateLink(oLastDivTestNE.OutputPorts("Output"), oLastDivSw.InputPorts("Select"))
            CreateLink(oToZeroConst.OutputPorts("Output"), oLastDivTestNE.InputPorts("Input2"))
            CreateLink(oRate.OutputPorts("Output"), oRampSc.OutputPorts("Output"))

            ' The incoming amount is both added to the rescaled remainder and tested by
            ' oLastDivTestNE.
            CreateLink(oRampSc.InputPorts("Input"), oRateAdd.InputPorts("Input2"))
            CreateLink(oRampSc.InputPorts("Input"), oLastDivTestNE.InputPorts("Input1"))
            ' Divisor feeds the division, the remainder product, the rescale multiply and the
            ' packed DivOut.
            CreateLink(oRampSc.InputPorts("Divisor"), oLastDivMpy.InputPorts("Input2"))
            CreateLink(oRampSc.InputPorts("Divisor"), oRateDiv.InputPorts("Input2"))
            CreateLink(oRampSc.InputPorts("Divisor"), oRateMpy.InputPorts("Input2"))
            CreateLink(oRampSc.InputPorts("Divisor"), oOrShift.InputPorts("Input"))
            ' The direction code scaled by oBumpClk feeds both the packed DivOut and the
            ' direction-change test.
            CreateLink(oRampSc.InputPorts("UpDown"), oLastDivBump.InputPorts("Input1"))
            CreateLink(oRampSc.InputPorts("RemIn"), oRemSw.InputPorts("Off"))
            ' LastDiv is read twice: shifted to recover the old divisor and masked to recover the
            ' old direction bits.
            CreateLink(oRampSc.InputPorts("LastDiv"), oLastDivShift.InputPorts("Input"))
            CreateLink(oRampSc.InputPorts("LastDiv"), oDividerAnd.InputPorts("Input1"))

            ' Sets the shapes location.
            oRateMpy.Bounds = New Rectangle(960, 552, 84, 60)
            oRateDiv.Bounds = New Rectangle(840, 480, 84, 60)
            oRateSub.Bounds = New Rectangle(1080, 408, 84, 60)
            oRateAdd.Bounds = New Rectangle(720, 408, 84, 60)
            oLastDivMpy.Bounds = New Rectangle(480, 204, 84, 60)
            oLastDivDiv.Bounds = New Rectangle(600, 276, 84, 60)
            oLastDivSw.Bounds = New Rectangle(1200, 324, 84, 72)
            oRemSw.Bounds = New Rectangle(360, 48, 84, 72)
            oLastDivShift.Bounds = New Rectangle(108, 288, 84, 60)
            ' Right shift of 2 bits, matching oOrShiftConst's left shift of 2 used when packing
            ' DivOut.
            oFromMin2Const.SingleValue = 2
            oFromMin2Const.Bounds = New Rectangle(24, 324, 48, 12)
            ' Mask applied to LastDiv before comparing it with the scaled direction code.
            oDividerConst.SingleValue = 0.03
            oDividerConst.Bounds = New Rectangle(24, 240, 48, 12)
            oDividerAnd.Bounds = New Rectangle(108, 204, 84, 60)
            oRemConst.Bounds = New Rectangle(276, 72, 48, 12)
            oLastDivOr.Bounds = New Rectangle(1200, 612, 84, 60)
            oOrShift.Bounds = New Rectangle(1080, 684, 84, 60)
            ' Left shift of 2 bits applied to Divisor before the direction code is ORed in.
            oOrShiftConst.SingleValue = 2
            oOrShiftConst.Bounds = New Rectangle(996, 720, 48, 12)
            oLastDivBump.Bounds = New Rectangle(108, 120, 84, 60)
            ' Scale applied to the direction code before it is compared and packed.
            oBumpClk.SingleValue = 0.01
            oBumpClk.Bounds = New Rectangle(24, 168, 48, 12)
            oRemTestNE.Bounds = New Rectangle(240, 120, 84, 60)
            oLastDivTestNE.Bounds = New Rectangle(480, 348, 84, 60)
            oToZeroConst.Bounds = New Rectangle(408, 384, 48, 12)
            oRate.Bounds = New Rectangle(1200, 480, 84, 48)

            ' Adds the shapes to the page.
            oRampSc.Shapes.Add(oRateMpy)
            ' These blocks sit on oRampSc's page, so their links use oRampSc's exported ports.
            oRampSc.Shapes.Add(oRateDiv)
            oRampSc.Shapes.Add(oRateSub)
            oRampSc.Shapes.Add(oRateAdd)
            oRampSc.Shapes.Add(oLastDivMpy)
            oRampSc.Shapes.Add(oLastDivDiv)
            oRampSc.Shapes.Add(oLastDivSw)
            oRampSc.Shapes.Add(oRemSw)
            oRampSc.Shapes.Add(oLastDivShift)
            oRampSc.Shapes.Add(oFromMin2Const)
            oRampSc.Shapes.Add(oDividerConst)
            oRampSc.Shapes.Add(oDividerAnd)
            oRampSc.Shapes.Add(oRemConst)
            oRampSc.Shapes.Add(oLastDivOr)
            oRampSc.Shapes.Add(oOrShift)
            oRampSc.Shapes.Add(oOrShiftConst)
            oRampSc.Shapes.Add(oLastDivBump)
            oRampSc.Shapes.Add(oBumpClk)
            oRampSc.Shapes.Add(oRemTestNE)
            oRampSc.Shapes.Add(oLastDivTestNE)
            oRampSc.Shapes.Add(oToZeroConst)
            oRampSc.Shapes.Add(oRate)

#End Region

            ' Assign the increment value corresponding to the unit time
            AssignConstantValues()

        End Sub

#End Region

        ' Clone method.
        Public Overrides Function Clone() As Shape
            ' A new Ramp builds its own complete inner diagram in its constructor, so only the
            ' shape properties need copying.
            Dim oNewBlock As New Ramp()
            CopyShapeProperties(oNewBlock)
            Return oNewBlock
        End Function

        ' Property change notification.
        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)

            ' Handles the time base property change.
            If prop Is TimeBaseProperty Then
                ' Refreshes the time-base constant before the base notification runs, so anything
                ' reacting to the change sees the updated divisor scale.
                AssignConstantValues()

            End If

            MyBase.OnPropertyChanged(prop, oldValue, newValue)
        End Sub

        ' Time base constant block.
        <NonSerialized()>
        Private m_InternalConstant As InternalConstantNumeric

        ' Assigns constant values to internal const.
        Private Sub AssignConstantValues()
            ' m_InternalConstant is Nothing until CreateBlocks runs and after deserialization
            ' before it runs again, so calls in that window do nothing.
            If m_InternalConstant IsNot Nothing Then
                ' Maps Second to 0.01, Minute to 0.6 and Hour to 36.0, the same mapping given in
                ' oTimeBase's description. A TimeBase outside these three leaves the value
                ' unchanged.
                If TimeBase = TimeBase.Second Then
                    m_InternalConstant.SingleValue = 0.01F
                ElseIf TimeBase = TimeBase.Minute Then
                    m_InternalConstant.SingleValue = 0.6F
                ElseIf TimeBase = TimeBase.Hour Then
                    m_InternalConstant.SingleValue = 36.0F
                End If
            End If
        End Sub

    End Class

#End Region

End Namespace
