' Builds a VAV actuator control block whose behaviour lives in an inner network of wired blocks
' that CreateBlocks lays out. FlowError turns flow, setpoint, maximum flow and response into
' Error%, a zero-setpoint flag and a signed NextMovement. DamperPosition compares the output with
' feedback, watches a timer and raises step and stop events. Set DamperCmd runs only on those
' events and only after initialisation, and produces the next command and the timer delay. The
' sub-blocks exchange values through name-matched tags, and DamperCmd, TimerDelay and LastFlowDiff
' loop back as inputs. Both constructors call CreateBlocks, and Clone builds a fresh network.
Imports System.Drawing
Imports System.Runtime.Serialization

Imports BraretixControls
Imports Braretix.Gpl.Model.Configuration

Namespace Shapes.Blocks.ShortStack

    ''' <summary>
    ''' Composite VAV block. FlowError turns flow and setpoint into Error% and a movement step.
    ''' DamperPosition decides when a new step is due. Set DamperCmd applies the step to the last
    ''' command, or holds at feedback, or forces 0, and adapts the movement delay between 5 and 300.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("ShortStack"), ContextualHelp(1197)> Public Class ShortStackActuatorControl
        Inherits CompositeBlock
        Implements ISelfResourceManageable

        ''' <summary>
        ''' Returns a fixed literal, so every instance reports the same name whatever its inputs or
        ''' inner settings.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Actuator Control"
            End Get
        End Property

        ''' <summary>
        ''' The icon is looked up under the key "DamperControl". That key differs from the
        ''' programmatic name, so the two can change independently.
        ''' </summary>
        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("DamperControl")
        End Function

        ''' <summary>
        ''' Fixed category, so each instance is listed under VAV.
        ''' </summary>
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.VAV
            End Get
        End Property

        ''' <summary>
        ''' Typed accessor for the entry that CreateProperties adds under
        ''' "InternalTimerResourceIndex". CreateBlocks uses it to link both inner timers'
        ''' IndexProperty, so the entry must already be in Properties when CreateBlocks runs. The
        ''' CType fails on an entry of any other type.
        ''' </summary>
        <ComponentModel.Browsable(False)> Public ReadOnly Property InternalTimerResourceIndexProperty As LimitedResourceProperty
            Get
                Return CType(Properties("InternalTimerResourceIndex"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Integer view of that property's Value, hidden from the property grid like its accessor.
        ''' A value written here goes to the composite property to which both inner timers' index
        ''' properties are linked.
        ''' </summary>
        <ComponentModel.Browsable(False)> Public Property InternalTimerResourceIndex As Integer
            Get
                Return CType(InternalTimerResourceIndexProperty.Value, Integer)
            End Get
            Set(ByVal value As Integer)
                InternalTimerResourceIndexProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Not serialized. The initializer runs in both constructors, so a deserialized block also
        ''' starts with management enabled.
        ''' </summary>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True
        ''' <summary>
        ''' Private explicit implementation, reachable only through an ISelfResourceManageable
        ''' reference, the same way CreateBlocks switches the flag off on the inner timers. It only
        ''' reads and writes the backing field, and nothing in this class reads the flag itself.
        ''' </summary>
        Private Property ISelfResourceManageable_ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Looks the exported output up by name on each call. The port exists only after
        ''' CreateBlocks has run, which is why the public constructor sets its format afterwards.
        ''' </summary>
        <ComponentModel.Browsable(False)> Public ReadOnly Property DamperCmdOutput As IOutputPort
            Get
                Return OutputPorts("DamperCmd")
            End Get
        End Property

        ''' <summary>
        ''' Order matters here: the inner network and its exported ports are created first. The
        ''' output format can only be set once the DamperCmd port exists.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            CreateBlocks()

            Width = 168

            ' DamperCmd is shown with a constant "%" text format, matching its 0..100 range.
            DamperCmdOutput.Format = New ConstantTextFormat("%")

        End Sub

        ''' <summary>
        ''' CreateBlocks runs here as well, so a loaded block gets the same inner network as a new
        ''' one. Width and the "%" format are set only in the public constructor.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            CreateBlocks()

        End Sub

        ''' <summary>
        ''' Registers the one property this class adds, bound to the InternalTimerResource type. The
        ''' name must match the lookup in InternalTimerResourceIndexProperty exactly, or the
        ''' accessor finds nothing.
        ''' </summary>
        Protected Overrides Sub CreateProperties()

            Properties.Add(New LimitedResourceProperty("InternalTimerResourceIndex", GetType(InternalTimerResource)))

        End Sub

        ''' <summary>
        ''' Builds the whole inner network. Tags pair by TagName within each sheet, so renaming one
        ''' side of an Outgoing/Incoming pair silently cuts the link. The port names here, such as
        ''' "Error%" and "Position&amp;Delay", must match exactly wherever they are looked up.
        ''' </summary>
        Public Sub CreateBlocks()

            ' Every PageSize set in this method is 1100 by 850. Each Bounds rectangle is a
            ' position on the sheet the block is added to, not on the top sheet.
            PageSize = New Size(1100, 850)

            ' Top-level blocks. Variable names do not always match the tag a block carries, so
            ' read the TagName assignments to see which incoming and outgoing tags pair up.
            Dim gpl_v_DamperFeedback As New OutgoingTag()
            Dim gpl_sc_Damper_DamperCmd As New SimpleConditionalBlock()
            Dim gpl_v_DamperCmd As New OutgoingTag()
            ' Clamps the raw DamperFeedback input. Every DamperFeedback tag reader sees the
            ' clamped value, while the InitComplete check compares the raw input with -1.
            Dim gpl_cn_Maint_100_0 As New Limit()
            Dim gpl_c_Const_Maint_100_0_Value As New InternalConstantNumeric()
            Dim gpl_c_Const_Maint_100_0_Value_0 As New InternalConstantNumeric()
            Dim gpl_v_Position5_ As New OutgoingTag()
            Dim gpl_l_Or As New [Or]()
            Dim gpl_i_Damper_FlowSP_0 As New IncomingTag()
            Dim gpl_i_Damper_Position_Delay As New IncomingTag()
            Dim gpl_i_Damper_FlowSP_0_0 As New IncomingTag()
            Dim gpl_i_Control_StopMovement As New IncomingTag()
            Dim gpl_i_NextMovement As New IncomingTag()
            Dim gpl_i_LastDamperCmd As New IncomingTag()
            Dim gpl_i_DamperFeedback As New IncomingTag()
            Dim gpl_i_Error_ As New IncomingTag()
            Dim gpl_i_CurPos5 As New IncomingTag()
            Dim gpl_i_StopMvt As New IncomingTag()
            ' Compares the raw feedback, not the clamped tag, with -1. Example: raw -1 gives
            ' false, and raw 0 or 37 gives true. Any raw value other than exactly -1 gives true,
            ' including values the clamp would raise to -1.
            Dim gpl_rel_Maint_NotEqual_1 As New NotEqual()
            Dim gpl_c_Const_Damper_IncValue As New InternalConstantNumeric()
            Dim gpl_v_Stop As New OutgoingTag()
            Dim gpl_l_And As New [And]()
            Dim gpl_i_InitComplete As New IncomingTag()
            Dim gpl_v_InitComplete As New OutgoingTag()
            Dim gpl_i_EnableDamper As New IncomingTag()
            ' FlowError's inner sheet is filled further down. Only its exported ports connect it
            ' to this sheet.
            Dim gpl_se_FlowError As New SimpleCompositeBlock()
            Dim gpl_v_Damper_FlowSP_0 As New OutgoingTag()
            Dim gpl_v_Error As New OutgoingTag()
            Dim gpl_v_NextMovement As New OutgoingTag()
            Dim gpl_i_Cmd As New IncomingTag()
            Dim gpl_i_Feedback As New IncomingTag()
            Dim gpl_v_Damper_Position_Delay As New OutgoingTag()
            Dim gpl_v_InitStopMvt As New OutgoingTag()
            Dim gpl_i_Error_0 As New IncomingTag()
            Dim gpl_v_Delay As New OutgoingTag()
            Dim gpl_i_Delay As New IncomingTag()
            ' Edge detector on InitComplete. Its output feeds the StopMovement Or, so the pass on
            ' which initialisation completes starts with a stop.
            Dim gpl_rf_GetDelay As New RisingEdge()
            Dim gpl_i_InitComplete_0 As New IncomingTag()
            ' Three-input Or whose result becomes the StopMovement tag. Its inputs are the
            ' start-up counter test, InitStopMovement from DamperPosition, and the InitComplete
            ' edge.
            Dim gpl_l_Init_End As New [Or]()
            Dim gpl_i_InitStopMvt As New IncomingTag()
            Dim gpl_v_Stop_1 As New OutgoingTag()
            ' DamperPosition's inner sheet is filled further down. It holds one internal timer
            ' and, inside its SetTimerDelay conditional block, a second one.
            Dim gpl_se_Position As New SimpleCompositeBlock()
            Dim gpl_m_Add_Damper_Increase As New Add()
            Dim gpl_c_Const_Damper_IncStep As New InternalConstantNumeric()
            Dim gpl_rel_ValLow_Pos100 As New LessThan()
            Dim gpl_c_Const_Maint_100_0_Value_1 As New InternalConstantNumeric()
            Dim gpl_sw_Damper_Damper_Cmd_Sw As New Switch()
            Dim gpl_c_Const_Maint_100_0_Value_2 As New InternalConstantNumeric()
            ' Final output switch. Nothing else drives the exported DamperCmd or the DamperCmd
            ' tag, so Set DamperCmd's result reaches them only through this switch's Off side.
            Dim gpl_sw_Damper_Increase As New Switch()
            Dim gpl_c_Const_Maint_100_0_NoValue2 As New InternalConstantNumeric()
            Dim gpl_c_Const_Maint_100_0_Value_3 As New InternalConstantNumeric()
            ' Clamps DamperPos before it can replace the command. Example: 120 gives 100 and -5
            ' gives 0.
            Dim gpl_cn_Pos_0_100 As New Limit()
            Dim gpl_m_Subtract_Damper_Rev As New Subtract()
            Dim gpl_v_FlowDiff As New OutgoingTag()
            Dim gpl_i_FlowDiff As New IncomingTag()
            ' Written from Set DamperCmd's LastFlowDiff output, which copies FlowDiff through when
            ' that block runs. DamperPosition reads it back as its LastFlowDiff input.
            Dim gpl_v_LastFlowDiff As New OutgoingTag()
            Dim gpl_i_Pos_FlowDiff As New IncomingTag()
            Dim gpl_i_Pos_LastFlowDiff As New IncomingTag()
            ' Exported inputs are looked up again by exact name through InputPorts(...) in the
            ' links further down. Renaming one means changing every lookup.
            Me.CreateExportedInput("Flow", PortType.Numeric, New Point(60, 120))
            Me.CreateExportedInput("FlowSP", PortType.Numeric, New Point(60, 132))
            Me.CreateExportedInput("MaxFlowSP", PortType.Numeric, New Point(60, 144))
            Me.CreateExportedInput("DamperResp", PortType.Numeric, New Point(60, 156))
            ' DamperResp may be left unconnected; it then takes the value set on the next line.
            CType(Me.InputPorts("DamperResp"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
            CType(Me.InputPorts("DamperResp"), ExportedInputPort).OptionalValue = CType(15.0!, Single)
            ' The raw feedback goes to two places: the -1..100 clamp that feeds the DamperFeedback
            ' tag, and the NotEqual check that drives InitComplete.
            Me.CreateExportedInput("DamperFeedback", PortType.Numeric, New Point(648, 120))
            Me.CreateExportedInput("ControlMode", PortType.Numeric, New Point(576, 708))
            ' ControlMode is optional and no OptionalValue is set for it here.
            CType(Me.InputPorts("ControlMode"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
            ' Optional like ControlMode, and also given no OptionalValue. Its only consumer is the
            ' 0..100 clamp on the override path.
            Me.CreateExportedInput("DamperPos", PortType.Numeric, New Point(336, 600))
            CType(Me.InputPorts("DamperPos"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
            Me.CreateExportedOutput("DamperCmd", PortType.Numeric, New Point(912, 684))
            ' Set DamperCmd's exported ports. The Enabled port linked further down is not created
            ' here, so it comes with SimpleConditionalBlock itself.
            gpl_sc_Damper_DamperCmd.CreateExportedInput("FlowSP_0", PortType.Numeric, New Point(12, 12))
            gpl_sc_Damper_DamperCmd.CreateExportedInput("StopMovement", PortType.Numeric, New Point(12, 36))
            gpl_sc_Damper_DamperCmd.CreateExportedInput("NextMovement", PortType.Numeric, New Point(12, 24))
            ' LastDamperCmd is fed from the DamperCmd tag. Inside, it goes straight into the step
            ' adder without passing through a local tag.
            gpl_sc_Damper_DamperCmd.CreateExportedInput("LastDamperCmd", PortType.Numeric, New Point(12, 84))
            gpl_sc_Damper_DamperCmd.CreateExportedInput("DamperFeedback", PortType.Numeric, New Point(12, 180))
            gpl_sc_Damper_DamperCmd.CreateExportedInput("Error%", PortType.Numeric, New Point(12, 288))
            ' FlowDiff enters Set DamperCmd only to be passed out again as LastFlowDiff.
            gpl_sc_Damper_DamperCmd.CreateExportedInput("FlowDiff", PortType.Numeric, New Point(12, 456))
            gpl_sc_Damper_DamperCmd.CreateExportedOutput("DamperCmd", PortType.Numeric, New Point(648, 168))
            ' TimerDelay leaves through the TimerDelay tag. DamperPosition reads it and loads it
            ' into its timer.
            gpl_sc_Damper_DamperCmd.CreateExportedOutput("TimerDelay", PortType.Numeric, New Point(948, 372))
            gpl_sc_Damper_DamperCmd.CreateExportedOutput("LastFlowDiff", PortType.Numeric, New Point(180, 456))
            gpl_se_FlowError.CreateExportedInput("Flow", PortType.Numeric, New Point(24, 192))
            gpl_se_FlowError.CreateExportedInput("FlowSP", PortType.Numeric, New Point(24, 120))
            gpl_se_FlowError.CreateExportedInput("MaxFlowSP", PortType.Numeric, New Point(24, 36))
            gpl_se_FlowError.CreateExportedInput("DamperResp", PortType.Numeric, New Point(432, 72))
            ' Each of FlowError's three outputs goes to a top-level tag of the same name. Set
            ' DamperCmd, DamperPosition and the event Or read them through those tags.
            gpl_se_FlowError.CreateExportedOutput("FlowSP_0", PortType.Numeric, New Point(384, 468))
            gpl_se_FlowError.CreateExportedOutput("Error%", PortType.Numeric, New Point(912, 396))
            gpl_se_FlowError.CreateExportedOutput("NextMovement", PortType.Numeric, New Point(912, 540))
            ' DamperPosition's DamperCmd and DamperFeedback inputs come from the top-level tags.
            ' Its comparison therefore uses the final output and the clamped feedback.
            gpl_se_Position.CreateExportedInput("DamperCmd", PortType.Numeric, New Point(24, 72))
            gpl_se_Position.CreateExportedInput("DamperFeedback", PortType.Numeric, New Point(24, 84))
            gpl_se_Position.CreateExportedInput("Error%", PortType.Numeric, New Point(24, 516))
            gpl_se_Position.CreateExportedInput("TimerDelay", PortType.Numeric, New Point(624, 144))
            gpl_se_Position.CreateExportedInput("FlowDiff", PortType.Numeric, New Point(24, 588))
            gpl_se_Position.CreateExportedInput("LastFlowDiff", PortType.Numeric, New Point(24, 660))
            ' All three outputs are events. Position5% and Position&Delay reach the enable Or
            ' directly, while StopMovement first passes through the InitStopMovement tag and the
            ' StopMovement Or.
            gpl_se_Position.CreateExportedOutput("Position5%", PortType.Numeric, New Point(696, 432))
            gpl_se_Position.CreateExportedOutput("Position&Delay", PortType.Numeric, New Point(672, 264))
            gpl_se_Position.CreateExportedOutput("StopMovement", PortType.Numeric, New Point(984, 516))
            ' The delay worked out on a command pass is what DamperPosition then loads into its
            ' timer, through the TimerDelay tag.
            Block.CreateLink(gpl_sc_Damper_DamperCmd.OutputPorts("TimerDelay"), gpl_v_Delay.InputPorts("Input"))
            Block.CreateLink(gpl_sc_Damper_DamperCmd.OutputPorts("DamperCmd"), gpl_sw_Damper_Increase.InputPorts("Off"))
            Block.CreateLink(gpl_sc_Damper_DamperCmd.OutputPorts("LastFlowDiff"), gpl_v_LastFlowDiff.InputPorts("Input"))
            Block.CreateLink(gpl_cn_Maint_100_0.OutputPorts("Output"), gpl_v_DamperFeedback.InputPorts("Input"))
            Block.CreateLink(gpl_c_Const_Maint_100_0_Value.OutputPorts("Output"), gpl_cn_Maint_100_0.InputPorts("High"))
            Block.CreateLink(gpl_c_Const_Maint_100_0_Value_0.OutputPorts("Output"), gpl_cn_Maint_100_0.InputPorts("Low"))
            ' EnableDamperCmd is (StopMovement or FlowSP_0 or Position&Delay or Position5%) and
            ' InitComplete. A new command is worked out only on one of these four events, and
            ' never while InitComplete is false.
            Block.CreateLink(gpl_l_Or.OutputPorts("Output"), gpl_l_And.InputPorts("Input1"))
            ' FlowSP_0 is read here as an event. It is read separately by gpl_i_Damper_FlowSP_0_0
            ' as the zero-command selector, and both readers share the one FlowSP_0 tag.
            Block.CreateLink(gpl_i_Damper_FlowSP_0.OutputPorts("Output"), gpl_l_Or.InputPorts("Input2"))
            Block.CreateLink(gpl_i_Damper_Position_Delay.OutputPorts("Output"), gpl_l_Or.InputPorts("Input3"))
            Block.CreateLink(gpl_i_Damper_FlowSP_0_0.OutputPorts("Output"), gpl_sc_Damper_DamperCmd.InputPorts("FlowSP_0"))
            Block.CreateLink(gpl_i_Control_StopMovement.OutputPorts("Output"), gpl_sc_Damper_DamperCmd.InputPorts("StopMovement"))
            Block.CreateLink(gpl_i_NextMovement.OutputPorts("Output"), gpl_sc_Damper_DamperCmd.InputPorts("NextMovement"))
            Block.CreateLink(gpl_i_LastDamperCmd.OutputPorts("Output"), gpl_sc_Damper_DamperCmd.InputPorts("LastDamperCmd"))
            Block.CreateLink(gpl_i_DamperFeedback.OutputPorts("Output"), gpl_sc_Damper_DamperCmd.InputPorts("DamperFeedback"))
            Block.CreateLink(gpl_i_Error_.OutputPorts("Output"), gpl_sc_Damper_DamperCmd.InputPorts("Error%"))
            Block.CreateLink(gpl_i_CurPos5.OutputPorts("Output"), gpl_l_Or.InputPorts("Input4"))
            ' StopMovement is likewise both an event and a selector. This reader enables the
            ' command block, and gpl_i_Control_StopMovement picks feedback inside it.
            Block.CreateLink(gpl_i_StopMvt.OutputPorts("Output"), gpl_l_Or.InputPorts("Input1"))
            Block.CreateLink(gpl_rel_Maint_NotEqual_1.OutputPorts("Output"), gpl_v_Stop.InputPorts("Input"))
            Block.CreateLink(gpl_c_Const_Damper_IncValue.OutputPorts("Output"), gpl_rel_Maint_NotEqual_1.InputPorts("Input2"))
            Block.CreateLink(gpl_l_And.OutputPorts("Output"), gpl_v_InitComplete.InputPorts("Input"))
            ' Example: raw feedback of -1 together with StopMovement true still gives
            ' EnableDamperCmd false, because InitComplete is false.
            Block.CreateLink(gpl_i_InitComplete.OutputPorts("Output"), gpl_l_And.InputPorts("Input2"))
            ' Set DamperCmd is gated by EnableDamperCmd. NextMovement is added to the last command
            ' only on an enabled pass, not on every scan.
            Block.CreateLink(gpl_i_EnableDamper.OutputPorts("Output"), gpl_sc_Damper_DamperCmd.InputPorts("Enabled"))
            Block.CreateLink(gpl_se_FlowError.OutputPorts("FlowSP_0"), gpl_v_Damper_FlowSP_0.InputPorts("Input"))
            Block.CreateLink(gpl_se_FlowError.OutputPorts("Error%"), gpl_v_Error.InputPorts("Input"))
            Block.CreateLink(gpl_se_FlowError.OutputPorts("NextMovement"), gpl_v_NextMovement.InputPorts("Input"))
            Block.CreateLink(gpl_i_Cmd.OutputPorts("Output"), gpl_se_Position.InputPorts("DamperCmd"))
            Block.CreateLink(gpl_i_Feedback.OutputPorts("Output"), gpl_se_Position.InputPorts("DamperFeedback"))
            Block.CreateLink(gpl_i_Error_0.OutputPorts("Output"), gpl_se_Position.InputPorts("Error%"))
            Block.CreateLink(gpl_i_Delay.OutputPorts("Output"), gpl_se_Position.InputPorts("TimerDelay"))
            Block.CreateLink(gpl_rf_GetDelay.OutputPorts("Output"), gpl_l_Init_End.InputPorts("Input3"))
            ' The rising edge of InitComplete asserts StopMovement for the pass in which feedback
            ' first differs from -1. That pass also enables the command block, so the first
            ' command after initialisation is the measured feedback rather than LastDamperCmd plus
            ' a movement.
            Block.CreateLink(gpl_i_InitComplete_0.OutputPorts("Output"), gpl_rf_GetDelay.InputPorts("Input"))
            ' The only writer of StopMovement on this sheet. Because this Or has three sources,
            ' StopMovement can be true without DamperPosition requesting a stop.
            Block.CreateLink(gpl_l_Init_End.OutputPorts("Output"), gpl_v_Stop_1.InputPorts("Input"))
            Block.CreateLink(gpl_i_InitStopMvt.OutputPorts("Output"), gpl_l_Init_End.InputPorts("Input2"))
            Block.CreateLink(gpl_se_Position.OutputPorts("StopMovement"), gpl_v_InitStopMvt.InputPorts("Input"))
            Block.CreateLink(gpl_se_Position.OutputPorts("Position&Delay"), gpl_v_Damper_Position_Delay.InputPorts("Input"))
            Block.CreateLink(gpl_se_Position.OutputPorts("Position5%"), gpl_v_Position5_.InputPorts("Input"))
            ' Running counter: the adder's output feeds back into its own Input2, so each pass
            ' adds the switch output to the previous total. The switch gives 1 while the total is
            ' below 10 and 0 after that, so the count climbs by one per pass and then holds at 10.
            Block.CreateLink(gpl_m_Add_Damper_Increase.OutputPorts("Output"), gpl_m_Add_Damper_Increase.InputPorts("Input2"))
            Block.CreateLink(gpl_m_Add_Damper_Increase.OutputPorts("Output"), gpl_rel_ValLow_Pos100.InputPorts("Input1"))
            Block.CreateLink(gpl_c_Const_Damper_IncStep.OutputPorts("Output"), gpl_sw_Damper_Damper_Cmd_Sw.InputPorts("On"))
            ' While the counter is below 10, StopMovement is forced on. The command then follows
            ' DamperFeedback instead of stepping, and because StopMovement is also one of the
            ' enable events, the command block runs on every one of those passes.
            Block.CreateLink(gpl_rel_ValLow_Pos100.OutputPorts("Output"), gpl_l_Init_End.InputPorts("Input1"))
            Block.CreateLink(gpl_rel_ValLow_Pos100.OutputPorts("Output"), gpl_sw_Damper_Damper_Cmd_Sw.InputPorts("Select"))
            Block.CreateLink(gpl_c_Const_Maint_100_0_Value_1.OutputPorts("Output"), gpl_rel_ValLow_Pos100.InputPorts("Input2"))
            Block.CreateLink(gpl_sw_Damper_Damper_Cmd_Sw.OutputPorts("Output"), gpl_m_Add_Damper_Increase.InputPorts("Input1"))
            Block.CreateLink(gpl_c_Const_Maint_100_0_Value_2.OutputPorts("Output"), gpl_sw_Damper_Damper_Cmd_Sw.InputPorts("Off"))
            Block.CreateLink(gpl_sw_Damper_Increase.OutputPorts("Output"), OutputPorts("DamperCmd"))
            Block.CreateLink(gpl_sw_Damper_Increase.OutputPorts("Output"), gpl_v_DamperCmd.InputPorts("Input"))
            Block.CreateLink(gpl_c_Const_Maint_100_0_NoValue2.OutputPorts("Output"), gpl_cn_Pos_0_100.InputPorts("High"))
            Block.CreateLink(gpl_c_Const_Maint_100_0_Value_3.OutputPorts("Output"), gpl_cn_Pos_0_100.InputPorts("Low"))
            Block.CreateLink(gpl_cn_Pos_0_100.OutputPorts("Output"), gpl_sw_Damper_Increase.InputPorts("On"))
            ' FlowDiff is Flow minus FlowSP from the raw inputs, with no clamping. Its sign is
            ' opposite to FlowError inside FlowError, which is FlowSP minus Flow. Example: Flow
            ' 270 and FlowSP 300 give FlowDiff -30 and FlowError +30.
            Block.CreateLink(gpl_m_Subtract_Damper_Rev.OutputPorts("Output"), gpl_v_FlowDiff.InputPorts("Input"))
            Block.CreateLink(gpl_i_FlowDiff.OutputPorts("Output"), gpl_sc_Damper_DamperCmd.InputPorts("FlowDiff"))
            Block.CreateLink(gpl_i_Pos_FlowDiff.OutputPorts("Output"), gpl_se_Position.InputPorts("FlowDiff"))
            Block.CreateLink(gpl_i_Pos_LastFlowDiff.OutputPorts("Output"), gpl_se_Position.InputPorts("LastFlowDiff"))
            ' Flow feeds both FlowError and the raw subtraction. FlowError clamps negative flow to
            ' 0 first, but FlowDiff does not. Example: Flow -10 and FlowSP 300 give FlowDiff -310,
            ' while FlowError uses 0 and gets 300.
            Block.CreateLink(InputPorts("Flow"), gpl_se_FlowError.InputPorts("Flow"))
            Block.CreateLink(InputPorts("Flow"), gpl_m_Subtract_Damper_Rev.InputPorts("Input1"))
            Block.CreateLink(InputPorts("FlowSP"), gpl_se_FlowError.InputPorts("FlowSP"))
            ' FlowSP also reaches FlowDiff unclamped. A negative setpoint enters FlowDiff as it
            ' is, while inside FlowError it becomes 0 and sets FlowSP_0.
            Block.CreateLink(InputPorts("FlowSP"), gpl_m_Subtract_Damper_Rev.InputPorts("Input2"))
            Block.CreateLink(InputPorts("MaxFlowSP"), gpl_se_FlowError.InputPorts("MaxFlowSP"))
            Block.CreateLink(InputPorts("DamperResp"), gpl_se_FlowError.InputPorts("DamperResp"))
            ' The clamp output is the DamperFeedback tag. The raw value reaches only the clamp and
            ' the NotEqual check.
            Block.CreateLink(InputPorts("DamperFeedback"), gpl_cn_Maint_100_0.InputPorts("Input"))
            Block.CreateLink(InputPorts("DamperFeedback"), gpl_rel_Maint_NotEqual_1.InputPorts("Input1"))
            ' When ControlMode selects On, DamperPos clamped to 0..100 replaces the computed
            ' command. Both the exported output and the DamperCmd tag take this switch output.
            Block.CreateLink(InputPorts("ControlMode"), gpl_sw_Damper_Increase.InputPorts("Select"))
            Block.CreateLink(InputPorts("DamperPos"), gpl_cn_Pos_0_100.InputPorts("Input"))
            ' Read by gpl_i_DamperFeedback for Set DamperCmd and by gpl_i_Feedback for
            ' DamperPosition.
            gpl_v_DamperFeedback.TagName = "DamperFeedback"
            CType(gpl_v_DamperFeedback, Block).Bounds = New Rectangle(984, 120, 96, 12)
            gpl_sc_Damper_DamperCmd.PageSize = New Size(1100, 850)
            CType(gpl_sc_Damper_DamperCmd, Block).Bounds = New Rectangle(228, 672, 168, 132)
            CType(gpl_sc_Damper_DamperCmd, Block).Name = "Set DamperCmd"
            ' Read back as LastDamperCmd by Set DamperCmd and as DamperCmd by DamperPosition. This
            ' closes the command loop, so each step starts from the previous output.
            gpl_v_DamperCmd.TagName = "DamperCmd"
            CType(gpl_v_DamperCmd, Block).Bounds = New Rectangle(912, 672, 96, 12)
            CType(gpl_cn_Maint_100_0, Block).Bounds = New Rectangle(816, 96, 96, 72)
            gpl_c_Const_Maint_100_0_Value.SingleValue = CType(100.0!, Single)
            CType(gpl_c_Const_Maint_100_0_Value, Block).Bounds = New Rectangle(648, 132, 96, 12)
            ' The lower clamp is -1, not 0, so the -1 value on the raw feedback reaches the
            ' DamperFeedback tag unchanged.
            gpl_c_Const_Maint_100_0_Value_0.SingleValue = CType(-1.0!, Single)
            CType(gpl_c_Const_Maint_100_0_Value_0, Block).Bounds = New Rectangle(648, 144, 96, 12)
            ' Position5% is read only by the event Or on this sheet.
            gpl_v_Position5_.TagName = "Position5%"
            CType(gpl_v_Position5_, Block).Bounds = New Rectangle(456, 216, 96, 12)
            CType(gpl_l_Or, Block).Bounds = New Rectangle(228, 504, 96, 84)
            gpl_i_Damper_FlowSP_0.TagName = "FlowSP_0"
            CType(gpl_i_Damper_FlowSP_0, Block).Bounds = New Rectangle(60, 540, 96, 12)
            gpl_i_Damper_Position_Delay.TagName = "Position&Delay"
            CType(gpl_i_Damper_Position_Delay, Block).Bounds = New Rectangle(60, 552, 96, 12)
            gpl_i_Damper_FlowSP_0_0.TagName = "FlowSP_0"
            CType(gpl_i_Damper_FlowSP_0_0, Block).Bounds = New Rectangle(60, 696, 96, 12)
            gpl_i_Control_StopMovement.TagName = "StopMovement"
            CType(gpl_i_Control_StopMovement, Block).Bounds = New Rectangle(60, 708, 96, 12)
            gpl_i_NextMovement.TagName = "NextMovement"
            CType(gpl_i_NextMovement, Block).Bounds = New Rectangle(60, 720, 96, 12)
            ' This reads the DamperCmd tag, which holds the final output including any DamperPos
            ' override. The next automatic step therefore starts from the overridden value.
            gpl_i_LastDamperCmd.TagName = "DamperCmd"
            CType(gpl_i_LastDamperCmd, Block).Bounds = New Rectangle(60, 732, 96, 12)
            gpl_i_DamperFeedback.TagName = "DamperFeedback"
            CType(gpl_i_DamperFeedback, Block).Bounds = New Rectangle(60, 744, 96, 12)
            gpl_i_Error_.TagName = "Error%"
            CType(gpl_i_Error_, Block).Bounds = New Rectangle(60, 756, 96, 12)
            gpl_i_CurPos5.TagName = "Position5%"
            CType(gpl_i_CurPos5, Block).Bounds = New Rectangle(60, 564, 96, 12)
            gpl_i_StopMvt.TagName = "StopMovement"
            CType(gpl_i_StopMvt, Block).Bounds = New Rectangle(60, 528, 96, 12)
            CType(gpl_rel_Maint_NotEqual_1, Block).Bounds = New Rectangle(816, 180, 96, 60)
            gpl_c_Const_Damper_IncValue.SingleValue = CType(-1.0!, Single)
            CType(gpl_c_Const_Damper_IncValue, Block).Bounds = New Rectangle(648, 216, 96, 12)
            ' Despite the variable name, this tag is InitComplete. gpl_i_InitComplete reads it for
            ' the gate, and gpl_i_InitComplete_0 reads it for the edge.
            gpl_v_Stop.TagName = "InitComplete"
            CType(gpl_v_Stop, Block).Bounds = New Rectangle(984, 204, 96, 12)
            CType(gpl_l_And, Block).Bounds = New Rectangle(504, 504, 96, 60)
            gpl_i_InitComplete.TagName = "InitComplete"
            CType(gpl_i_InitComplete, Block).Bounds = New Rectangle(336, 540, 96, 12)
            ' Despite the variable name, this tag is EnableDamperCmd, the And result. Only Set
            ' DamperCmd's Enabled input reads it.
            gpl_v_InitComplete.TagName = "EnableDamperCmd"
            CType(gpl_v_InitComplete, Block).Bounds = New Rectangle(672, 528, 96, 12)
            gpl_i_EnableDamper.TagName = "EnableDamperCmd"
            CType(gpl_i_EnableDamper, Block).Bounds = New Rectangle(60, 780, 96, 12)
            gpl_se_FlowError.PageSize = New Size(1100, 850)
            CType(gpl_se_FlowError, Block).Bounds = New Rectangle(228, 96, 156, 84)
            CType(gpl_se_FlowError, Block).Name = "FlowError"
            ' FlowSP_0 is written only here on this sheet and read by two incoming tags.
            gpl_v_Damper_FlowSP_0.TagName = "FlowSP_0"
            CType(gpl_v_Damper_FlowSP_0, Block).Bounds = New Rectangle(456, 120, 96, 12)
            ' Error% is written only here on this sheet. It is read by gpl_i_Error_ for Set
            ' DamperCmd and by gpl_i_Error_0 for DamperPosition.
            gpl_v_Error.TagName = "Error%"
            CType(gpl_v_Error, Block).Bounds = New Rectangle(456, 132, 96, 12)
            gpl_v_NextMovement.TagName = "NextMovement"
            CType(gpl_v_NextMovement, Block).Bounds = New Rectangle(456, 144, 96, 12)
            gpl_i_Cmd.TagName = "DamperCmd"
            CType(gpl_i_Cmd, Block).Bounds = New Rectangle(60, 216, 96, 12)
            gpl_i_Feedback.TagName = "DamperFeedback"
            CType(gpl_i_Feedback, Block).Bounds = New Rectangle(60, 228, 96, 12)
            gpl_v_Damper_Position_Delay.TagName = "Position&Delay"
            CType(gpl_v_Damper_Position_Delay, Block).Bounds = New Rectangle(456, 228, 96, 12)
            ' InitStopMovement is written here and read by gpl_i_InitStopMvt. It is used only to
            ' carry DamperPosition's stop pulse into the StopMovement Or.
            gpl_v_InitStopMvt.TagName = "InitStopMovement"
            CType(gpl_v_InitStopMvt, Block).Bounds = New Rectangle(456, 240, 96, 12)
            gpl_i_Error_0.TagName = "Error%"
            CType(gpl_i_Error_0, Block).Bounds = New Rectangle(60, 240, 96, 12)
            ' TimerDelay is written from Set DamperCmd and read by gpl_i_Delay into
            ' DamperPosition.
            gpl_v_Delay.TagName = "TimerDelay"
            CType(gpl_v_Delay, Block).Bounds = New Rectangle(468, 708, 96, 12)
            gpl_i_Delay.TagName = "TimerDelay"
            CType(gpl_i_Delay, Block).Bounds = New Rectangle(60, 252, 96, 12)
            gpl_rf_GetDelay.PageSize = New Size(1100, 850)
            CType(gpl_rf_GetDelay, Block).Bounds = New Rectangle(228, 432, 96, 48)
            gpl_i_InitComplete_0.TagName = "InitComplete"
            CType(gpl_i_InitComplete_0, Block).Bounds = New Rectangle(60, 456, 96, 12)
            CType(gpl_l_Init_End, Block).Bounds = New Rectangle(504, 408, 96, 72)
            gpl_i_InitStopMvt.TagName = "InitStopMovement"
            CType(gpl_i_InitStopMvt, Block).Bounds = New Rectangle(336, 444, 96, 12)
            gpl_v_Stop_1.TagName = "StopMovement"
            CType(gpl_v_Stop_1, Block).Bounds = New Rectangle(672, 432, 96, 12)
            gpl_se_Position.PageSize = New Size(1100, 850)
            CType(gpl_se_Position, Block).Bounds = New Rectangle(228, 192, 156, 108)
            CType(gpl_se_Position, Block).Name = "DamperPosition"
            CType(gpl_m_Add_Damper_Increase, Block).Bounds = New Rectangle(396, 312, 96, 60)
            gpl_c_Const_Damper_IncStep.SingleValue = CType(1.0!, Single)
            CType(gpl_c_Const_Damper_IncStep, Block).Bounds = New Rectangle(60, 336, 96, 12)
            CType(gpl_rel_ValLow_Pos100, Block).Bounds = New Rectangle(684, 312, 120, 60)
            gpl_c_Const_Maint_100_0_Value_1.SingleValue = CType(10.0!, Single)
            CType(gpl_c_Const_Maint_100_0_Value_1, Block).Bounds = New Rectangle(516, 348, 96, 12)
            CType(gpl_sw_Damper_Damper_Cmd_Sw, Block).Bounds = New Rectangle(228, 312, 96, 72)
            gpl_c_Const_Maint_100_0_Value_2.SingleValue = CType(0.0!, Single)
            CType(gpl_c_Const_Maint_100_0_Value_2, Block).Bounds = New Rectangle(60, 348, 96, 12)
            CType(gpl_sw_Damper_Increase, Block).Bounds = New Rectangle(744, 660, 96, 72)
            gpl_c_Const_Maint_100_0_NoValue2.SingleValue = CType(100.0!, Single)
            CType(gpl_c_Const_Maint_100_0_NoValue2, Block).Bounds = New Rectangle(336, 612, 96, 12)
            gpl_c_Const_Maint_100_0_Value_3.SingleValue = CType(0.0!, Single)
            CType(gpl_c_Const_Maint_100_0_Value_3, Block).Bounds = New Rectangle(336, 624, 96, 12)
            CType(gpl_cn_Pos_0_100, Block).Bounds = New Rectangle(504, 576, 96, 72)
            CType(gpl_m_Subtract_Damper_Rev, Block).Bounds = New Rectangle(240, 12, 96, 60)
            ' FlowDiff is read twice: by Set DamperCmd, which copies it to LastFlowDiff, and by
            ' DamperPosition, for the live sign.
            gpl_v_FlowDiff.TagName = "FlowDiff"
            CType(gpl_v_FlowDiff, Block).Bounds = New Rectangle(408, 36, 96, 12)
            gpl_i_FlowDiff.TagName = "FlowDiff"
            CType(gpl_i_FlowDiff, Block).Bounds = New Rectangle(60, 768, 96, 12)
            gpl_v_LastFlowDiff.TagName = "LastFlowDiff"
            CType(gpl_v_LastFlowDiff, Block).Bounds = New Rectangle(468, 720, 96, 12)
            gpl_i_Pos_FlowDiff.TagName = "FlowDiff"
            CType(gpl_i_Pos_FlowDiff, Block).Bounds = New Rectangle(60, 264, 96, 12)
            gpl_i_Pos_LastFlowDiff.TagName = "LastFlowDiff"
            CType(gpl_i_Pos_LastFlowDiff, Block).Bounds = New Rectangle(60, 276, 96, 12)

            ' Each block declared above is added here, in the order it was declared. A new block
            ' would follow the same pattern: declare it, link it, place it and add it.
            Me.Shapes.Add(gpl_v_DamperFeedback)
            Me.Shapes.Add(gpl_sc_Damper_DamperCmd)
            Me.Shapes.Add(gpl_v_DamperCmd)
            Me.Shapes.Add(gpl_cn_Maint_100_0)
            Me.Shapes.Add(gpl_c_Const_Maint_100_0_Value)
            Me.Shapes.Add(gpl_c_Const_Maint_100_0_Value_0)
            Me.Shapes.Add(gpl_v_Position5_)
            Me.Shapes.Add(gpl_l_Or)
            Me.Shapes.Add(gpl_i_Damper_FlowSP_0)
            Me.Shapes.Add(gpl_i_Damper_Position_Delay)
            Me.Shapes.Add(gpl_i_Damper_FlowSP_0_0)
            Me.Shapes.Add(gpl_i_Control_StopMovement)
            Me.Shapes.Add(gpl_i_NextMovement)
            Me.Shapes.Add(gpl_i_LastDamperCmd)
            Me.Shapes.Add(gpl_i_DamperFeedback)
            Me.Shapes.Add(gpl_i_Error_)
            Me.Shapes.Add(gpl_i_CurPos5)
            Me.Shapes.Add(gpl_i_StopMvt)
            Me.Shapes.Add(gpl_rel_Maint_NotEqual_1)
            Me.Shapes.Add(gpl_c_Const_Damper_IncValue)
            Me.Shapes.Add(gpl_v_Stop)
            Me.Shapes.Add(gpl_l_And)
            Me.Shapes.Add(gpl_i_InitComplete)
            Me.Shapes.Add(gpl_v_InitComplete)
            Me.Shapes.Add(gpl_i_EnableDamper)
            Me.Shapes.Add(gpl_se_FlowError)
            Me.Shapes.Add(gpl_v_Damper_FlowSP_0)
            Me.Shapes.Add(gpl_v_Error)
            Me.Shapes.Add(gpl_v_NextMovement)
            Me.Shapes.Add(gpl_i_Cmd)
            Me.Shapes.Add(gpl_i_Feedback)
            Me.Shapes.Add(gpl_v_Damper_Position_Delay)
            Me.Shapes.Add(gpl_v_InitStopMvt)
            Me.Shapes.Add(gpl_i_Error_0)
            Me.Shapes.Add(gpl_v_Delay)
            Me.Shapes.Add(gpl_i_Delay)
            Me.Shapes.Add(gpl_rf_GetDelay)
            Me.Shapes.Add(gpl_i_InitComplete_0)
            Me.Shapes.Add(gpl_l_Init_End)
            Me.Shapes.Add(gpl_i_InitStopMvt)
            Me.Shapes.Add(gpl_v_Stop_1)
            Me.Shapes.Add(gpl_se_Position)
            Me.Shapes.Add(gpl_m_Add_Damper_Increase)
            Me.Shapes.Add(gpl_c_Const_Damper_IncStep)
            Me.Shapes.Add(gpl_rel_ValLow_Pos100)
            Me.Shapes.Add(gpl_c_Const_Maint_100_0_Value_1)
            Me.Shapes.Add(gpl_sw_Damper_Damper_Cmd_Sw)
            Me.Shapes.Add(gpl_c_Const_Maint_100_0_Value_2)
            Me.Shapes.Add(gpl_sw_Damper_Increase)
            Me.Shapes.Add(gpl_c_Const_Maint_100_0_NoValue2)
            Me.Shapes.Add(gpl_c_Const_Maint_100_0_Value_3)
            Me.Shapes.Add(gpl_cn_Pos_0_100)
            Me.Shapes.Add(gpl_m_Subtract_Damper_Rev)
            Me.Shapes.Add(gpl_v_FlowDiff)
            Me.Shapes.Add(gpl_i_FlowDiff)
            Me.Shapes.Add(gpl_v_LastFlowDiff)
            Me.Shapes.Add(gpl_i_Pos_FlowDiff)
            Me.Shapes.Add(gpl_i_Pos_LastFlowDiff)

            '# Set DamperCmd
            Dim sc_i_FlowSP_0 As New IncomingTag()
            ' Local tags inside Set DamperCmd. The exported inputs are copied to tags so several
            ' blocks on this sheet can read them by name.
            Dim sc_v_FlowSP_0 As New OutgoingTag()
            Dim sc_v_NextMovement As New OutgoingTag()
            Dim sc_sw_DamperCmd As New Switch()
            Dim sc_c_ZeroCmd As New InternalConstantNumeric()
            ' Inner switch choosing between the current feedback (On) and NextCommand (Off), with
            ' StopMovement as its selector.
            Dim sc_sw_StopAtFeedback As New Switch()
            Dim sc_m_Add_NextMovement As New Add()
            Dim sc_i_NextMovement As New IncomingTag()
            Dim sc_cn_NextCommand As New Limit()
            Dim sc_c_Hundred As New InternalConstantNumeric()
            Dim sc_c_Zero As New InternalConstantNumeric()
            Dim sc_v_NextCommand As New OutgoingTag()
            Dim sc_i_NextCommand As New IncomingTag()
            Dim sc_i_StopMovement As New IncomingTag()
            Dim sc_v_StopMovement As New OutgoingTag()
            Dim sc_v_DecreaseTimer As New OutgoingTag()
            Dim sc_rel_Error_Greater As New GreaterThan()
            Dim sc_sw_TimerStep As New Switch()
            Dim sc_i_DecreaseTimer As New IncomingTag()
            Dim sc_m_Add_TimerStep As New Add()
            Dim sc_c_MaxTimerDelay As New InternalConstantNumeric()
            Dim sc_c_DecreaseStep As New InternalConstantNumeric()
            Dim sc_c_ErrorThreshold As New InternalConstantNumeric()
            Dim sc_l_Or_DecreaseTimer As New [Or]()
            Dim sc_i_StopMovement_0 As New IncomingTag()
            Dim sc_i_FlowSP_0_0 As New IncomingTag()
            Dim sc_c_IncreaseStep As New InternalConstantNumeric()
            Dim sc_c_MinTimerDelay As New InternalConstantNumeric()
            Dim sc_cn_TimerDelay As New Limit()
            ' Order of precedence: FlowSP_0 forces 0 regardless of anything else. Otherwise
            ' StopMovement holds the command at the feedback. Only when neither is set does the
            ' stepped NextCommand go out.
            Block.CreateLink(sc_i_FlowSP_0.OutputPorts("Output"), sc_sw_DamperCmd.InputPorts("Select"))
            Block.CreateLink(sc_sw_DamperCmd.OutputPorts("Output"), gpl_sc_Damper_DamperCmd.OutputPorts("DamperCmd"))
            ' Example: FlowSP_0 true with NextCommand 40 and feedback 35 gives 0.
            Block.CreateLink(sc_c_ZeroCmd.OutputPorts("Output"), sc_sw_DamperCmd.InputPorts("On"))
            ' Example with FlowSP_0 false: StopMovement true and feedback 35 give 35, and
            ' StopMovement false with NextCommand 40 gives 40.
            Block.CreateLink(sc_sw_StopAtFeedback.OutputPorts("Output"), sc_sw_DamperCmd.InputPorts("Off"))
            ' NextCommand = LastDamperCmd + NextMovement, clamped to 0..100. Example: 99.8 + 0.45
            ' = 100.25, which gives 100.
            Block.CreateLink(sc_m_Add_NextMovement.OutputPorts("Output"), sc_cn_NextCommand.InputPorts("Input"))
            ' NextMovement reaches the adder through the local NextMovement tag, which is written
            ' from the exported input.
            Block.CreateLink(sc_i_NextMovement.OutputPorts("Output"), sc_m_Add_NextMovement.InputPorts("Input2"))
            ' NextCommand passes through a local tag before the stop switch reads it. The value is
            ' the same clamped sum.
            Block.CreateLink(sc_cn_NextCommand.OutputPorts("Output"), sc_v_NextCommand.InputPorts("Input"))
            Block.CreateLink(sc_c_Hundred.OutputPorts("Output"), sc_cn_NextCommand.InputPorts("High"))
            Block.CreateLink(sc_c_Zero.OutputPorts("Output"), sc_cn_NextCommand.InputPorts("Low"))
            Block.CreateLink(sc_i_NextCommand.OutputPorts("Output"), sc_sw_StopAtFeedback.InputPorts("Off"))
            ' The stop selector reads the local StopMovement tag, the copy of the exported input
            ' made further down.
            Block.CreateLink(sc_i_StopMovement.OutputPorts("Output"), sc_sw_StopAtFeedback.InputPorts("Select"))
            ' DecreaseTimer is (Error% > 5) or StopMovement or FlowSP_0. It picks -15; otherwise
            ' the step is +15.
            Block.CreateLink(sc_rel_Error_Greater.OutputPorts("Output"), sc_l_Or_DecreaseTimer.InputPorts("Input2"))
            Block.CreateLink(sc_sw_TimerStep.OutputPorts("Output"), sc_m_Add_TimerStep.InputPorts("Input1"))
            Block.CreateLink(sc_i_DecreaseTimer.OutputPorts("Output"), sc_sw_TimerStep.InputPorts("Select"))
            ' The delay is clamped to 5..300. From 300, twenty decreasing passes reach 5, since
            ' 300 - 19*15 = 15 and the next step clamps to 5. From 5, one increase gives 20.
            Block.CreateLink(sc_m_Add_TimerStep.OutputPorts("Output"), sc_cn_TimerDelay.InputPorts("Input"))
            ' Example: TimerDelay 120 with Error% 8 goes to 105. With Error% 4, no stop and a
            ' non-zero setpoint it goes to 135. From 300, an increase gives 315, which is clamped
            ' to 300.
            Block.CreateLink(sc_c_MaxTimerDelay.OutputPorts("Output"), sc_cn_TimerDelay.InputPorts("High"))
            Block.CreateLink(sc_c_DecreaseStep.OutputPorts("Output"), sc_sw_TimerStep.InputPorts("On"))
            Block.CreateLink(sc_c_ErrorThreshold.OutputPorts("Output"), sc_rel_Error_Greater.InputPorts("Input2"))
            Block.CreateLink(sc_l_Or_DecreaseTimer.OutputPorts("Output"), sc_v_DecreaseTimer.InputPorts("Input"))
            ' Example: Error% 1 with StopMovement true still selects -15, because the Or does not
            ' need the error test.
            Block.CreateLink(sc_i_StopMovement_0.OutputPorts("Output"), sc_l_Or_DecreaseTimer.InputPorts("Input1"))
            Block.CreateLink(sc_i_FlowSP_0_0.OutputPorts("Output"), sc_l_Or_DecreaseTimer.InputPorts("Input3"))
            Block.CreateLink(sc_c_IncreaseStep.OutputPorts("Output"), sc_sw_TimerStep.InputPorts("Off"))
            Block.CreateLink(sc_c_MinTimerDelay.OutputPorts("Output"), sc_cn_TimerDelay.InputPorts("Low"))
            Block.CreateLink(sc_cn_TimerDelay.OutputPorts("Output"), gpl_sc_Damper_DamperCmd.OutputPorts("TimerDelay"))
            ' TimerDelay feeds back as the adder's other input, so each enabled pass moves the
            ' delay by one step from its previous value.
            Block.CreateLink(sc_cn_TimerDelay.OutputPorts("Output"), sc_m_Add_TimerStep.InputPorts("Input2"))
            ' Only FlowSP_0, StopMovement and NextMovement are copied to local tags.
            ' LastDamperCmd, DamperFeedback, Error% and FlowDiff are wired straight to their
            ' users.
            Block.CreateLink(gpl_sc_Damper_DamperCmd.InputPorts("FlowSP_0"), sc_v_FlowSP_0.InputPorts("Input"))
            Block.CreateLink(gpl_sc_Damper_DamperCmd.InputPorts("StopMovement"), sc_v_StopMovement.InputPorts("Input"))
            Block.CreateLink(gpl_sc_Damper_DamperCmd.InputPorts("NextMovement"), sc_v_NextMovement.InputPorts("Input"))
            Block.CreateLink(gpl_sc_Damper_DamperCmd.InputPorts("LastDamperCmd"), sc_m_Add_NextMovement.InputPorts("Input1"))
            ' On stop, the command becomes the current DamperFeedback tag. That tag is clamped to
            ' -1..100, not 0..100.
            Block.CreateLink(gpl_sc_Damper_DamperCmd.InputPorts("DamperFeedback"), sc_sw_StopAtFeedback.InputPorts("On"))
            ' The comparison is strict (> 5), while Position5% in DamperPosition uses >= 5. At
            ' exactly 5 % error the delay lengthens here while the Position5% error condition
            ' still holds.
            Block.CreateLink(gpl_sc_Damper_DamperCmd.InputPorts("Error%"), sc_rel_Error_Greater.InputPorts("Input1"))
            ' FlowDiff is passed straight to LastFlowDiff through this conditional block.
            ' DamperPosition compares the sign of LastFlowDiff with the live FlowDiff to detect
            ' the flow crossing the setpoint.
            Block.CreateLink(gpl_sc_Damper_DamperCmd.InputPorts("FlowDiff"), gpl_sc_Damper_DamperCmd.OutputPorts("LastFlowDiff"))
            ' Read as the outer switch's selector. The other FlowSP_0 reader on this sheet feeds
            ' the DecreaseTimer Or.
            sc_i_FlowSP_0.TagName = "FlowSP_0"
            CType(sc_i_FlowSP_0, Block).Bounds = New Rectangle(312, 192, 96, 12)
            sc_v_FlowSP_0.TagName = "FlowSP_0"
            CType(sc_v_FlowSP_0, Block).Bounds = New Rectangle(180, 12, 96, 12)
            sc_v_NextMovement.TagName = "NextMovement"
            CType(sc_v_NextMovement, Block).Bounds = New Rectangle(180, 24, 96, 12)
            CType(sc_sw_DamperCmd, Block).Bounds = New Rectangle(480, 144, 96, 72)
            sc_c_ZeroCmd.SingleValue = CType(0.0!, Single)
            CType(sc_c_ZeroCmd, Block).Bounds = New Rectangle(312, 168, 96, 12)
            CType(sc_sw_StopAtFeedback, Block).Bounds = New Rectangle(180, 156, 96, 72)
            CType(sc_m_Add_NextMovement, Block).Bounds = New Rectangle(180, 60, 96, 60)
            sc_i_NextMovement.TagName = "NextMovement"
            CType(sc_i_NextMovement, Block).Bounds = New Rectangle(12, 96, 96, 12)
            CType(sc_cn_NextCommand, Block).Bounds = New Rectangle(480, 60, 96, 72)
            sc_c_Hundred.SingleValue = CType(100.0!, Single)
            CType(sc_c_Hundred, Block).Bounds = New Rectangle(312, 96, 96, 12)
            sc_c_Zero.SingleValue = CType(0.0!, Single)
            CType(sc_c_Zero, Block).Bounds = New Rectangle(312, 108, 96, 12)
            sc_v_NextCommand.TagName = "NextCommand"
            CType(sc_v_NextCommand, Block).Bounds = New Rectangle(648, 84, 96, 12)
            sc_i_NextCommand.TagName = "NextCommand"
            CType(sc_i_NextCommand, Block).Bounds = New Rectangle(12, 192, 96, 12)
            sc_i_StopMovement.TagName = "StopMovement"
            CType(sc_i_StopMovement, Block).Bounds = New Rectangle(12, 204, 96, 12)
            sc_v_StopMovement.TagName = "StopMovement"
            CType(sc_v_StopMovement, Block).Bounds = New Rectangle(180, 36, 96, 12)
            ' DecreaseTimer pairs with sc_i_DecreaseTimer, which is the step switch's selector.
            sc_v_DecreaseTimer.TagName = "DecreaseTimer"
            CType(sc_v_DecreaseTimer, Block).Bounds = New Rectangle(648, 276, 96, 12)
            CType(sc_rel_Error_Greater, Block).Bounds = New Rectangle(180, 264, 120, 60)
            CType(sc_sw_TimerStep, Block).Bounds = New Rectangle(180, 348, 96, 72)
            sc_i_DecreaseTimer.TagName = "DecreaseTimer"
            CType(sc_i_DecreaseTimer, Block).Bounds = New Rectangle(12, 396, 96, 12)
            CType(sc_m_Add_TimerStep, Block).Bounds = New Rectangle(480, 348, 96, 60)
            sc_c_MaxTimerDelay.SingleValue = CType(300.0!, Single)
            CType(sc_c_MaxTimerDelay, Block).Bounds = New Rectangle(588, 384, 96, 12)
            sc_c_DecreaseStep.SingleValue = CType(-15.0!, Single)
            CType(sc_c_DecreaseStep, Block).Bounds = New Rectangle(12, 372, 96, 12)
            ' This error threshold for shortening the delay is separate from FlowError's 3 %
            ' movement threshold and from DamperPosition's 2 % and 5 % thresholds.
            sc_c_ErrorThreshold.SingleValue = CType(5.0!, Single)
            CType(sc_c_ErrorThreshold, Block).Bounds = New Rectangle(12, 300, 96, 12)
            CType(sc_l_Or_DecreaseTimer, Block).Bounds = New Rectangle(480, 252, 96, 72)
            sc_i_StopMovement_0.TagName = "StopMovement"
            CType(sc_i_StopMovement_0, Block).Bounds = New Rectangle(312, 276, 96, 12)
            sc_i_FlowSP_0_0.TagName = "FlowSP_0"
            CType(sc_i_FlowSP_0_0, Block).Bounds = New Rectangle(312, 300, 96, 12)
            sc_c_IncreaseStep.SingleValue = CType(15.0!, Single)
            CType(sc_c_IncreaseStep, Block).Bounds = New Rectangle(12, 384, 96, 12)
            sc_c_MinTimerDelay.SingleValue = CType(5.0!, Single)
            CType(sc_c_MinTimerDelay, Block).Bounds = New Rectangle(588, 396, 96, 12)
            CType(sc_cn_TimerDelay, Block).Bounds = New Rectangle(756, 348, 96, 72)
            ' Set DamperCmd's inner blocks go into its own Shapes. The tag names used inside, such
            ' as StopMovement and FlowSP_0, are therefore separate from the top-level tags of the
            ' same names.
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_i_FlowSP_0)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_v_FlowSP_0)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_v_NextMovement)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_sw_DamperCmd)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_c_ZeroCmd)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_sw_StopAtFeedback)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_m_Add_NextMovement)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_i_NextMovement)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_cn_NextCommand)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_c_Hundred)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_c_Zero)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_v_NextCommand)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_i_NextCommand)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_i_StopMovement)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_v_StopMovement)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_v_DecreaseTimer)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_rel_Error_Greater)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_sw_TimerStep)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_i_DecreaseTimer)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_m_Add_TimerStep)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_c_MaxTimerDelay)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_c_DecreaseStep)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_c_ErrorThreshold)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_l_Or_DecreaseTimer)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_i_StopMovement_0)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_i_FlowSP_0_0)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_c_IncreaseStep)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_c_MinTimerDelay)
            gpl_sc_Damper_DamperCmd.Shapes.Add(sc_cn_TimerDelay)

            '# FlowError
            Dim fe_m_Subtract_FlowError As New Subtract()
            ' Several IncomingTags here read the same inner tag: MaxFlowSP four times, FlowSP
            ' three times and FlowError twice. Each reader is a separate block.
            Dim fe_i_MaxFlowSP As New IncomingTag()
            Dim fe_i_MaxFlowSP_0 As New IncomingTag()
            ' Builds -MaxFlowSP for the lower bound of the FlowError clamp.
            Dim fe_m_Multiply_NegMaxFlowSP As New Multiply()
            Dim fe_c_MinusOne As New InternalConstantNumeric()
            Dim fe_i_FlowSP As New IncomingTag()
            Dim fe_cn_FlowError As New Limit()
            Dim fe_c_Hundred As New InternalConstantNumeric()
            Dim fe_m_Multiply_Percent As New Multiply()
            Dim fe_i_MaxFlowSP_1 As New IncomingTag()
            Dim fe_m_Divide_MaxFlowSP As New Divide()
            Dim fe_abs_FlowError As New Absolute()
            Dim fe_c_Twenty As New InternalConstantNumeric()
            Dim fe_i_FlowSP_0 As New IncomingTag()
            Dim fe_i_MaxFlowSP5Nom As New IncomingTag()
            Dim fe_v_MaxFlowSP5Nom As New OutgoingTag()
            Dim fe_max_Nominal As New Maximum()
            Dim fe_m_Divide_Error As New Divide()
            Dim fe_c_Zero_Flow As New InternalConstantNumeric()
            Dim fe_c_Zero_FlowSP As New InternalConstantNumeric()
            Dim fe_v_FlowSP As New OutgoingTag()
            Dim fe_max_Flow As New Maximum()
            Dim fe_max_FlowSP As New Maximum()
            Dim fe_rel_FlowSP_Zero As New LessOrEqual()
            Dim fe_i_FlowSP_1 As New IncomingTag()
            Dim fe_c_Zero_Check As New InternalConstantNumeric()
            Dim fe_m_Divide_FlowError As New Divide()
            Dim fe_m_Multiply_DamperResp As New Multiply()
            Dim fe_i_DamperResp As New IncomingTag()
            Dim fe_sw_NextMovement As New Switch()
            Dim fe_c_Zero_Movement As New InternalConstantNumeric()
            Dim fe_i_FlowError As New IncomingTag()
            Dim fe_rel_Error_Min As New GreaterOrEqual()
            Dim fe_i_Error As New IncomingTag()
            Dim fe_c_MinError As New InternalConstantNumeric()
            Dim fe_i_MaxFlowSP_2 As New IncomingTag()
            Dim fe_max_MaxFlowSP As New Maximum()
            Dim fe_c_MinMaxFlowSP As New InternalConstantNumeric()
            Dim fe_v_MaxFlowSP As New OutgoingTag()
            Dim fe_c_DamperResp_High As New InternalConstantNumeric()
            Dim fe_c_DamperResp_Low As New InternalConstantNumeric()
            Dim fe_v_DamperResp As New OutgoingTag()
            Dim fe_v_FlowError As New OutgoingTag()
            Dim fe_i_FlowError_0 As New IncomingTag()
            Dim fe_v_Error As New OutgoingTag()
            Dim fe_bt_DamperResp As New Between()
            Dim fe_sw_DamperResp As New Switch()
            Dim fe_c_DefaultDamperResp As New InternalConstantNumeric()
            ' FlowError = FlowSP - Flow, clamped to plus or minus MaxFlowSP. Because of this
            ' bound, |FlowError / MaxFlowSP| <= 1, so |NextMovement| never exceeds DamperResp.
            Block.CreateLink(fe_m_Subtract_FlowError.OutputPorts("Output"), fe_cn_FlowError.InputPorts("Input"))
            ' Example: MaxFlowSP 1000, FlowSP 300 and Flow 1500 give FlowError -1200, clamped to
            ' -1000. NextMovement is then -1000 / 1000 * 15 = -15, exactly -DamperResp.
            Block.CreateLink(fe_i_MaxFlowSP.OutputPorts("Output"), fe_cn_FlowError.InputPorts("High"))
            Block.CreateLink(fe_i_MaxFlowSP_0.OutputPorts("Output"), fe_m_Multiply_NegMaxFlowSP.InputPorts("Input1"))
            ' Example: MaxFlowSP 1000 and FlowSP 1500 give a MaxFlowSP tag of 1500. At zero flow,
            ' FlowError 1500 is then not clipped.
            Block.CreateLink(fe_m_Multiply_NegMaxFlowSP.OutputPorts("Output"), fe_cn_FlowError.InputPorts("Low"))
            Block.CreateLink(fe_c_MinusOne.OutputPorts("Output"), fe_m_Multiply_NegMaxFlowSP.InputPorts("Input2"))
            Block.CreateLink(fe_i_FlowSP.OutputPorts("Output"), fe_m_Subtract_FlowError.InputPorts("Input1"))
            ' The FlowError tag has two readers: the absolute value used for Error%, and the
            ' signed division used for NextMovement.
            Block.CreateLink(fe_cn_FlowError.OutputPorts("Output"), fe_v_FlowError.InputPorts("Input"))
            Block.CreateLink(fe_c_Hundred.OutputPorts("Output"), fe_m_Multiply_Percent.InputPorts("Input2"))
            Block.CreateLink(fe_m_Multiply_Percent.OutputPorts("Output"), gpl_se_FlowError.OutputPorts("Error%"))
            ' Error% is also written to a tag on this sheet so the 3 % test can read it. The same
            ' value leaves through the exported output.
            Block.CreateLink(fe_m_Multiply_Percent.OutputPorts("Output"), fe_v_Error.InputPorts("Input"))
            ' MaxFlowSP / 20 uses the inner MaxFlowSP tag, which is already at least 100.
            Block.CreateLink(fe_i_MaxFlowSP_1.OutputPorts("Output"), fe_m_Divide_MaxFlowSP.InputPorts("Input1"))
            ' The denominator is max(MaxFlowSP / 20, FlowSP), that is, 5 % of maximum flow or the
            ' setpoint, whichever is larger. It is at least 5, since MaxFlowSP is at least 100.
            ' Example: MaxFlowSP 1000 and FlowSP 300 give max(50, 300) = 300.
            Block.CreateLink(fe_m_Divide_MaxFlowSP.OutputPorts("Output"), fe_max_Nominal.InputPorts("Input1"))
            ' Error% uses the clamped FlowError. Example: MaxFlowSP 1000, FlowSP 300 and Flow 1500
            ' give 1000 / 300 * 100, about 333.3 %, not 400 %.
            Block.CreateLink(fe_abs_FlowError.OutputPorts("Output"), fe_m_Divide_Error.InputPorts("Input1"))
            Block.CreateLink(fe_c_Twenty.OutputPorts("Output"), fe_m_Divide_MaxFlowSP.InputPorts("Input2"))
            Block.CreateLink(fe_i_FlowSP_0.OutputPorts("Output"), fe_max_Nominal.InputPorts("Input2"))
            ' The denominator passes through the MaxFlowSP5%Nom tag before the division.
            Block.CreateLink(fe_i_MaxFlowSP5Nom.OutputPorts("Output"), fe_m_Divide_Error.InputPorts("Input2"))
            Block.CreateLink(fe_max_Nominal.OutputPorts("Output"), fe_v_MaxFlowSP5Nom.InputPorts("Input"))
            ' Error% = |FlowError| / denominator * 100. Example: FlowError 30 over 300 gives 10 %.
            ' With FlowSP 20 and Flow 0 it gives 20 / 50 * 100 = 40 %, so small setpoints are
            ' measured against 5 % of maximum.
            Block.CreateLink(fe_m_Divide_Error.OutputPorts("Output"), fe_m_Multiply_Percent.InputPorts("Input1"))
            Block.CreateLink(fe_c_Zero_Flow.OutputPorts("Output"), fe_max_Flow.InputPorts("Input2"))
            Block.CreateLink(fe_c_Zero_FlowSP.OutputPorts("Output"), fe_max_FlowSP.InputPorts("Input2"))
            Block.CreateLink(fe_max_Flow.OutputPorts("Output"), fe_m_Subtract_FlowError.InputPorts("Input2"))
            Block.CreateLink(fe_max_FlowSP.OutputPorts("Output"), fe_v_FlowSP.InputPorts("Input"))
            ' FlowSP_0 is true whenever the setpoint input is zero or negative, since the clamped
            ' setpoint is then exactly 0.
            Block.CreateLink(fe_rel_FlowSP_Zero.OutputPorts("Output"), gpl_se_FlowError.OutputPorts("FlowSP_0"))
            Block.CreateLink(fe_i_FlowSP_1.OutputPorts("Output"), fe_rel_FlowSP_Zero.InputPorts("Input1"))
            Block.CreateLink(fe_c_Zero_Check.OutputPorts("Output"), fe_rel_FlowSP_Zero.InputPorts("Input2"))
            ' NextMovement = FlowError / MaxFlowSP * DamperResp. Example: 30 / 1000 * 15 = 0.45.
            ' It is positive when flow is below setpoint.
            Block.CreateLink(fe_m_Divide_FlowError.OutputPorts("Output"), fe_m_Multiply_DamperResp.InputPorts("Input1"))
            Block.CreateLink(fe_m_Multiply_DamperResp.OutputPorts("Output"), fe_sw_NextMovement.InputPorts("On"))
            ' The DamperResp read here is the validated tag value, so the fallback of 10 applies.
            ' Example: DamperResp 0 gives 10, and FlowError 30 with MaxFlowSP 1000 then gives 30 /
            ' 1000 * 10 = 0.3.
            Block.CreateLink(fe_i_DamperResp.OutputPorts("Output"), fe_m_Multiply_DamperResp.InputPorts("Input2"))
            Block.CreateLink(fe_sw_NextMovement.OutputPorts("Output"), gpl_se_FlowError.OutputPorts("NextMovement"))
            Block.CreateLink(fe_c_Zero_Movement.OutputPorts("Output"), fe_sw_NextMovement.InputPorts("Off"))
            Block.CreateLink(fe_i_FlowError.OutputPorts("Output"), fe_m_Divide_FlowError.InputPorts("Input1"))
            ' Below 3 % error the movement is 0. The command block can still run on an event, but
            ' it adds nothing.
            Block.CreateLink(fe_rel_Error_Min.OutputPorts("Output"), fe_sw_NextMovement.InputPorts("Select"))
            Block.CreateLink(fe_i_Error.OutputPorts("Output"), fe_rel_Error_Min.InputPorts("Input1"))
            ' Example with MaxFlowSP 1000 and FlowSP 300: FlowError 6 gives Error% 2, so
            ' NextMovement is 0. FlowError 12 gives 4 %, so the movement 12 / 1000 * 15 = 0.18
            ' passes.
            Block.CreateLink(fe_c_MinError.OutputPorts("Output"), fe_rel_Error_Min.InputPorts("Input2"))
            Block.CreateLink(fe_i_MaxFlowSP_2.OutputPorts("Output"), fe_m_Divide_FlowError.InputPorts("Input2"))
            Block.CreateLink(fe_max_MaxFlowSP.OutputPorts("Output"), fe_v_MaxFlowSP.InputPorts("Input"))
            Block.CreateLink(fe_c_MinMaxFlowSP.OutputPorts("Output"), fe_max_MaxFlowSP.InputPorts("Input2"))
            Block.CreateLink(fe_c_DamperResp_High.OutputPorts("Output"), fe_bt_DamperResp.InputPorts("HighLimit"))
            Block.CreateLink(fe_c_DamperResp_Low.OutputPorts("Output"), fe_bt_DamperResp.InputPorts("LowLimit"))
            Block.CreateLink(fe_i_FlowError_0.OutputPorts("Output"), fe_abs_FlowError.InputPorts("Input"))
            Block.CreateLink(fe_bt_DamperResp.OutputPorts("Output"), fe_sw_DamperResp.InputPorts("Select"))
            Block.CreateLink(fe_sw_DamperResp.OutputPorts("Output"), fe_v_DamperResp.InputPorts("Input"))
            Block.CreateLink(fe_c_DefaultDamperResp.OutputPorts("Output"), fe_sw_DamperResp.InputPorts("Off"))
            ' Negative flow readings are treated as 0 before the error is taken.
            Block.CreateLink(gpl_se_FlowError.InputPorts("Flow"), fe_max_Flow.InputPorts("Input1"))
            ' The inner FlowSP tag is the setpoint clamped to >= 0. FlowError, the error
            ' denominator and FlowSP_0 all read this clamped value.
            Block.CreateLink(gpl_se_FlowError.InputPorts("FlowSP"), fe_max_FlowSP.InputPorts("Input1"))
            Block.CreateLink(gpl_se_FlowError.InputPorts("FlowSP"), fe_max_MaxFlowSP.InputPorts("Input3"))
            ' The inner MaxFlowSP tag is max(MaxFlowSP, 100, FlowSP), taken from the raw FlowSP.
            ' Being at least 100 keeps both divisions in this composite off zero. Being at least
            ' FlowSP keeps the FlowError clamp wide enough for the setpoint.
            Block.CreateLink(gpl_se_FlowError.InputPorts("MaxFlowSP"), fe_max_MaxFlowSP.InputPorts("Input1"))
            ' A DamperResp inside 1..100 is used as given; any other value falls back to 10. This
            ' is separate from the exported default of 15, which applies only when the input is
            ' unconnected.
            Block.CreateLink(gpl_se_FlowError.InputPorts("DamperResp"), fe_bt_DamperResp.InputPorts("Input"))
            Block.CreateLink(gpl_se_FlowError.InputPorts("DamperResp"), fe_sw_DamperResp.InputPorts("On"))
            CType(fe_m_Subtract_FlowError, Block).Bounds = New Rectangle(468, 156, 96, 60)
            fe_i_MaxFlowSP.TagName = "MaxFlowSP"
            CType(fe_i_MaxFlowSP, Block).Bounds = New Rectangle(576, 192, 96, 12)
            fe_i_MaxFlowSP_0.TagName = "MaxFlowSP"
            CType(fe_i_MaxFlowSP_0, Block).Bounds = New Rectangle(300, 252, 96, 12)
            CType(fe_m_Multiply_NegMaxFlowSP, Block).Bounds = New Rectangle(468, 228, 96, 60)
            fe_c_MinusOne.SingleValue = CType(-1.0!, Single)
            CType(fe_c_MinusOne, Block).Bounds = New Rectangle(300, 264, 96, 12)
            fe_i_FlowSP.TagName = "FlowSP"
            CType(fe_i_FlowSP, Block).Bounds = New Rectangle(300, 180, 96, 12)
            CType(fe_cn_FlowError, Block).Bounds = New Rectangle(744, 156, 96, 72)
            fe_c_Hundred.SingleValue = CType(100.0!, Single)
            CType(fe_c_Hundred, Block).Bounds = New Rectangle(576, 408, 96, 12)
            CType(fe_m_Multiply_Percent, Block).Bounds = New Rectangle(744, 372, 96, 60)
            fe_i_MaxFlowSP_1.TagName = "MaxFlowSP"
            CType(fe_i_MaxFlowSP_1, Block).Bounds = New Rectangle(24, 324, 96, 12)
            CType(fe_m_Divide_MaxFlowSP, Block).Bounds = New Rectangle(192, 300, 96, 60)
            CType(fe_abs_FlowError, Block).Bounds = New Rectangle(192, 372, 96, 48)
            fe_c_Twenty.SingleValue = CType(20.0!, Single)
            CType(fe_c_Twenty, Block).Bounds = New Rectangle(24, 336, 96, 12)
            fe_i_FlowSP_0.TagName = "FlowSP"
            CType(fe_i_FlowSP_0, Block).Bounds = New Rectangle(300, 336, 96, 12)
            ' Tag names may contain % and must match character for character. MaxFlowSP5%Nom is
            ' written and read only on this sheet.
            fe_i_MaxFlowSP5Nom.TagName = "MaxFlowSP5%Nom"
            CType(fe_i_MaxFlowSP5Nom, Block).Bounds = New Rectangle(300, 408, 96, 12)
            fe_v_MaxFlowSP5Nom.TagName = "MaxFlowSP5%Nom"
            CType(fe_v_MaxFlowSP5Nom, Block).Bounds = New Rectangle(636, 324, 96, 12)
            CType(fe_max_Nominal, Block).Bounds = New Rectangle(468, 300, 96, 60)
            CType(fe_m_Divide_Error, Block).Bounds = New Rectangle(468, 372, 96, 60)
            fe_c_Zero_Flow.SingleValue = CType(0.0!, Single)
            CType(fe_c_Zero_Flow, Block).Bounds = New Rectangle(24, 204, 96, 12)
            fe_c_Zero_FlowSP.SingleValue = CType(0.0!, Single)
            CType(fe_c_Zero_FlowSP, Block).Bounds = New Rectangle(24, 132, 96, 12)
            fe_v_FlowSP.TagName = "FlowSP"
            CType(fe_v_FlowSP, Block).Bounds = New Rectangle(360, 120, 96, 12)
            CType(fe_max_Flow, Block).Bounds = New Rectangle(192, 168, 96, 60)
            CType(fe_max_FlowSP, Block).Bounds = New Rectangle(192, 96, 96, 60)
            CType(fe_rel_FlowSP_Zero, Block).Bounds = New Rectangle(192, 444, 120, 60)
            fe_i_FlowSP_1.TagName = "FlowSP"
            CType(fe_i_FlowSP_1, Block).Bounds = New Rectangle(24, 468, 96, 12)
            fe_c_Zero_Check.SingleValue = CType(0.0!, Single)
            CType(fe_c_Zero_Check, Block).Bounds = New Rectangle(24, 480, 96, 12)
            CType(fe_m_Divide_FlowError, Block).Bounds = New Rectangle(192, 516, 96, 60)
            CType(fe_m_Multiply_DamperResp, Block).Bounds = New Rectangle(468, 516, 96, 60)
            fe_i_DamperResp.TagName = "DamperResp"
            CType(fe_i_DamperResp, Block).Bounds = New Rectangle(300, 552, 96, 12)
            CType(fe_sw_NextMovement, Block).Bounds = New Rectangle(744, 516, 96, 72)
            fe_c_Zero_Movement.SingleValue = CType(0.0!, Single)
            CType(fe_c_Zero_Movement, Block).Bounds = New Rectangle(576, 552, 96, 12)
            fe_i_FlowError.TagName = "FlowError"
            CType(fe_i_FlowError, Block).Bounds = New Rectangle(24, 540, 96, 12)
            CType(fe_rel_Error_Min, Block).Bounds = New Rectangle(468, 588, 120, 60)
            fe_i_Error.TagName = "Error%"
            CType(fe_i_Error, Block).Bounds = New Rectangle(300, 612, 96, 12)
            fe_c_MinError.SingleValue = CType(3.0!, Single)
            CType(fe_c_MinError, Block).Bounds = New Rectangle(300, 624, 96, 12)
            fe_i_MaxFlowSP_2.TagName = "MaxFlowSP"
            CType(fe_i_MaxFlowSP_2, Block).Bounds = New Rectangle(24, 552, 96, 12)
            CType(fe_max_MaxFlowSP, Block).Bounds = New Rectangle(192, 12, 96, 72)
            fe_c_MinMaxFlowSP.SingleValue = CType(100.0!, Single)
            CType(fe_c_MinMaxFlowSP, Block).Bounds = New Rectangle(24, 48, 96, 12)
            fe_v_MaxFlowSP.TagName = "MaxFlowSP"
            CType(fe_v_MaxFlowSP, Block).Bounds = New Rectangle(360, 36, 96, 12)
            fe_c_DamperResp_High.SingleValue = CType(100.0!, Single)
            CType(fe_c_DamperResp_High, Block).Bounds = New Rectangle(432, 96, 96, 12)
            fe_c_DamperResp_Low.SingleValue = CType(1.0!, Single)
            CType(fe_c_DamperResp_Low, Block).Bounds = New Rectangle(432, 84, 96, 12)
            fe_v_DamperResp.TagName = "DamperResp"
            CType(fe_v_DamperResp, Block).Bounds = New Rectangle(996, 48, 96, 12)
            fe_v_FlowError.TagName = "FlowError"
            CType(fe_v_FlowError, Block).Bounds = New Rectangle(912, 180, 96, 12)
            fe_i_FlowError_0.TagName = "FlowError"
            CType(fe_i_FlowError_0, Block).Bounds = New Rectangle(24, 396, 96, 12)
            fe_v_Error.TagName = "Error%"
            CType(fe_v_Error, Block).Bounds = New Rectangle(912, 408, 96, 12)
            fe_bt_DamperResp.PageSize = New Size(1100, 850)
            CType(fe_bt_DamperResp, Block).Bounds = New Rectangle(588, 48, 120, 72)
            CType(fe_sw_DamperResp, Block).Bounds = New Rectangle(864, 24, 96, 72)
            fe_c_DefaultDamperResp.SingleValue = CType(10.0!, Single)
            CType(fe_c_DefaultDamperResp, Block).Bounds = New Rectangle(720, 60, 96, 12)
            gpl_se_FlowError.Shapes.Add(fe_m_Subtract_FlowError)
            gpl_se_FlowError.Shapes.Add(fe_i_MaxFlowSP)
            gpl_se_FlowError.Shapes.Add(fe_i_MaxFlowSP_0)
            gpl_se_FlowError.Shapes.Add(fe_m_Multiply_NegMaxFlowSP)
            gpl_se_FlowError.Shapes.Add(fe_c_MinusOne)
            gpl_se_FlowError.Shapes.Add(fe_i_FlowSP)
            gpl_se_FlowError.Shapes.Add(fe_cn_FlowError)
            gpl_se_FlowError.Shapes.Add(fe_c_Hundred)
            gpl_se_FlowError.Shapes.Add(fe_m_Multiply_Percent)
            gpl_se_FlowError.Shapes.Add(fe_i_MaxFlowSP_1)
            gpl_se_FlowError.Shapes.Add(fe_m_Divide_MaxFlowSP)
            gpl_se_FlowError.Shapes.Add(fe_abs_FlowError)
            gpl_se_FlowError.Shapes.Add(fe_c_Twenty)
            gpl_se_FlowError.Shapes.Add(fe_i_FlowSP_0)
            gpl_se_FlowError.Shapes.Add(fe_i_MaxFlowSP5Nom)
            gpl_se_FlowError.Shapes.Add(fe_v_MaxFlowSP5Nom)
            gpl_se_FlowError.Shapes.Add(fe_max_Nominal)
            gpl_se_FlowError.Shapes.Add(fe_m_Divide_Error)
            gpl_se_FlowError.Shapes.Add(fe_c_Zero_Flow)
            gpl_se_FlowError.Shapes.Add(fe_c_Zero_FlowSP)
            gpl_se_FlowError.Shapes.Add(fe_v_FlowSP)
            gpl_se_FlowError.Shapes.Add(fe_max_Flow)
            gpl_se_FlowError.Shapes.Add(fe_max_FlowSP)
            gpl_se_FlowError.Shapes.Add(fe_rel_FlowSP_Zero)
            gpl_se_FlowError.Shapes.Add(fe_i_FlowSP_1)
            gpl_se_FlowError.Shapes.Add(fe_c_Zero_Check)
            gpl_se_FlowError.Shapes.Add(fe_m_Divide_FlowError)
            gpl_se_FlowError.Shapes.Add(fe_m_Multiply_DamperResp)
            gpl_se_FlowError.Shapes.Add(fe_i_DamperResp)
            gpl_se_FlowError.Shapes.Add(fe_sw_NextMovement)
            gpl_se_FlowError.Shapes.Add(fe_c_Zero_Movement)
            gpl_se_FlowError.Shapes.Add(fe_i_FlowError)
            gpl_se_FlowError.Shapes.Add(fe_rel_Error_Min)
            gpl_se_FlowError.Shapes.Add(fe_i_Error)
            gpl_se_FlowError.Shapes.Add(fe_c_MinError)
            gpl_se_FlowError.Shapes.Add(fe_i_MaxFlowSP_2)
            gpl_se_FlowError.Shapes.Add(fe_max_MaxFlowSP)
            gpl_se_FlowError.Shapes.Add(fe_c_MinMaxFlowSP)
            gpl_se_FlowError.Shapes.Add(fe_v_MaxFlowSP)
            gpl_se_FlowError.Shapes.Add(fe_c_DamperResp_High)
            gpl_se_FlowError.Shapes.Add(fe_c_DamperResp_Low)
            gpl_se_FlowError.Shapes.Add(fe_v_DamperResp)
            gpl_se_FlowError.Shapes.Add(fe_v_FlowError)
            gpl_se_FlowError.Shapes.Add(fe_i_FlowError_0)
            gpl_se_FlowError.Shapes.Add(fe_v_Error)
            gpl_se_FlowError.Shapes.Add(fe_bt_DamperResp)
            gpl_se_FlowError.Shapes.Add(fe_sw_DamperResp)
            gpl_se_FlowError.Shapes.Add(fe_c_DefaultDamperResp)

            '# DamperPosition
            Dim dp_c_PositionTolerance As New InternalConstantNumeric()
            ' The PositionReached tag written here is read by four IncomingTags on this sheet.
            Dim dp_v_PositionReached As New OutgoingTag()
            ' DamperCmd minus DamperFeedback, both taken from top-level tags. Only the absolute
            ' value of the difference is used.
            Dim dp_m_Subtract_CmdFeedback As New Subtract()
            Dim dp_abs_CmdFeedback As New Absolute()
            ' The test is <=, so a difference of exactly 1.25 still counts as reached.
            Dim dp_rel_PositionReached As New LessOrEqual()
            Dim dp_l_And_Position5 As New [And]()
            Dim dp_i_PositionReached As New IncomingTag()
            Dim dp_rel_Error_Low As New LessOrEqual()
            Dim dp_c_LowError As New InternalConstantNumeric()
            Dim dp_rf_StopMovement As New RisingEdge()
            Dim dp_c_HighError As New InternalConstantNumeric()
            Dim dp_rel_Error_High As New GreaterOrEqual()
            Dim dp_l_And_PositionDelay As New [And]()
            Dim dp_c_Zero_Timer As New InternalConstantNumeric()
            Dim dp_i_PositionReached_0 As New IncomingTag()
            Dim dp_l_And_Stop As New [And]()
            Dim dp_l_Not_Reached As New [Not]()
            Dim dp_i_PositionReached_1 As New IncomingTag()
            Dim dp_sc_SetTimerDelay As New SimpleConditionalBlock()
            Dim dp_l_Not_Reached_0 As New [Not]()
            ' The test is <= 0, so a timer output of exactly 0, or any negative output, counts as
            ' elapsed.
            Dim dp_rel_TimerElapsed As New LessOrEqual()
            Dim dp_i_PositionReached_2 As New IncomingTag()
            ' This timer gets no input link on this sheet. TimerElapsed and Subtract_Timer read
            ' its output, and its index is tied to the composite property.
            Dim dp_InternalTimer As New InternalTimer()
            ' Per-timer resource management is switched off. The resource index is held only by
            ' the composite's own property, which CreateProperties adds and which this class
            ' manages through ISelfResourceManageable.
            CType(dp_InternalTimer, ISelfResourceManageable).ResourceManagementEnabled = False
            InternalTimerResourceIndexProperty.AddLinkedProperty(dp_InternalTimer.IndexProperty)
            Dim dp_l_Or_EnableTimer As New [Or]()
            Dim dp_rel_FlowDiff_Pos As New GreaterOrEqual()
            Dim dp_c_Zero_FlowDiff As New InternalConstantNumeric()
            Dim dp_c_Zero_LastFlowDiff As New InternalConstantNumeric()
            Dim dp_rel_LastFlowDiff_Pos As New GreaterOrEqual()
            Dim dp_l_Xor_FlowDiffSign As New [Xor]()
            Dim dp_l_Or_Stop As New [Or]()
            Dim dp_m_Subtract_Timer As New Subtract()
            Dim dp_v_ActTimerDelay As New OutgoingTag()
            Dim dp_i_ActTimerDelay As New IncomingTag()
            Dim dp_rel_Remaining_High As New GreaterOrEqual()
            Dim dp_c_MinRemaining As New InternalConstantNumeric()
            ' SetTimerDelay's exported ports. As with Set DamperCmd, its Enabled port comes with
            ' SimpleConditionalBlock.
            dp_sc_SetTimerDelay.CreateExportedInput("TimerDelay", PortType.Numeric, New Point(12, 36))
            dp_sc_SetTimerDelay.CreateExportedOutput("ActTimerDelay", PortType.Numeric, New Point(348, 60))
            ' PositionReached is |DamperCmd - DamperFeedback| <= 1.25. Here DamperCmd is the
            ' top-level tag, the final output including the override.
            Block.CreateLink(dp_c_PositionTolerance.OutputPorts("Output"), dp_rel_PositionReached.InputPorts("Input2"))
            ' Example: DamperCmd 50 and feedback 48.9 give 1.1, so PositionReached is true.
            ' Feedback 48.5 gives 1.5, so it is false.
            Block.CreateLink(dp_m_Subtract_CmdFeedback.OutputPorts("Output"), dp_abs_CmdFeedback.InputPorts("Input"))
            Block.CreateLink(dp_abs_CmdFeedback.OutputPorts("Output"), dp_rel_PositionReached.InputPorts("Input1"))
            Block.CreateLink(dp_rel_PositionReached.OutputPorts("Output"), dp_v_PositionReached.InputPorts("Input"))
            Block.CreateLink(dp_l_And_Position5.OutputPorts("Output"), gpl_se_Position.OutputPorts("Position5%"))
            Block.CreateLink(dp_l_And_Position5.OutputPorts("Output"), dp_l_Or_EnableTimer.InputPorts("Input3"))
            Block.CreateLink(dp_i_PositionReached.OutputPorts("Output"), dp_l_And_Position5.InputPorts("Input3"))
            Block.CreateLink(dp_rel_Error_Low.OutputPorts("Output"), dp_l_Or_Stop.InputPorts("Input1"))
            Block.CreateLink(dp_c_LowError.OutputPorts("Output"), dp_rel_Error_Low.InputPorts("Input2"))
            ' This pulse becomes the InitStopMovement tag at the top level. It is ORed with the
            ' counter and the InitComplete edge into StopMovement.
            Block.CreateLink(dp_rf_StopMovement.OutputPorts("Output"), gpl_se_Position.OutputPorts("StopMovement"))
            Block.CreateLink(dp_c_HighError.OutputPorts("Output"), dp_rel_Error_High.InputPorts("Input2"))
            Block.CreateLink(dp_rel_Error_High.OutputPorts("Output"), dp_l_And_Position5.InputPorts("Input2"))
            Block.CreateLink(dp_l_And_PositionDelay.OutputPorts("Output"), gpl_se_Position.OutputPorts("Position&Delay"))
            Block.CreateLink(dp_l_And_PositionDelay.OutputPorts("Output"), dp_l_Or_EnableTimer.InputPorts("Input2"))
            Block.CreateLink(dp_c_Zero_Timer.OutputPorts("Output"), dp_rel_TimerElapsed.InputPorts("Input2"))
            Block.CreateLink(dp_i_PositionReached_0.OutputPorts("Output"), dp_l_And_PositionDelay.InputPorts("Input2"))
            ' The stop request is ((Error% <= 2) or sign change) and not PositionReached. Only its
            ' rising edge is sent out, so a condition that stays true asserts stop once and then
            ' releases.
            Block.CreateLink(dp_l_And_Stop.OutputPorts("Output"), dp_rf_StopMovement.InputPorts("Input"))
            ' Example: Error% 1.5 while the command is 10 away from feedback gives a stop request.
            ' Once the stop has set the command to feedback, PositionReached becomes true and the
            ' request drops.
            Block.CreateLink(dp_l_Not_Reached.OutputPorts("Output"), dp_l_And_Stop.InputPorts("Input2"))
            Block.CreateLink(dp_i_PositionReached_1.OutputPorts("Output"), dp_l_Not_Reached.InputPorts("Input"))
            Block.CreateLink(dp_sc_SetTimerDelay.OutputPorts("ActTimerDelay"), dp_v_ActTimerDelay.InputPorts("Input"))
            ' SetTimerDelay is enabled by not PositionReached, Position&Delay, or Position5%. The
            ' delay is therefore reloaded throughout movement and again on each step trigger.
            Block.CreateLink(dp_l_Not_Reached_0.OutputPorts("Output"), dp_l_Or_EnableTimer.InputPorts("Input1"))
            ' Position&Delay is (timer output <= 0) and PositionReached.
            Block.CreateLink(dp_rel_TimerElapsed.OutputPorts("Output"), dp_l_And_PositionDelay.InputPorts("Input1"))
            Block.CreateLink(dp_i_PositionReached_2.OutputPorts("Output"), dp_l_Not_Reached_0.InputPorts("Input"))
            ' Example: ActTimerDelay 120 and timer output 115 give 5, so Remaining_High is true.
            ' With Error% 6 and PositionReached, Position5% then fires before the output reaches
            ' 0, which Position&Delay waits for.
            Block.CreateLink(dp_InternalTimer.OutputPorts("Output"), dp_rel_TimerElapsed.InputPorts("Input1"))
            Block.CreateLink(dp_InternalTimer.OutputPorts("Output"), dp_m_Subtract_Timer.InputPorts("Input2"))
            Block.CreateLink(dp_l_Or_EnableTimer.OutputPorts("Output"), dp_sc_SetTimerDelay.InputPorts("Enabled"))
            ' The signs are compared with >= 0 on both sides, so zero counts as non-negative. A
            ' change from 0 to -1 counts as a crossing, but a change from 0 to +1 does not.
            Block.CreateLink(dp_rel_FlowDiff_Pos.OutputPorts("Output"), dp_l_Xor_FlowDiffSign.InputPorts("Input1"))
            ' Example: FlowDiff -30 and LastFlowDiff +10 give false and true. The Xor is then
            ' true, and a stop is requested unless PositionReached.
            Block.CreateLink(dp_c_Zero_FlowDiff.OutputPorts("Output"), dp_rel_FlowDiff_Pos.InputPorts("Input2"))
            Block.CreateLink(dp_c_Zero_LastFlowDiff.OutputPorts("Output"), dp_rel_LastFlowDiff_Pos.InputPorts("Input2"))
            Block.CreateLink(dp_rel_LastFlowDiff_Pos.OutputPorts("Output"), dp_l_Xor_FlowDiffSign.InputPorts("Input2"))
            Block.CreateLink(dp_l_Xor_FlowDiffSign.OutputPorts("Output"), dp_l_Or_Stop.InputPorts("Input2"))
            Block.CreateLink(dp_l_Or_Stop.OutputPorts("Output"), dp_l_And_Stop.InputPorts("Input1"))
            ' Remaining_High is (ActTimerDelay - timer output) >= 5. It is one of three conditions
            ' for Position5%.
            Block.CreateLink(dp_m_Subtract_Timer.OutputPorts("Output"), dp_rel_Remaining_High.InputPorts("Input1"))
            Block.CreateLink(dp_i_ActTimerDelay.OutputPorts("Output"), dp_m_Subtract_Timer.InputPorts("Input1"))
            ' Position5% requires all three of: that timer condition, Error% >= 5, and
            ' PositionReached.
            Block.CreateLink(dp_rel_Remaining_High.OutputPorts("Output"), dp_l_And_Position5.InputPorts("Input1"))
            Block.CreateLink(dp_c_MinRemaining.OutputPorts("Output"), dp_rel_Remaining_High.InputPorts("Input2"))
            Block.CreateLink(gpl_se_Position.InputPorts("DamperCmd"), dp_m_Subtract_CmdFeedback.InputPorts("Input1"))
            Block.CreateLink(gpl_se_Position.InputPorts("DamperFeedback"), dp_m_Subtract_CmdFeedback.InputPorts("Input2"))
            Block.CreateLink(gpl_se_Position.InputPorts("Error%"), dp_rel_Error_Low.InputPorts("Input1"))
            Block.CreateLink(gpl_se_Position.InputPorts("Error%"), dp_rel_Error_High.InputPorts("Input1"))
            ' TimerDelay goes straight into SetTimerDelay. DamperPosition reads it nowhere else.
            Block.CreateLink(gpl_se_Position.InputPorts("TimerDelay"), dp_sc_SetTimerDelay.InputPorts("TimerDelay"))
            Block.CreateLink(gpl_se_Position.InputPorts("FlowDiff"), dp_rel_FlowDiff_Pos.InputPorts("Input1"))
            Block.CreateLink(gpl_se_Position.InputPorts("LastFlowDiff"), dp_rel_LastFlowDiff_Pos.InputPorts("Input1"))
            dp_c_PositionTolerance.SingleValue = CType(1.25!, Single)
            CType(dp_c_PositionTolerance, Block).Bounds = New Rectangle(456, 84, 96, 12)
            dp_v_PositionReached.TagName = "PositionReached"
            CType(dp_v_PositionReached, Block).Bounds = New Rectangle(816, 72, 96, 12)
            CType(dp_m_Subtract_CmdFeedback, Block).Bounds = New Rectangle(180, 48, 96, 60)
            CType(dp_abs_CmdFeedback, Block).Bounds = New Rectangle(348, 48, 96, 48)
            CType(dp_rel_PositionReached, Block).Bounds = New Rectangle(624, 48, 120, 60)
            CType(dp_l_And_Position5, Block).Bounds = New Rectangle(516, 408, 96, 72)
            dp_i_PositionReached.TagName = "PositionReached"
            CType(dp_i_PositionReached, Block).Bounds = New Rectangle(348, 456, 96, 12)
            CType(dp_rel_Error_Low, Block).Bounds = New Rectangle(192, 492, 120, 60)
            ' 2 % lies below FlowError's 3 % movement threshold. Example: at Error% 2.5,
            ' NextMovement is 0 and no low-error stop is requested.
            dp_c_LowError.SingleValue = CType(2.0!, Single)
            CType(dp_c_LowError, Block).Bounds = New Rectangle(24, 528, 96, 12)
            dp_rf_StopMovement.PageSize = New Size(1100, 850)
            CType(dp_rf_StopMovement, Block).Bounds = New Rectangle(828, 492, 96, 48)
            dp_c_HighError.SingleValue = CType(5.0!, Single)
            CType(dp_c_HighError, Block).Bounds = New Rectangle(24, 456, 96, 12)
            CType(dp_rel_Error_High, Block).Bounds = New Rectangle(192, 420, 120, 60)
            CType(dp_l_And_PositionDelay, Block).Bounds = New Rectangle(492, 240, 96, 60)
            dp_c_Zero_Timer.SingleValue = CType(0.0!, Single)
            CType(dp_c_Zero_Timer, Block).Bounds = New Rectangle(24, 276, 96, 12)
            dp_i_PositionReached_0.TagName = "PositionReached"
            CType(dp_i_PositionReached_0, Block).Bounds = New Rectangle(336, 276, 96, 12)
            CType(dp_l_And_Stop, Block).Bounds = New Rectangle(672, 492, 96, 60)
            CType(dp_l_Not_Reached, Block).Bounds = New Rectangle(192, 708, 96, 48)
            dp_i_PositionReached_1.TagName = "PositionReached"
            CType(dp_i_PositionReached_1, Block).Bounds = New Rectangle(24, 732, 96, 12)
            dp_sc_SetTimerDelay.PageSize = New Size(1100, 850)
            CType(dp_sc_SetTimerDelay, Block).Bounds = New Rectangle(792, 120, 156, 60)
            CType(dp_sc_SetTimerDelay, Block).Name = "SetTimerDelay"
            CType(dp_l_Not_Reached_0, Block).Bounds = New Rectangle(492, 168, 96, 48)
            CType(dp_rel_TimerElapsed, Block).Bounds = New Rectangle(192, 240, 120, 60)
            dp_i_PositionReached_2.TagName = "PositionReached"
            CType(dp_i_PositionReached_2, Block).Bounds = New Rectangle(336, 192, 96, 12)
            CType(dp_InternalTimer, Block).Bounds = New Rectangle(12, 228, 108, 48)
            ' Both internal timers are named "Internal Timer". They sit on different sheets.
            CType(dp_InternalTimer, Block).Name = "Internal Timer"
            CType(dp_l_Or_EnableTimer, Block).Bounds = New Rectangle(660, 168, 96, 72)
            CType(dp_rel_FlowDiff_Pos, Block).Bounds = New Rectangle(192, 564, 120, 60)
            dp_c_Zero_FlowDiff.SingleValue = CType(0.0!, Single)
            CType(dp_c_Zero_FlowDiff, Block).Bounds = New Rectangle(24, 600, 96, 12)
            dp_c_Zero_LastFlowDiff.SingleValue = CType(0.0!, Single)
            CType(dp_c_Zero_LastFlowDiff, Block).Bounds = New Rectangle(24, 672, 96, 12)
            CType(dp_rel_LastFlowDiff_Pos, Block).Bounds = New Rectangle(192, 636, 120, 60)
            CType(dp_l_Xor_FlowDiffSign, Block).Bounds = New Rectangle(372, 564, 96, 60)
            CType(dp_l_Or_Stop, Block).Bounds = New Rectangle(516, 492, 96, 60)
            CType(dp_m_Subtract_Timer, Block).Bounds = New Rectangle(192, 312, 96, 60)
            dp_v_ActTimerDelay.TagName = "ActTimerDelay"
            CType(dp_v_ActTimerDelay, Block).Bounds = New Rectangle(996, 144, 96, 12)
            dp_i_ActTimerDelay.TagName = "ActTimerDelay"
            CType(dp_i_ActTimerDelay, Block).Bounds = New Rectangle(24, 336, 96, 12)
            CType(dp_rel_Remaining_High, Block).Bounds = New Rectangle(348, 312, 120, 60)
            dp_c_MinRemaining.SingleValue = CType(5.0!, Single)
            CType(dp_c_MinRemaining, Block).Bounds = New Rectangle(192, 372, 96, 12)
            gpl_se_Position.Shapes.Add(dp_c_PositionTolerance)
            gpl_se_Position.Shapes.Add(dp_v_PositionReached)
            gpl_se_Position.Shapes.Add(dp_m_Subtract_CmdFeedback)
            gpl_se_Position.Shapes.Add(dp_abs_CmdFeedback)
            gpl_se_Position.Shapes.Add(dp_rel_PositionReached)
            gpl_se_Position.Shapes.Add(dp_l_And_Position5)
            gpl_se_Position.Shapes.Add(dp_i_PositionReached)
            gpl_se_Position.Shapes.Add(dp_rel_Error_Low)
            gpl_se_Position.Shapes.Add(dp_c_LowError)
            gpl_se_Position.Shapes.Add(dp_rf_StopMovement)
            gpl_se_Position.Shapes.Add(dp_c_HighError)
            gpl_se_Position.Shapes.Add(dp_rel_Error_High)
            gpl_se_Position.Shapes.Add(dp_l_And_PositionDelay)
            gpl_se_Position.Shapes.Add(dp_c_Zero_Timer)
            gpl_se_Position.Shapes.Add(dp_i_PositionReached_0)
            gpl_se_Position.Shapes.Add(dp_l_And_Stop)
            gpl_se_Position.Shapes.Add(dp_l_Not_Reached)
            gpl_se_Position.Shapes.Add(dp_i_PositionReached_1)
            gpl_se_Position.Shapes.Add(dp_sc_SetTimerDelay)
            gpl_se_Position.Shapes.Add(dp_l_Not_Reached_0)
            gpl_se_Position.Shapes.Add(dp_rel_TimerElapsed)
            gpl_se_Position.Shapes.Add(dp_i_PositionReached_2)
            gpl_se_Position.Shapes.Add(dp_InternalTimer)
            gpl_se_Position.Shapes.Add(dp_l_Or_EnableTimer)
            gpl_se_Position.Shapes.Add(dp_rel_FlowDiff_Pos)
            gpl_se_Position.Shapes.Add(dp_c_Zero_FlowDiff)
            gpl_se_Position.Shapes.Add(dp_c_Zero_LastFlowDiff)
            gpl_se_Position.Shapes.Add(dp_rel_LastFlowDiff_Pos)
            gpl_se_Position.Shapes.Add(dp_l_Xor_FlowDiffSign)
            gpl_se_Position.Shapes.Add(dp_l_Or_Stop)
            gpl_se_Position.Shapes.Add(dp_m_Subtract_Timer)
            gpl_se_Position.Shapes.Add(dp_v_ActTimerDelay)
            gpl_se_Position.Shapes.Add(dp_i_ActTimerDelay)
            gpl_se_Position.Shapes.Add(dp_rel_Remaining_High)
            gpl_se_Position.Shapes.Add(dp_c_MinRemaining)

            '# SetTimerDelay
            Dim td_InternalTimer As New InternalTimer()
            CType(td_InternalTimer, ISelfResourceManageable).ResourceManagementEnabled = False
            ' The index is linked to the same composite property as dp_InternalTimer, so this
            ' timer and that one share one index.
            InternalTimerResourceIndexProperty.AddLinkedProperty(td_InternalTimer.IndexProperty)
            ' The timer is loaded with TimerDelay only while SetTimerDelay is enabled. It is
            ' enabled when the damper has not reached its command, or when Position&Delay or
            ' Position5% fires.
            Block.CreateLink(dp_sc_SetTimerDelay.InputPorts("TimerDelay"), td_InternalTimer.InputPorts("Input"))
            ' ActTimerDelay is TimerDelay passed straight through. It is stored so DamperPosition
            ' can subtract the timer output from the delay that was actually loaded.
            Block.CreateLink(dp_sc_SetTimerDelay.InputPorts("TimerDelay"), dp_sc_SetTimerDelay.OutputPorts("ActTimerDelay"))
            CType(td_InternalTimer, Block).Bounds = New Rectangle(168, 12, 108, 48)
            CType(td_InternalTimer, Block).Name = "Internal Timer"
            ' The timer is the only block added to the SetTimerDelay sheet. ActTimerDelay is
            ' therefore a plain pass-through of TimerDelay.
            dp_sc_SetTimerDelay.Shapes.Add(td_InternalTimer)

        End Sub

        ''' <summary>
        ''' The clone is built through the public constructor, so it gets a fresh inner network.
        ''' CopyShapeProperties then carries over this shape's settings.
        ''' </summary>
        Public Overloads Overrides Function Clone() As Shape

            ' Because the clone comes from the public constructor, it also gets the width of 168
            ' and the "%" output format.
            Dim shap As New ShortStackActuatorControl
            CopyShapeProperties(shap)
            Return shap

        End Function

    End Class

End Namespace
