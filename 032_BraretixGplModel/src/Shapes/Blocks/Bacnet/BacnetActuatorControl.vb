' Builds, for each instance, a closed loop of logic shapes that turns airflow readings and damper
' feedback into one damper command, and exposes the timer index those shapes share. Both
' constructors call CreateBlocks once, and Clone reaches it through the parameterless constructor,
' so every instance owns its own inner network on a top-level page and on the pages of three
' sub-blocks. The raw inputs enter FlowError and FlowSubtract, their results reach Set DamperCmd
' and DamperPosition as tags, and the command leaves through ModeSwitch to both the exported
' output and the DamperCmd tag. That tag comes back as the last command and as the value compared
' with feedback, so each enabled pass builds on what the block last put out. The two inner timers
' are linked to the InternalTimerResourceIndex property, which the two public properties read and
' write as an object and as an Integer.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration
Imports RALNEZO.Gpl.Info.ConfigurationType

Namespace Shapes.Blocks.Bacnet

    ''' <summary>
    ''' VAV damper block whose whole inner network is built by CreateBlocks. FlowError turns the
    ''' flow readings into an error and a step size. Set DamperCmd applies the step. DamperPosition
    ''' decides when the damper has arrived and when to stop or step again. Inner shapes pass values
    ''' through OutgoingTag and IncomingTag pairs, so both sides of a pair must keep the same
    ''' TagName.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("Bacnet"), ContextualHelp(917)> Public Class BacnetActuatorControl
        Inherits CompositeBlock
        Implements ISelfResourceManageable

        ''' <summary>
        ''' Returns the same fixed string for every instance. It does not read Name, so renaming the
        ''' block or its sub-blocks leaves it unchanged.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Actuator Control"
            End Get
        End Property

        ''' <summary>
        ''' The image key differs from ProgrammaticName, so either can change without touching the
        ''' other. Which image the key selects is up to GetBlockImage.
        ''' </summary>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("DamperControl")
        End Function

        ''' <summary>
        ''' Constant for every instance, so the block is grouped with the VAV blocks whatever its
        ''' inputs are connected to.
        ''' </summary>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.VAV
            End Get
        End Property

        ''' <summary>
        ''' Holds the timer index shared by both inner InternalTimer shapes. Each timer's
        ''' IndexProperty is added as a linked property of this one in CreateBlocks.
        ''' Browsable(False) keeps it out of the property grid.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property InternalTimerResourceIndexProperty() As LimitedResourceProperty
            Get
                ' The key must be spelled exactly as in CreateProperties. CType throws
                ' InvalidCastException if the stored entry is some other reference type, so adding
                ' a different class under this key breaks every reader of the property.
                Return CType(Me.Properties("InternalTimerResourceIndex"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Integer view over the same LimitedResourceProperty object. In CreateBlocks, both inner
        ''' timers' IndexProperty objects are passed to that object's AddLinkedProperty, so this one
        ''' number is what both timers are linked to.
        ''' </summary>
        <Browsable(False)> _
        Public Property InternalTimerResourceIndex() As Integer
            Get
                ' CInt rounds a fractional Value and throws if Value cannot be converted to a
                ' number.
                Return CInt(Me.InternalTimerResourceIndexProperty.Value)
            End Get
            Set(ByVal value As Integer)
                ' The Integer goes into Value as is, so reading it back through CInt returns the
                ' same number without rounding.
                Me.InternalTimerResourceIndexProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' NonSerialized, so the flag is not written out. The initializer runs in both
        ''' constructors, so a deserialized block also starts with True.
        ''' </summary>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' Private, so it can only be reached through an ISelfResourceManageable reference.
        ''' CreateBlocks uses the same route when it casts the two inner timers to that interface to
        ''' turn their flag off.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' The cast to IOutputPort is the outside view of the port. CreateBlocks casts the same
        ''' OutputPorts entry to IInputPort so that ModeSwitch can drive it, so one port object is
        ''' used through both interfaces.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property DamperCmdOutput() As IOutputPort
            Get
                Return CType(Me.OutputPorts("DamperCmd"), IOutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Clone calls this constructor, so each copy builds an inner network of its own instead of
        ''' sharing shapes with the source block.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' CreateBlocks must run before the next two lines, because the DamperCmd output port
            ' only exists once CreateExportedOutput has run there.
            Me.CreateBlocks()
            ' CreateBlocks sets PageSize but never Width. Assigning Width after it therefore means
            ' nothing in the build overwrites 168.
            Me.Width = 168
            ' The stepped command is clamped to 0..100, and this gives the output a percent unit.
            Me.DamperCmdOutput.Format = New ConstantTextFormat("%")
        End Sub

        ''' <summary>
        ''' Deserialization constructor. The inner network is rebuilt by CreateBlocks here too.
        ''' Width and the "%" format are set only in the parameterless constructor.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' The base constructor reads info first. Nothing in this class reads info itself, and
            ' CreateBlocks only adds its shapes and links after the base state is in place.
            MyBase.New(info, context)
            ' CreateBlocks assigns PageSize on its first line, so after deserialization the
            ' top-level page is 1100 by 850 whatever the base read from info.
            Me.CreateBlocks()
        End Sub

        ''' <summary>
        ''' CreateBlocks reads this property through InternalTimerResourceIndexProperty to link both
        ''' timers, so it must exist before CreateBlocks runs.
        ''' </summary>
        Protected Overloads Overrides Sub CreateProperties()
            ' The name string is the key that InternalTimerResourceIndexProperty reads back, and
            ' the second argument is the resource type the index refers to. A typo in the key
            ' leaves the typed accessor looking for an entry that was never added.
            Me.Properties.Add(New LimitedResourceProperty("InternalTimerResourceIndex", GetType(Braretix.Gpl.Model.Configuration.InternalTimerResource)))
        End Sub

        ''' <summary>
        ''' Builds the three sub-blocks and the top-level logic around them. The top level decides
        ''' when Set DamperCmd may run through EnableDamperCmd, raises StopMovement at start and on
        ''' first valid feedback, and lets ControlMode swap in a manual position. Bounds and
        ''' PageSize values place shapes on the drawing.
        ''' </summary>
        Public Sub CreateBlocks()
            ' Each sub-block gets the same 1100 by 850 page further down. Every Bounds value is
            ' measured on the page of the block whose Shapes list receives that shape, so inner
            ' and top-level coordinates are independent.
            Me.PageSize = New System.Drawing.Size(1100, 850)
            ' All top-level shapes are declared first. Then ports are created, links made, and tag
            ' names, constants and bounds set, and only after that are the shapes added to
            ' Me.Shapes. The three inner networks further down follow the same order.
            Dim DamperFeedbackOut As New OutgoingTag
            ' Set DamperCmd is a conditional block. Its Enabled input is looked up by name later
            ' without being created in this method, so the port comes with the block type. Here it
            ' is driven only by the EnableDamperCmd tag.
            Dim SetDamperCmd As New SimpleConditionalBlock
            Dim DamperCmdOut As New OutgoingTag
            Dim FeedbackLimit As New Limit
            ' FeedbackHigh and FeedbackLow become FeedbackLimit's High and Low, 100 and −1.
            ' Example: a raw reading of 104 becomes 100 on the DamperFeedback tag, and −3 becomes
            ' −1.
            Dim FeedbackHigh As New InternalConstantNumeric
            Dim FeedbackLow As New InternalConstantNumeric
            Dim Position5Out As New OutgoingTag
            Dim InitOr As New [Or]
            Dim FlowSP0In As New IncomingTag
            Dim PosDelayIn As New IncomingTag
            Dim FlowSP0In_1 As New IncomingTag
            Dim StopMovementIn As New IncomingTag
            Dim NextMovementIn As New IncomingTag
            Dim LastDamperCmdIn As New IncomingTag
            Dim DamperFeedbackIn As New IncomingTag
            Dim ErrorIn As New IncomingTag
            Dim Position5In As New IncomingTag
            Dim StopMovementIn_1 As New IncomingTag
            ' FeedbackNotEqual and NoFeedbackValue form the valid-feedback test. It is the only
            ' input to InitComplete, which gates every enabled pass of Set DamperCmd and, through
            ' its rising edge, one StopMovement pass.
            Dim FeedbackNotEqual As New NotEqual
            Dim NoFeedbackValue As New InternalConstantNumeric
            Dim InitCompleteOut As New OutgoingTag
            Dim InitAnd As New [And]
            Dim InitCompleteIn As New IncomingTag
            Dim EnableDamperCmdOut As New OutgoingTag
            Dim EnableDamperCmdIn As New IncomingTag
            ' FlowError and DamperPosition are plain composites. Unlike Set DamperCmd and
            ' SetTimerDelay, nothing wires an Enabled input on them.
            Dim FlowErrorBlock As New SimpleCompositeBlock
            Dim FlowSP0Out As New OutgoingTag
            Dim ErrorOut As New OutgoingTag
            Dim NextMovementOut As New OutgoingTag
            Dim DamperCmdIn As New IncomingTag
            Dim DamperFeedbackIn_1 As New IncomingTag
            Dim PosDelayOut As New OutgoingTag
            Dim InitStopMovementOut As New OutgoingTag
            Dim ErrorIn_1 As New IncomingTag
            Dim TimerDelayOut As New OutgoingTag
            Dim TimerDelayIn As New IncomingTag
            ' InitRisingEdge turns the level of InitComplete into a one-pass event, so a feedback
            ' signal that stays valid does not hold StopMovement true.
            Dim InitRisingEdge As New RisingEdge
            Dim InitCompleteIn_1 As New IncomingTag
            Dim StopOr As New [Or]
            Dim InitStopMovementIn As New IncomingTag
            Dim StopMovementOut As New OutgoingTag
            Dim DamperPositionBlock As New SimpleCompositeBlock
            ' CounterAdd, CounterSwitch, CounterLessThan and the constants CounterStep,
            ' CounterLimit and CounterZero form the start-up counter. None of them reads an
            ' exported input or a tag, so the count depends only on how many passes have run.
            Dim CounterAdd As New Add
            Dim CounterStep As New InternalConstantNumeric
            Dim CounterLessThan As New LessThan
            Dim CounterLimit As New InternalConstantNumeric
            ' CounterSwitch chooses the amount added on each pass. Its Select comes from the same
            ' comparison that holds StopMovement, which ties the end of counting to the release of
            ' the start-up hold.
            Dim CounterSwitch As New Switch
            Dim CounterZero As New InternalConstantNumeric
            ' ModeSwitch is the single source of both the exported DamperCmd and the DamperCmd
            ' tag. Its Off input takes the stepped command, its On input takes the clamped
            ' DamperPos, and ControlMode selects between them.
            Dim ModeSwitch As New Switch
            Dim PosHigh As New InternalConstantNumeric
            Dim PosLow As New InternalConstantNumeric
            Dim PosLimit As New Limit
            ' FlowSubtract works on the raw Flow and FlowSP inputs, whereas FlowError first raises
            ' both to at least 0. Example: Flow −20 with FlowSP 0 gives a FlowDiff of −20 here,
            ' while FlowError computes 0 − 0.
            Dim FlowSubtract As New Subtract
            Dim FlowDiffOut As New OutgoingTag
            Dim FlowDiffIn As New IncomingTag
            Dim LastFlowDiffOut As New OutgoingTag
            Dim FlowDiffIn_1 As New IncomingTag
            Dim LastFlowDiffIn As New IncomingTag
            ' The Point places the port on the top-level page. The name is the key used by every
            ' Me.InputPorts lookup below, so renaming a port means renaming each of those lookups
            ' too.
            Me.CreateExportedInput("Flow", PortType.Numeric, New System.Drawing.Point(60, 120))
            Me.CreateExportedInput("FlowSP", PortType.Numeric, New System.Drawing.Point(60, 132))
            Me.CreateExportedInput("MaxFlowSP", PortType.Numeric, New System.Drawing.Point(60, 144))
            Me.CreateExportedInput("DamperResp", PortType.Numeric, New System.Drawing.Point(60, 156))
            ' DamperResp may be left unconnected, in which case 15 is used. FlowError still checks
            ' the value against 1..100 and uses 10 outside that range.
            CType(Me.InputPorts("DamperResp"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
            ' 15 lies inside the 1..100 range that FlowError accepts, so an unconnected DamperResp
            ' gives a step scale of 15, not the fallback of 10. Example: FlowError 80 with a
            ' MaxFlowSP tag of 400 gives 80 / 400 × 15 = 3.
            CType(Me.InputPorts("DamperResp"), ExportedInputPort).OptionalValue = 15
            ' DamperFeedback is not marked Optional here. Its raw value feeds FeedbackLimit for
            ' the DamperFeedback tag and FeedbackNotEqual for InitComplete. One reading therefore
            ' decides both the value a stop commands and whether Set DamperCmd may run at all.
            Me.CreateExportedInput("DamperFeedback", PortType.Numeric, New System.Drawing.Point(648, 120))
            ' ControlMode drives only ModeSwitch's Select. Nothing inside the sub-blocks reads it,
            ' so stepping, the timer and the stop logic keep running while the manual position is
            ' on the output.
            Me.CreateExportedInput("ControlMode", PortType.Numeric, New System.Drawing.Point(576, 708))
            ' ControlMode and DamperPos are optional with no OptionalValue set here. They only act
            ' through ModeSwitch and PosLimit.
            CType(Me.InputPorts("ControlMode"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
            Me.CreateExportedInput("DamperPos", PortType.Numeric, New System.Drawing.Point(336, 600))
            CType(Me.InputPorts("DamperPos"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
            ' DamperCmd is the block's only exported output. Everything else the sub-blocks
            ' compute stays inside on tags.
            Me.CreateExportedOutput("DamperCmd", PortType.Numeric, New System.Drawing.Point(912, 684))
            ' These names must match both the outside links that use SetDamperCmd.InputPorts and
            ' OutputPorts and the links made inside Set DamperCmd further down, which use the same
            ' ports from the other side.
            SetDamperCmd.CreateExportedInput("FlowSP_0", PortType.Numeric, New System.Drawing.Point(12, 12))
            SetDamperCmd.CreateExportedInput("StopMovement", PortType.Numeric, New System.Drawing.Point(12, 36))
            SetDamperCmd.CreateExportedInput("NextMovement", PortType.Numeric, New System.Drawing.Point(12, 24))
            ' LastDamperCmd is the one Set DamperCmd input with no inner OutgoingTag. Inside, it
            ' goes straight to CmdAdd's first input.
            SetDamperCmd.CreateExportedInput("LastDamperCmd", PortType.Numeric, New System.Drawing.Point(12, 84))
            SetDamperCmd.CreateExportedInput("DamperFeedback", PortType.Numeric, New System.Drawing.Point(12, 180))
            ' Inside Set DamperCmd, Error% is used only for the delay: above 5 it is one reason to
            ' shorten TimerDelay. It plays no part in choosing the command.
            SetDamperCmd.CreateExportedInput("Error%", PortType.Numeric, New System.Drawing.Point(12, 288))
            ' FlowDiff plays no part in the command. Inside Set DamperCmd it only passes through
            ' to the LastFlowDiff output.
            SetDamperCmd.CreateExportedInput("FlowDiff", PortType.Numeric, New System.Drawing.Point(12, 456))
            SetDamperCmd.CreateExportedOutput("DamperCmd", PortType.Numeric, New System.Drawing.Point(648, 168))
            ' TimerDelay is computed inside Set DamperCmd, but it is applied in DamperPosition,
            ' which loads it into the shared timer.
            SetDamperCmd.CreateExportedOutput("TimerDelay", PortType.Numeric, New System.Drawing.Point(948, 372))
            SetDamperCmd.CreateExportedOutput("LastFlowDiff", PortType.Numeric, New System.Drawing.Point(180, 456))
            ' FlowError receives its four inputs directly from this block's exported inputs, not
            ' through tags.
            FlowErrorBlock.CreateExportedInput("Flow", PortType.Numeric, New System.Drawing.Point(24, 192))
            FlowErrorBlock.CreateExportedInput("FlowSP", PortType.Numeric, New System.Drawing.Point(24, 120))
            FlowErrorBlock.CreateExportedInput("MaxFlowSP", PortType.Numeric, New System.Drawing.Point(24, 36))
            FlowErrorBlock.CreateExportedInput("DamperResp", PortType.Numeric, New System.Drawing.Point(432, 72))
            ' These three outputs are the only results of FlowError used elsewhere. Each is
            ' republished on a top-level tag of the same name.
            FlowErrorBlock.CreateExportedOutput("FlowSP_0", PortType.Numeric, New System.Drawing.Point(384, 468))
            FlowErrorBlock.CreateExportedOutput("Error%", PortType.Numeric, New System.Drawing.Point(912, 396))
            FlowErrorBlock.CreateExportedOutput("NextMovement", PortType.Numeric, New System.Drawing.Point(912, 540))
            ' All six DamperPosition inputs come from tags, never straight from exported inputs.
            ' It therefore sees the clamped feedback, the command after ModeSwitch and the
            ' TimerDelay from the latest enabled pass of Set DamperCmd.
            DamperPositionBlock.CreateExportedInput("DamperCmd", PortType.Numeric, New System.Drawing.Point(24, 72))
            DamperPositionBlock.CreateExportedInput("DamperFeedback", PortType.Numeric, New System.Drawing.Point(24, 84))
            DamperPositionBlock.CreateExportedInput("Error%", PortType.Numeric, New System.Drawing.Point(24, 516))
            ' TimerDelay enters DamperPosition only to be handed to SetTimerDelay, so a new value
            ' has no effect until TimerOr enables a reload.
            DamperPositionBlock.CreateExportedInput("TimerDelay", PortType.Numeric, New System.Drawing.Point(624, 144))
            DamperPositionBlock.CreateExportedInput("FlowDiff", PortType.Numeric, New System.Drawing.Point(24, 588))
            DamperPositionBlock.CreateExportedInput("LastFlowDiff", PortType.Numeric, New System.Drawing.Point(24, 660))
            ' Position5% and Position&Delay leave on tags of the same name, which InitOr reads.
            ' StopMovement leaves under the tag name InitStopMovement, so at top level StopOr
            ' stays the only writer of the StopMovement tag.
            DamperPositionBlock.CreateExportedOutput("Position5%", PortType.Numeric, New System.Drawing.Point(696, 432))
            DamperPositionBlock.CreateExportedOutput("Position&Delay", PortType.Numeric, New System.Drawing.Point(672, 264))
            DamperPositionBlock.CreateExportedOutput("StopMovement", PortType.Numeric, New System.Drawing.Point(984, 516))
            ' DamperPosition reads this tag through TimerDelayIn. It loads the value into the
            ' timer only when its TimerOr is true, so a change of delay takes effect at the next
            ' reload, not when Set DamperCmd computes it.
            Block.CreateLink(CType(SetDamperCmd.OutputPorts("TimerDelay"), IOutputPort), CType(TimerDelayOut.InputPorts("Input"), IInputPort))
            ' In normal mode ModeSwitch passes the stepped command from Set DamperCmd.
            Block.CreateLink(CType(SetDamperCmd.OutputPorts("DamperCmd"), IOutputPort), CType(ModeSwitch.InputPorts("Off"), IInputPort))
            Block.CreateLink(CType(SetDamperCmd.OutputPorts("LastFlowDiff"), IOutputPort), CType(LastFlowDiffOut.InputPorts("Input"), IInputPort))
            ' The feedback tag is clamped to −1..100. The low end of −1 lets the NoFeedbackValue
            ' of −1 through unchanged instead of raising it to 0.
            Block.CreateLink(CType(FeedbackLimit.OutputPorts("Output"), IOutputPort), CType(DamperFeedbackOut.InputPorts("Input"), IInputPort))
            ' Both limits come from constants that no input can change. The low end must stay at
            ' the same −1 that NoFeedbackValue tests for.
            Block.CreateLink(CType(FeedbackHigh.OutputPorts("Output"), IOutputPort), CType(FeedbackLimit.InputPorts("High"), IInputPort))
            Block.CreateLink(CType(FeedbackLow.OutputPorts("Output"), IOutputPort), CType(FeedbackLimit.InputPorts("Low"), IInputPort))
            ' InitOr collects the four events that may enable Set DamperCmd, and InitAnd blocks
            ' all of them until feedback is valid. Example: Position5% true with a raw feedback of
            ' 37 enables the pass. The same event with raw feedback −1 enables nothing, and the
            ' command keeps its last value.
            Block.CreateLink(CType(InitOr.OutputPorts("Output"), IOutputPort), CType(InitAnd.InputPorts("Input1"), IInputPort))
            ' While the setpoint is at or below 0, FlowSP_0 keeps InitOr true on every pass. With
            ' valid feedback, Set DamperCmd then runs each pass and commands 0.
            Block.CreateLink(CType(FlowSP0In.OutputPorts("Output"), IOutputPort), CType(InitOr.InputPorts("Input2"), IInputPort))
            Block.CreateLink(CType(PosDelayIn.OutputPorts("Output"), IOutputPort), CType(InitOr.InputPorts("Input3"), IInputPort))
            ' FlowSP_0 reaches Set DamperCmd through a tag, not a direct link from FlowError's
            ' output. The same tag name also feeds InitOr through FlowSP0In.
            Block.CreateLink(CType(FlowSP0In_1.OutputPorts("Output"), IOutputPort), CType(SetDamperCmd.InputPorts("FlowSP_0"), IInputPort))
            Block.CreateLink(CType(StopMovementIn.OutputPorts("Output"), IOutputPort), CType(SetDamperCmd.InputPorts("StopMovement"), IInputPort))
            Block.CreateLink(CType(NextMovementIn.OutputPorts("Output"), IOutputPort), CType(SetDamperCmd.InputPorts("NextMovement"), IInputPort))
            ' The LastDamperCmd input reads the DamperCmd tag, so the last command is simply the
            ' value the tag holds from the previous write. Example: the tag at 42.8125 with a step
            ' of −0.9375 gives 41.875 on the next enabled pass.
            Block.CreateLink(CType(LastDamperCmdIn.OutputPorts("Output"), IOutputPort), CType(SetDamperCmd.InputPorts("LastDamperCmd"), IInputPort))
            Block.CreateLink(CType(DamperFeedbackIn.OutputPorts("Output"), IOutputPort), CType(SetDamperCmd.InputPorts("DamperFeedback"), IInputPort))
            Block.CreateLink(CType(ErrorIn.OutputPorts("Output"), IOutputPort), CType(SetDamperCmd.InputPorts("Error%"), IInputPort))
            ' Position5% lets a large error take its next step early. Without it, Set DamperCmd
            ' would wait for Position&Delay, that is for the full delay to run out.
            Block.CreateLink(CType(Position5In.OutputPorts("Output"), IOutputPort), CType(InitOr.InputPorts("Input4"), IInputPort))
            ' The counter starts from the first pass whether feedback exists or not. If raw
            ' feedback stays at −1 beyond those ten counts, the counter's hold on StopMovement is
            ' over before InitComplete can enable anything. The InitComplete edge then supplies
            ' the StopMovement pass that makes the first enabled command equal the feedback.
            Block.CreateLink(CType(StopMovementIn_1.OutputPorts("Output"), IOutputPort), CType(InitOr.InputPorts("Input1"), IInputPort))
            ' InitComplete is true once the raw DamperFeedback input differs from −1. It compares
            ' the raw input, not the clamped tag.
            Block.CreateLink(CType(FeedbackNotEqual.OutputPorts("Output"), IOutputPort), CType(InitCompleteOut.InputPorts("Input"), IInputPort))
            ' The comparison is exact, so only −1 means no feedback. A raw reading of −0.5 or 0
            ' counts as present and sets InitComplete true.
            Block.CreateLink(CType(NoFeedbackValue.OutputPorts("Output"), IOutputPort), CType(FeedbackNotEqual.InputPorts("Input2"), IInputPort))
            ' EnableDamperCmd = InitComplete AND (StopMovement OR FlowSP_0 OR Position&Delay OR
            ' Position5%). Set DamperCmd is recomputed only on those events, not on every pass.
            ' While the raw feedback is −1, InitComplete is false and no recompute happens.
            Block.CreateLink(CType(InitAnd.OutputPorts("Output"), IOutputPort), CType(EnableDamperCmdOut.InputPorts("Input"), IInputPort))
            ' InitComplete reaches InitAnd through its own IncomingTag. A second IncomingTag of
            ' the same name feeds InitRisingEdge.
            Block.CreateLink(CType(InitCompleteIn.OutputPorts("Output"), IOutputPort), CType(InitAnd.InputPorts("Input2"), IInputPort))
            ' The Enabled port of Set DamperCmd is driven only by this tag, so every path that
            ' lets the stepped command change goes through InitAnd.
            Block.CreateLink(CType(EnableDamperCmdIn.OutputPorts("Output"), IOutputPort), CType(SetDamperCmd.InputPorts("Enabled"), IInputPort))
            ' Each of FlowError's three outputs is republished on a top-level tag of the same
            ' name. That is the only way Set DamperCmd, InitOr and DamperPosition reach them.
            Block.CreateLink(CType(FlowErrorBlock.OutputPorts("FlowSP_0"), IOutputPort), CType(FlowSP0Out.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(FlowErrorBlock.OutputPorts("Error%"), IOutputPort), CType(ErrorOut.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(FlowErrorBlock.OutputPorts("NextMovement"), IOutputPort), CType(NextMovementOut.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(DamperCmdIn.OutputPorts("Output"), IOutputPort), CType(DamperPositionBlock.InputPorts("DamperCmd"), IInputPort))
            ' DamperPosition gets the clamped feedback, in −1..100. It compares that value with
            ' the command, not the raw reading.
            Block.CreateLink(CType(DamperFeedbackIn_1.OutputPorts("Output"), IOutputPort), CType(DamperPositionBlock.InputPorts("DamperFeedback"), IInputPort))
            ' Error% drives two tests in DamperPosition: 2 or less can request a stop, and 5 or
            ' more can raise Position5%.
            Block.CreateLink(CType(ErrorIn_1.OutputPorts("Output"), IOutputPort), CType(DamperPositionBlock.InputPorts("Error%"), IInputPort))
            Block.CreateLink(CType(TimerDelayIn.OutputPorts("Output"), IOutputPort), CType(DamperPositionBlock.InputPorts("TimerDelay"), IInputPort))
            ' A rising edge of InitComplete pulses StopMovement once. The first enabled pass after
            ' feedback appears therefore commands the measured feedback, unless FlowSP_0 forces 0.
            Block.CreateLink(CType(InitRisingEdge.OutputPorts("Output"), IOutputPort), CType(StopOr.InputPorts("Input3"), IInputPort))
            ' InitRisingEdge reads the InitComplete tag, so it fires when raw feedback changes
            ' from −1 to any other value. If feedback drops back to −1 and later returns, it fires
            ' again.
            Block.CreateLink(CType(InitCompleteIn_1.OutputPorts("Output"), IOutputPort), CType(InitRisingEdge.InputPorts("Input"), IInputPort))
            ' At top level, StopOr is the only writer of the StopMovement tag. Example: on an
            ' early pass the counter alone keeps it true. Once the count is 10, with feedback
            ' steady and DamperPosition quiet, all three inputs are false and it drops.
            Block.CreateLink(CType(StopOr.OutputPorts("Output"), IOutputPort), CType(StopMovementOut.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(InitStopMovementIn.OutputPorts("Output"), IOutputPort), CType(StopOr.InputPorts("Input2"), IInputPort))
            ' Renaming the tag on the way out keeps DamperPosition's pulse as one of StopOr's
            ' inputs instead of a second writer of the StopMovement tag.
            Block.CreateLink(CType(DamperPositionBlock.OutputPorts("StopMovement"), IOutputPort), CType(InitStopMovementOut.InputPorts("Input"), IInputPort))
            ' Position&Delay and Position5% are published under their own names and read only by
            ' InitOr.
            Block.CreateLink(CType(DamperPositionBlock.OutputPorts("Position&Delay"), IOutputPort), CType(PosDelayOut.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(DamperPositionBlock.OutputPorts("Position5%"), IOutputPort), CType(Position5Out.InputPorts("Input"), IInputPort))
            ' This adder feeds itself. Each pass adds CounterSwitch's output to CounterAdd's own
            ' last output: 1 while that sum is below 10, 0 afterwards. From 0 the count goes 1, 2,
            ' … 10 and then stays at 10. Nothing in this block resets it.
            Block.CreateLink(CType(CounterAdd.OutputPorts("Output"), IOutputPort), CType(CounterAdd.InputPorts("Input2"), IInputPort))
            ' CounterLessThan compares the running count with CounterLimit, the constant 10 on its
            ' second input.
            Block.CreateLink(CType(CounterAdd.OutputPorts("Output"), IOutputPort), CType(CounterLessThan.InputPorts("Input1"), IInputPort))
            ' CounterStep (1) is chosen while the count is below the limit, and CounterZero (0)
            ' afterwards, which freezes the sum.
            Block.CreateLink(CType(CounterStep.OutputPorts("Output"), IOutputPort), CType(CounterSwitch.InputPorts("On"), IInputPort))
            ' While the count is under 10, StopMovement is held true, so the early passes command
            ' the measured feedback instead of stepping. After that only InitStopMovement and the
            ' InitComplete edge can raise StopMovement.
            Block.CreateLink(CType(CounterLessThan.OutputPorts("Output"), IOutputPort), CType(StopOr.InputPorts("Input1"), IInputPort))
            ' One comparison both selects the step of 1 or 0 and drives StopOr. Counting therefore
            ' stops on the same pass on which the counter releases StopMovement.
            Block.CreateLink(CType(CounterLessThan.OutputPorts("Output"), IOutputPort), CType(CounterSwitch.InputPorts("Select"), IInputPort))
            Block.CreateLink(CType(CounterLimit.OutputPorts("Output"), IOutputPort), CType(CounterLessThan.InputPorts("Input2"), IInputPort))
            Block.CreateLink(CType(CounterSwitch.OutputPorts("Output"), IOutputPort), CType(CounterAdd.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(CounterZero.OutputPorts("Output"), IOutputPort), CType(CounterSwitch.InputPorts("Off"), IInputPort))
            ' Inside the block the exported output is cast to IInputPort and driven by ModeSwitch.
            ' Whatever is connected to DamperCmd outside therefore sees exactly ModeSwitch's
            ' output.
            Block.CreateLink(CType(ModeSwitch.OutputPorts("Output"), IOutputPort), CType(Me.OutputPorts("DamperCmd"), IInputPort))
            ' The DamperCmd tag carries ModeSwitch's output, not Set DamperCmd's. LastDamperCmd
            ' and PositionReached therefore both see the override value. After an override at 70,
            ' the next enabled step of +2 gives 72.
            Block.CreateLink(CType(ModeSwitch.OutputPorts("Output"), IOutputPort), CType(DamperCmdOut.InputPorts("Input"), IInputPort))
            ' PosLimit keeps DamperPos between PosLow 0 and PosHigh 100. Example: a DamperPos of
            ' 130 gives 100, and −5 gives 0.
            Block.CreateLink(CType(PosHigh.OutputPorts("Output"), IOutputPort), CType(PosLimit.InputPorts("High"), IInputPort))
            Block.CreateLink(CType(PosLow.OutputPorts("Output"), IOutputPort), CType(PosLimit.InputPorts("Low"), IInputPort))
            Block.CreateLink(CType(PosLimit.OutputPorts("Output"), IOutputPort), CType(ModeSwitch.InputPorts("On"), IInputPort))
            ' FlowDiff = Flow − FlowSP, raw and unclamped. It is positive when flow is above
            ' setpoint, the opposite sign to FlowError. Downstream only its sign against 0 is
            ' used.
            Block.CreateLink(CType(FlowSubtract.OutputPorts("Output"), IOutputPort), CType(FlowDiffOut.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(FlowDiffIn.OutputPorts("Output"), IOutputPort), CType(SetDamperCmd.InputPorts("FlowDiff"), IInputPort))
            Block.CreateLink(CType(FlowDiffIn_1.OutputPorts("Output"), IOutputPort), CType(DamperPositionBlock.InputPorts("FlowDiff"), IInputPort))
            Block.CreateLink(CType(LastFlowDiffIn.OutputPorts("Output"), IOutputPort), CType(DamperPositionBlock.InputPorts("LastFlowDiff"), IInputPort))
            ' Inside the block the exported inputs act as sources, cast to IOutputPort. Raw Flow
            ' feeds FlowError and FlowSubtract and reaches no other shape.
            Block.CreateLink(CType(Me.InputPorts("Flow"), IOutputPort), CType(FlowErrorBlock.InputPorts("Flow"), IInputPort))
            Block.CreateLink(CType(Me.InputPorts("Flow"), IOutputPort), CType(FlowSubtract.InputPorts("Input1"), IInputPort))
            ' Raw FlowSP likewise reaches only FlowError and FlowSubtract. Every other part of the
            ' block sees the setpoint only through values derived from it.
            Block.CreateLink(CType(Me.InputPorts("FlowSP"), IOutputPort), CType(FlowErrorBlock.InputPorts("FlowSP"), IInputPort))
            Block.CreateLink(CType(Me.InputPorts("FlowSP"), IOutputPort), CType(FlowSubtract.InputPorts("Input2"), IInputPort))
            ' MaxFlowSP goes only to FlowError, which raises it to at least 100 and to at least
            ' FlowSP before any use.
            Block.CreateLink(CType(Me.InputPorts("MaxFlowSP"), IOutputPort), CType(FlowErrorBlock.InputPorts("MaxFlowSP"), IInputPort))
            ' DamperResp also goes only to FlowError, where the range check picks either it or 10.
            Block.CreateLink(CType(Me.InputPorts("DamperResp"), IOutputPort), CType(FlowErrorBlock.InputPorts("DamperResp"), IInputPort))
            Block.CreateLink(CType(Me.InputPorts("DamperFeedback"), IOutputPort), CType(FeedbackLimit.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(Me.InputPorts("DamperFeedback"), IOutputPort), CType(FeedbackNotEqual.InputPorts("Input1"), IInputPort))
            ' When ControlMode selects On, DamperPos clamped to 0..100 replaces the stepped
            ' command on the output and on the DamperCmd tag.
            Block.CreateLink(CType(Me.InputPorts("ControlMode"), IOutputPort), CType(ModeSwitch.InputPorts("Select"), IInputPort))
            ' DamperPos matters only while ControlMode selects ModeSwitch's On input. Otherwise
            ' its clamped value is computed but not passed on.
            Block.CreateLink(CType(Me.InputPorts("DamperPos"), IOutputPort), CType(PosLimit.InputPorts("Input"), IInputPort))
            ' This one OutgoingTag feeds several IncomingTags of the same name. DamperFeedbackIn
            ' for Set DamperCmd and DamperFeedbackIn_1 for DamperPosition both read the clamped
            ' value.
            DamperFeedbackOut.TagName = "DamperFeedback"
            DamperFeedbackOut.Bounds = New Rectangle(984, 120, 96, 12)
            SetDamperCmd.PageSize = New System.Drawing.Size(1100, 850)
            SetDamperCmd.Bounds = New Rectangle(228, 672, 168, 132)
            SetDamperCmd.Name = "Set DamperCmd"
            DamperCmdOut.TagName = "DamperCmd"
            DamperCmdOut.Bounds = New Rectangle(912, 672, 96, 12)
            FeedbackLimit.Bounds = New Rectangle(816, 96, 96, 72)
            FeedbackHigh.SingleValue = 100
            FeedbackHigh.Bounds = New Rectangle(648, 132, 96, 12)
            FeedbackLow.SingleValue = -1
            FeedbackLow.Bounds = New Rectangle(648, 144, 96, 12)
            ' Position5Out is fed from DamperPosition's Position5% output. Position5In, further
            ' down, carries the same name to InitOr.
            Position5Out.TagName = "Position5%"
            Position5Out.Bounds = New Rectangle(456, 216, 96, 12)
            InitOr.Bounds = New Rectangle(228, 504, 96, 84)
            FlowSP0In.TagName = "FlowSP_0"
            FlowSP0In.Bounds = New Rectangle(60, 540, 96, 12)
            PosDelayIn.TagName = "Position&Delay"
            PosDelayIn.Bounds = New Rectangle(60, 552, 96, 12)
            FlowSP0In_1.TagName = "FlowSP_0"
            FlowSP0In_1.Bounds = New Rectangle(60, 696, 96, 12)
            StopMovementIn.TagName = "StopMovement"
            StopMovementIn.Bounds = New Rectangle(60, 708, 96, 12)
            NextMovementIn.TagName = "NextMovement"
            NextMovementIn.Bounds = New Rectangle(60, 720, 96, 12)
            ' The TagName is DamperCmd, not LastDamperCmd. No tag named LastDamperCmd is created
            ' anywhere in this method.
            LastDamperCmdIn.TagName = "DamperCmd"
            LastDamperCmdIn.Bounds = New Rectangle(60, 732, 96, 12)
            DamperFeedbackIn.TagName = "DamperFeedback"
            DamperFeedbackIn.Bounds = New Rectangle(60, 744, 96, 12)
            ErrorIn.TagName = "Error%"
            ErrorIn.Bounds = New Rectangle(60, 756, 96, 12)
            Position5In.TagName = "Position5%"
            Position5In.Bounds = New Rectangle(60, 564, 96, 12)
            StopMovementIn_1.TagName = "StopMovement"
            StopMovementIn_1.Bounds = New Rectangle(60, 528, 96, 12)
            FeedbackNotEqual.Bounds = New Rectangle(816, 180, 96, 60)
            ' FeedbackLow holds the same −1. Changing this constant alone moves the
            ' missing-feedback test away from the value FeedbackLimit lets through.
            NoFeedbackValue.SingleValue = -1
            NoFeedbackValue.Bounds = New Rectangle(648, 216, 96, 12)
            ' InitCompleteOut has two readers: InitCompleteIn for InitAnd and InitCompleteIn_1 for
            ' the rising edge.
            InitCompleteOut.TagName = "InitComplete"
            InitCompleteOut.Bounds = New Rectangle(984, 204, 96, 12)
            InitAnd.Bounds = New Rectangle(504, 504, 96, 60)
            InitCompleteIn.TagName = "InitComplete"
            InitCompleteIn.Bounds = New Rectangle(336, 540, 96, 12)
            ' EnableDamperCmdOut and EnableDamperCmdIn are the only pair with this name. The tag
            ' connects InitAnd to Set DamperCmd's Enabled port.
            EnableDamperCmdOut.TagName = "EnableDamperCmd"
            EnableDamperCmdOut.Bounds = New Rectangle(672, 528, 96, 12)
            EnableDamperCmdIn.TagName = "EnableDamperCmd"
            EnableDamperCmdIn.Bounds = New Rectangle(60, 780, 96, 12)
            FlowErrorBlock.PageSize = New System.Drawing.Size(1100, 850)
            FlowErrorBlock.Bounds = New Rectangle(228, 96, 156, 84)
            FlowErrorBlock.Name = "FlowError"
            FlowSP0Out.TagName = "FlowSP_0"
            FlowSP0Out.Bounds = New Rectangle(456, 120, 96, 12)
            ErrorOut.TagName = "Error%"
            ErrorOut.Bounds = New Rectangle(456, 132, 96, 12)
            NextMovementOut.TagName = "NextMovement"
            NextMovementOut.Bounds = New Rectangle(456, 144, 96, 12)
            DamperCmdIn.TagName = "DamperCmd"
            DamperCmdIn.Bounds = New Rectangle(60, 216, 96, 12)
            DamperFeedbackIn_1.TagName = "DamperFeedback"
            DamperFeedbackIn_1.Bounds = New Rectangle(60, 228, 96, 12)
            ' PosDelayOut carries DamperPosition's Position&Delay to PosDelayIn. That name
            ' contains an ampersand, and it must be matched exactly on both sides.
            PosDelayOut.TagName = "Position&Delay"
            PosDelayOut.Bounds = New Rectangle(456, 228, 96, 12)
            ' InitStopMovement is written only by DamperPosition's StopMovement output and read
            ' only by StopOr's second input.
            InitStopMovementOut.TagName = "InitStopMovement"
            InitStopMovementOut.Bounds = New Rectangle(456, 240, 96, 12)
            ErrorIn_1.TagName = "Error%"
            ErrorIn_1.Bounds = New Rectangle(60, 240, 96, 12)
            ' TimerDelayOut and TimerDelayIn link an output of Set DamperCmd to an input of
            ' DamperPosition without a direct wire between the two sub-blocks.
            TimerDelayOut.TagName = "TimerDelay"
            TimerDelayOut.Bounds = New Rectangle(468, 708, 96, 12)
            TimerDelayIn.TagName = "TimerDelay"
            TimerDelayIn.Bounds = New Rectangle(60, 252, 96, 12)
            InitRisingEdge.PageSize = New System.Drawing.Size(1100, 850)
            InitRisingEdge.Bounds = New Rectangle(228, 432, 96, 48)
            InitCompleteIn_1.TagName = "InitComplete"
            InitCompleteIn_1.Bounds = New Rectangle(60, 456, 96, 12)
            StopOr.Bounds = New Rectangle(504, 408, 96, 72)
            InitStopMovementIn.TagName = "InitStopMovement"
            InitStopMovementIn.Bounds = New Rectangle(336, 444, 96, 12)
            StopMovementOut.TagName = "StopMovement"
            StopMovementOut.Bounds = New Rectangle(672, 432, 96, 12)
            DamperPositionBlock.PageSize = New System.Drawing.Size(1100, 850)
            DamperPositionBlock.Bounds = New Rectangle(228, 192, 156, 108)
            DamperPositionBlock.Name = "DamperPosition"
            CounterAdd.Bounds = New Rectangle(396, 312, 96, 60)
            CounterStep.SingleValue = 1
            CounterStep.Bounds = New Rectangle(60, 336, 96, 12)
            CounterLessThan.Bounds = New Rectangle(684, 312, 120, 60)
            ' Raising CounterLimit lengthens the start-up hold. A CounterStep of 2 with this limit
            ' would reach 10 after five additions instead of ten.
            CounterLimit.SingleValue = 10
            CounterLimit.Bounds = New Rectangle(516, 348, 96, 12)
            CounterSwitch.Bounds = New Rectangle(228, 312, 96, 72)
            CounterZero.SingleValue = 0
            CounterZero.Bounds = New Rectangle(60, 348, 96, 12)
            ModeSwitch.Bounds = New Rectangle(744, 660, 96, 72)
            PosHigh.SingleValue = 100
            PosHigh.Bounds = New Rectangle(336, 612, 96, 12)
            PosLow.SingleValue = 0
            PosLow.Bounds = New Rectangle(336, 624, 96, 12)
            PosLimit.Bounds = New Rectangle(504, 576, 96, 72)
            FlowSubtract.Bounds = New Rectangle(240, 12, 96, 60)
            ' FlowDiffOut is the only writer of FlowDiff. Both Set DamperCmd and DamperPosition
            ' read it through their own IncomingTag.
            FlowDiffOut.TagName = "FlowDiff"
            FlowDiffOut.Bounds = New Rectangle(408, 36, 96, 12)
            FlowDiffIn.TagName = "FlowDiff"
            FlowDiffIn.Bounds = New Rectangle(60, 768, 96, 12)
            ' LastFlowDiffOut holds the FlowDiff copied on the latest enabled pass. DamperPosition
            ' reads it through LastFlowDiffIn.
            LastFlowDiffOut.TagName = "LastFlowDiff"
            LastFlowDiffOut.Bounds = New Rectangle(468, 720, 96, 12)
            FlowDiffIn_1.TagName = "FlowDiff"
            FlowDiffIn_1.Bounds = New Rectangle(60, 264, 96, 12)
            LastFlowDiffIn.TagName = "LastFlowDiff"
            LastFlowDiffIn.Bounds = New Rectangle(60, 276, 96, 12)
            ' The top-level shapes join this block's page only after every link and setting above
            ' is in place.
            Me.Shapes.Add(DamperFeedbackOut)
            Me.Shapes.Add(SetDamperCmd)
            Me.Shapes.Add(DamperCmdOut)
            Me.Shapes.Add(FeedbackLimit)
            Me.Shapes.Add(FeedbackHigh)
            Me.Shapes.Add(FeedbackLow)
            Me.Shapes.Add(Position5Out)
            Me.Shapes.Add(InitOr)
            Me.Shapes.Add(FlowSP0In)
            Me.Shapes.Add(PosDelayIn)
            Me.Shapes.Add(FlowSP0In_1)
            Me.Shapes.Add(StopMovementIn)
            Me.Shapes.Add(NextMovementIn)
            Me.Shapes.Add(LastDamperCmdIn)
            Me.Shapes.Add(DamperFeedbackIn)
            Me.Shapes.Add(ErrorIn)
            Me.Shapes.Add(Position5In)
            Me.Shapes.Add(StopMovementIn_1)
            Me.Shapes.Add(FeedbackNotEqual)
            Me.Shapes.Add(NoFeedbackValue)
            Me.Shapes.Add(InitCompleteOut)
            Me.Shapes.Add(InitAnd)
            Me.Shapes.Add(InitCompleteIn)
            Me.Shapes.Add(EnableDamperCmdOut)
            Me.Shapes.Add(EnableDamperCmdIn)
            Me.Shapes.Add(FlowErrorBlock)
            Me.Shapes.Add(FlowSP0Out)
            Me.Shapes.Add(ErrorOut)
            Me.Shapes.Add(NextMovementOut)
            Me.Shapes.Add(DamperCmdIn)
            Me.Shapes.Add(DamperFeedbackIn_1)
            Me.Shapes.Add(PosDelayOut)
            Me.Shapes.Add(InitStopMovementOut)
            Me.Shapes.Add(ErrorIn_1)
            Me.Shapes.Add(TimerDelayOut)
            Me.Shapes.Add(TimerDelayIn)
            Me.Shapes.Add(InitRisingEdge)
            Me.Shapes.Add(InitCompleteIn_1)
            Me.Shapes.Add(StopOr)
            Me.Shapes.Add(InitStopMovementIn)
            Me.Shapes.Add(StopMovementOut)
            Me.Shapes.Add(DamperPositionBlock)
            Me.Shapes.Add(CounterAdd)
            Me.Shapes.Add(CounterStep)
            Me.Shapes.Add(CounterLessThan)
            Me.Shapes.Add(CounterLimit)
            Me.Shapes.Add(CounterSwitch)
            Me.Shapes.Add(CounterZero)
            Me.Shapes.Add(ModeSwitch)
            Me.Shapes.Add(PosHigh)
            Me.Shapes.Add(PosLow)
            Me.Shapes.Add(PosLimit)
            Me.Shapes.Add(FlowSubtract)
            Me.Shapes.Add(FlowDiffOut)
            Me.Shapes.Add(FlowDiffIn)
            Me.Shapes.Add(LastFlowDiffOut)
            Me.Shapes.Add(FlowDiffIn_1)
            Me.Shapes.Add(LastFlowDiffIn)
            ' Contents of Set DamperCmd. They are linked among themselves and to Set DamperCmd's
            ' own exported ports, then added to SetDamperCmd.Shapes.
            Dim CmdFlowSP0In As New IncomingTag
            Dim CmdFlowSP0Out As New OutgoingTag
            Dim CmdNextMovementOut As New OutgoingTag
            ' CmdSwitch and CmdStopSwitch are nested. The outer one decides between 0 and the
            ' inner one, and the inner one decides between the feedback and NextCommand.
            Dim CmdSwitch As New Switch
            Dim CmdZero As New InternalConstantNumeric
            Dim CmdStopSwitch As New Switch
            ' CmdAdd and CmdLimit build NextCommand. They are the only shapes here that use the
            ' LastDamperCmd input.
            Dim CmdAdd As New Add
            Dim CmdNextMovementIn As New IncomingTag
            Dim CmdLimit As New Limit
            Dim CmdHigh As New InternalConstantNumeric
            Dim CmdLow As New InternalConstantNumeric
            Dim NextCommandOut As New OutgoingTag
            Dim NextCommandIn As New IncomingTag
            Dim CmdStopMovementIn As New IncomingTag
            Dim CmdStopMovementOut As New OutgoingTag
            Dim DecreaseTimerOut As New OutgoingTag
            Dim ErrorGreaterThan As New GreaterThan
            Dim TimerSwitch As New Switch
            Dim DecreaseTimerIn As New IncomingTag
            Dim TimerAdd As New Add
            Dim TimerHigh As New InternalConstantNumeric
            Dim TimerDecrement As New InternalConstantNumeric
            Dim ErrorThreshold As New InternalConstantNumeric
            Dim DecreaseOr As New [Or]
            Dim CmdStopMovementIn_1 As New IncomingTag
            Dim CmdFlowSP0In_1 As New IncomingTag
            Dim TimerIncrement As New InternalConstantNumeric
            Dim TimerLow As New InternalConstantNumeric
            Dim TimerLimit As New Limit
            Block.CreateLink(CType(CmdFlowSP0In.OutputPorts("Output"), IOutputPort), CType(CmdSwitch.InputPorts("Select"), IInputPort))
            ' Priority of the command: FlowSP_0 gives 0; otherwise StopMovement gives the measured
            ' feedback; otherwise the stepped NextCommand.
            Block.CreateLink(CType(CmdSwitch.OutputPorts("Output"), IOutputPort), CType(SetDamperCmd.OutputPorts("DamperCmd"), IInputPort))
            ' Example with LastDamperCmd 40, NextMovement 2.8125 and feedback 37: FlowSP_0 true
            ' gives 0. Otherwise StopMovement true gives 37. Otherwise the result is 42.8125.
            Block.CreateLink(CType(CmdZero.OutputPorts("Output"), IOutputPort), CType(CmdSwitch.InputPorts("On"), IInputPort))
            Block.CreateLink(CType(CmdStopSwitch.OutputPorts("Output"), IOutputPort), CType(CmdSwitch.InputPorts("Off"), IInputPort))
            ' NextCommand = LastDamperCmd + NextMovement, clamped to 0..100. Examples: 40 + 2.8125
            ' = 42.8125; 99 + 2.8125 = 100; 1 − 3 = 0.
            Block.CreateLink(CType(CmdAdd.OutputPorts("Output"), IOutputPort), CType(CmdLimit.InputPorts("Input"), IInputPort))
            ' CmdAdd's second operand is NextMovement, read through an inner tag. Its first
            ' operand is the LastDamperCmd input, linked directly further down.
            Block.CreateLink(CType(CmdNextMovementIn.OutputPorts("Output"), IOutputPort), CType(CmdAdd.InputPorts("Input2"), IInputPort))
            Block.CreateLink(CType(CmdLimit.OutputPorts("Output"), IOutputPort), CType(NextCommandOut.InputPorts("Input"), IInputPort))
            ' The 0..100 clamp applies only to the stepped path. The FlowSP_0 path and the
            ' StopMovement path bypass CmdLimit.
            Block.CreateLink(CType(CmdHigh.OutputPorts("Output"), IOutputPort), CType(CmdLimit.InputPorts("High"), IInputPort))
            Block.CreateLink(CType(CmdLow.OutputPorts("Output"), IOutputPort), CType(CmdLimit.InputPorts("Low"), IInputPort))
            ' NextCommand reaches CmdStopSwitch's Off input through an inner tag pair instead of a
            ' direct link.
            Block.CreateLink(CType(NextCommandIn.OutputPorts("Output"), IOutputPort), CType(CmdStopSwitch.InputPorts("Off"), IInputPort))
            ' StopMovement selects between the measured feedback and NextCommand. CmdSwitch above
            ' it passes this choice on only while FlowSP_0 is false.
            Block.CreateLink(CType(CmdStopMovementIn.OutputPorts("Output"), IOutputPort), CType(CmdStopSwitch.InputPorts("Select"), IInputPort))
            ' An Error% above ErrorThreshold (5) is one of the three reasons to shorten the delay.
            Block.CreateLink(CType(ErrorGreaterThan.OutputPorts("Output"), IOutputPort), CType(DecreaseOr.InputPorts("Input2"), IInputPort))
            ' Example of the delay on enabled passes with no stop and no zero setpoint: an Error%
            ' of 10 takes 15 off the delay, and an Error% of 4 adds 15. The delay stays short
            ' while the error is large and lengthens once it is small.
            Block.CreateLink(CType(TimerSwitch.OutputPorts("Output"), IOutputPort), CType(TimerAdd.InputPorts("Input1"), IInputPort))
            ' DecreaseTimer selects −15 (On) or +15 (Off) as the change to add.
            Block.CreateLink(CType(DecreaseTimerIn.OutputPorts("Output"), IOutputPort), CType(TimerSwitch.InputPorts("Select"), IInputPort))
            ' The sum is clamped before it is output or fed back, so no value outside 5..300
            ' reaches the TimerDelay tag.
            Block.CreateLink(CType(TimerAdd.OutputPorts("Output"), IOutputPort), CType(TimerLimit.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(TimerHigh.OutputPorts("Output"), IOutputPort), CType(TimerLimit.InputPorts("High"), IInputPort))
            ' The decrement sits on On because DecreaseTimer true means a stop, a large error or a
            ' zero setpoint. Each of these calls for a quicker next step.
            Block.CreateLink(CType(TimerDecrement.OutputPorts("Output"), IOutputPort), CType(TimerSwitch.InputPorts("On"), IInputPort))
            Block.CreateLink(CType(ErrorThreshold.OutputPorts("Output"), IOutputPort), CType(ErrorGreaterThan.InputPorts("Input2"), IInputPort))
            ' DecreaseTimer is true when a stop is requested, when Error% is above 5, or when
            ' FlowSP_0 is set. Any of these shortens the delay by 15; otherwise it grows by 15.
            Block.CreateLink(CType(DecreaseOr.OutputPorts("Output"), IOutputPort), CType(DecreaseTimerOut.InputPorts("Input"), IInputPort))
            ' The same StopMovement and FlowSP_0 values that choose the command also shorten the
            ' delay. They are read here through separate inner IncomingTags.
            Block.CreateLink(CType(CmdStopMovementIn_1.OutputPorts("Output"), IOutputPort), CType(DecreaseOr.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(CmdFlowSP0In_1.OutputPorts("Output"), IOutputPort), CType(DecreaseOr.InputPorts("Input3"), IInputPort))
            Block.CreateLink(CType(TimerIncrement.OutputPorts("Output"), IOutputPort), CType(TimerSwitch.InputPorts("Off"), IInputPort))
            ' TimerLow (5) is also the Elapsed limit used by Position5% in DamperPosition.
            Block.CreateLink(CType(TimerLow.OutputPorts("Output"), IOutputPort), CType(TimerLimit.InputPorts("Low"), IInputPort))
            ' TimerDelay loop: the previous clamped value plus −15 or +15, clamped to 5..300. From
            ' 5, nineteen increasing passes give 290 and the twentieth gives 305, which is clamped
            ' to 300. From 300, twenty decreasing passes reach the floor of 5. The delay changes
            ' per enabled pass of this block.
            Block.CreateLink(CType(TimerLimit.OutputPorts("Output"), IOutputPort), CType(SetDamperCmd.OutputPorts("TimerDelay"), IInputPort))
            ' The clamped output is fed back as the next pass's starting value. This keeps the
            ' running value inside 5..300 before each step, not only after it.
            Block.CreateLink(CType(TimerLimit.OutputPorts("Output"), IOutputPort), CType(TimerAdd.InputPorts("Input2"), IInputPort))
            ' Set DamperCmd's own FlowSP_0, StopMovement and NextMovement inputs are republished
            ' on inner OutgoingTags with the same names the top level uses. The inner IncomingTags
            ' of those names read these values.
            Block.CreateLink(CType(SetDamperCmd.InputPorts("FlowSP_0"), IOutputPort), CType(CmdFlowSP0Out.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(SetDamperCmd.InputPorts("StopMovement"), IOutputPort), CType(CmdStopMovementOut.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(SetDamperCmd.InputPorts("NextMovement"), IOutputPort), CType(CmdNextMovementOut.InputPorts("Input"), IInputPort))
            ' LastDamperCmd goes directly to CmdAdd, so each NextCommand is computed from the
            ' value the DamperCmd tag held when the pass ran.
            Block.CreateLink(CType(SetDamperCmd.InputPorts("LastDamperCmd"), IOutputPort), CType(CmdAdd.InputPorts("Input1"), IInputPort))
            ' A stop commands the position the damper reports, so a move still in progress ends
            ' where the damper is. This input is the top-level DamperFeedback tag, which lies in
            ' −1..100.
            Block.CreateLink(CType(SetDamperCmd.InputPorts("DamperFeedback"), IOutputPort), CType(CmdStopSwitch.InputPorts("On"), IInputPort))
            ' The comparisons differ: this one is strictly greater than 5, while the Position5%
            ' test in DamperPosition is 5 or more. Example: an Error% of exactly 5 does not
            ' shorten the delay by itself, yet it can still raise Position5%.
            Block.CreateLink(CType(SetDamperCmd.InputPorts("Error%"), IOutputPort), CType(ErrorGreaterThan.InputPorts("Input1"), IInputPort))
            ' FlowDiff passes straight through to LastFlowDiff inside this conditional block, so
            ' LastFlowDiff is only refreshed on passes where Enabled is true. DamperPosition
            ' compares it with the live FlowDiff to tell whether flow has crossed the setpoint
            ' since the last command.
            Block.CreateLink(CType(SetDamperCmd.InputPorts("FlowDiff"), IOutputPort), CType(SetDamperCmd.OutputPorts("LastFlowDiff"), IInputPort))
            CmdFlowSP0In.TagName = "FlowSP_0"
            CmdFlowSP0In.Bounds = New Rectangle(312, 192, 96, 12)
            CmdFlowSP0Out.TagName = "FlowSP_0"
            CmdFlowSP0Out.Bounds = New Rectangle(180, 12, 96, 12)
            CmdNextMovementOut.TagName = "NextMovement"
            CmdNextMovementOut.Bounds = New Rectangle(180, 24, 96, 12)
            CmdSwitch.Bounds = New Rectangle(480, 144, 96, 72)
            CmdZero.SingleValue = 0
            CmdZero.Bounds = New Rectangle(312, 168, 96, 12)
            CmdStopSwitch.Bounds = New Rectangle(180, 156, 96, 72)
            CmdAdd.Bounds = New Rectangle(180, 60, 96, 60)
            CmdNextMovementIn.TagName = "NextMovement"
            CmdNextMovementIn.Bounds = New Rectangle(12, 96, 96, 12)
            CmdLimit.Bounds = New Rectangle(480, 60, 96, 72)
            CmdHigh.SingleValue = 100
            CmdHigh.Bounds = New Rectangle(312, 96, 96, 12)
            CmdLow.SingleValue = 0
            CmdLow.Bounds = New Rectangle(312, 108, 96, 12)
            ' NextCommandOut is fed by CmdLimit, so the tag always lies in 0..100.
            NextCommandOut.TagName = "NextCommand"
            NextCommandOut.Bounds = New Rectangle(648, 84, 96, 12)
            NextCommandIn.TagName = "NextCommand"
            NextCommandIn.Bounds = New Rectangle(12, 192, 96, 12)
            CmdStopMovementIn.TagName = "StopMovement"
            CmdStopMovementIn.Bounds = New Rectangle(12, 204, 96, 12)
            CmdStopMovementOut.TagName = "StopMovement"
            CmdStopMovementOut.Bounds = New Rectangle(180, 36, 96, 12)
            ' DecreaseTimer is used only inside Set DamperCmd, where it selects TimerSwitch.
            DecreaseTimerOut.TagName = "DecreaseTimer"
            DecreaseTimerOut.Bounds = New Rectangle(648, 276, 96, 12)
            ErrorGreaterThan.Bounds = New Rectangle(180, 264, 120, 60)
            TimerSwitch.Bounds = New Rectangle(180, 348, 96, 72)
            DecreaseTimerIn.TagName = "DecreaseTimer"
            DecreaseTimerIn.Bounds = New Rectangle(12, 396, 96, 12)
            TimerAdd.Bounds = New Rectangle(480, 348, 96, 60)
            ' 300 is the longest delay the tag can carry. Going up from the floor of 5, the values
            ' before clamping are 5, 20, 35 and so on up to 290, then 305, which the clamp turns
            ' into 300.
            TimerHigh.SingleValue = 300
            TimerHigh.Bounds = New Rectangle(588, 384, 96, 12)
            ' Decrement and increment are equal in size, so one decreasing and one increasing pass
            ' cancel out. Example: 120 gives 105 and then 120 again.
            TimerDecrement.SingleValue = -15
            TimerDecrement.Bounds = New Rectangle(12, 372, 96, 12)
            ErrorThreshold.SingleValue = 5
            ErrorThreshold.Bounds = New Rectangle(12, 300, 96, 12)
            DecreaseOr.Bounds = New Rectangle(480, 252, 96, 72)
            CmdStopMovementIn_1.TagName = "StopMovement"
            CmdStopMovementIn_1.Bounds = New Rectangle(312, 276, 96, 12)
            CmdFlowSP0In_1.TagName = "FlowSP_0"
            CmdFlowSP0In_1.Bounds = New Rectangle(312, 300, 96, 12)
            TimerIncrement.SingleValue = 15
            TimerIncrement.Bounds = New Rectangle(12, 384, 96, 12)
            TimerLow.SingleValue = 5
            TimerLow.Bounds = New Rectangle(588, 396, 96, 12)
            TimerLimit.Bounds = New Rectangle(756, 348, 96, 72)
            ' These shapes belong to Set DamperCmd's page. They run only on the passes on which it
            ' is enabled.
            SetDamperCmd.Shapes.Add(CmdFlowSP0In)
            SetDamperCmd.Shapes.Add(CmdFlowSP0Out)
            SetDamperCmd.Shapes.Add(CmdNextMovementOut)
            SetDamperCmd.Shapes.Add(CmdSwitch)
            SetDamperCmd.Shapes.Add(CmdZero)
            SetDamperCmd.Shapes.Add(CmdStopSwitch)
            SetDamperCmd.Shapes.Add(CmdAdd)
            SetDamperCmd.Shapes.Add(CmdNextMovementIn)
            SetDamperCmd.Shapes.Add(CmdLimit)
            SetDamperCmd.Shapes.Add(CmdHigh)
            SetDamperCmd.Shapes.Add(CmdLow)
            SetDamperCmd.Shapes.Add(NextCommandOut)
            SetDamperCmd.Shapes.Add(NextCommandIn)
            SetDamperCmd.Shapes.Add(CmdStopMovementIn)
            SetDamperCmd.Shapes.Add(CmdStopMovementOut)
            SetDamperCmd.Shapes.Add(DecreaseTimerOut)
            SetDamperCmd.Shapes.Add(ErrorGreaterThan)
            SetDamperCmd.Shapes.Add(TimerSwitch)
            SetDamperCmd.Shapes.Add(DecreaseTimerIn)
            SetDamperCmd.Shapes.Add(TimerAdd)
            SetDamperCmd.Shapes.Add(TimerHigh)
            SetDamperCmd.Shapes.Add(TimerDecrement)
            SetDamperCmd.Shapes.Add(ErrorThreshold)
            SetDamperCmd.Shapes.Add(DecreaseOr)
            SetDamperCmd.Shapes.Add(CmdStopMovementIn_1)
            SetDamperCmd.Shapes.Add(CmdFlowSP0In_1)
            SetDamperCmd.Shapes.Add(TimerIncrement)
            SetDamperCmd.Shapes.Add(TimerLow)
            SetDamperCmd.Shapes.Add(TimerLimit)
            ' Contents of FlowError: floors for flow and setpoint, the MaxFlowSP tag, the clamped
            ' FlowError, Error%, the step with its deadband, and the DamperResp range check.
            Dim ErrSubtract As New Subtract
            Dim ErrMaxFlowSPIn As New IncomingTag
            Dim ErrMaxFlowSPIn_1 As New IncomingTag
            Dim ErrNegMultiply As New Multiply
            Dim ErrMinusOne As New InternalConstantNumeric
            Dim ErrFlowSPIn As New IncomingTag
            Dim ErrLimit As New Limit
            Dim ErrPercent As New InternalConstantNumeric
            Dim ErrPercentMultiply As New Multiply
            Dim ErrMaxFlowSPIn_2 As New IncomingTag
            Dim NomDivide As New Divide
            Dim ErrAbsolute As New Absolute
            Dim NomDivisor As New InternalConstantNumeric
            Dim ErrFlowSPIn_1 As New IncomingTag
            Dim MaxFlowNomIn As New IncomingTag
            Dim MaxFlowNomOut As New OutgoingTag
            Dim NomMaximum As New Maximum
            Dim ErrDivide As New Divide
            Dim FlowFloor As New InternalConstantNumeric
            Dim FlowSPFloor As New InternalConstantNumeric
            Dim ErrFlowSPOut As New OutgoingTag
            Dim FlowMaximum As New Maximum
            Dim FlowSPMaximum As New Maximum
            Dim FlowSPLessOrEqual As New LessOrEqual
            Dim ErrFlowSPIn_2 As New IncomingTag
            Dim FlowSPZero As New InternalConstantNumeric
            Dim MoveDivide As New Divide
            Dim MoveMultiply As New Multiply
            Dim DamperRespIn As New IncomingTag
            Dim MoveSwitch As New Switch
            Dim MoveZero As New InternalConstantNumeric
            Dim FlowErrorIn As New IncomingTag
            Dim ErrGreaterOrEqual As New GreaterOrEqual
            Dim ErrPercentIn As New IncomingTag
            Dim ErrDeadband As New InternalConstantNumeric
            Dim ErrMaxFlowSPIn_3 As New IncomingTag
            Dim MaxFlowMaximum As New Maximum
            Dim MaxFlowFloor As New InternalConstantNumeric
            Dim ErrMaxFlowSPOut As New OutgoingTag
            Dim RespHigh As New InternalConstantNumeric
            Dim RespLow As New InternalConstantNumeric
            Dim DamperRespOut As New OutgoingTag
            Dim FlowErrorOut As New OutgoingTag
            Dim FlowErrorIn_1 As New IncomingTag
            Dim ErrPercentOut As New OutgoingTag
            Dim RespBetween As New Between
            Dim RespSwitch As New Switch
            Dim RespDefault As New InternalConstantNumeric
            ' FlowError = FlowSP tag − max(Flow, 0). It is positive when flow is below setpoint.
            ' Example: 400 − 250 = 150.
            Block.CreateLink(CType(ErrSubtract.OutputPorts("Output"), IOutputPort), CType(ErrLimit.InputPorts("Input"), IInputPort))
            ' ErrLimit's High is the MaxFlowSP tag, and its Low is that tag multiplied by −1.
            ' Example: FlowSP 400, Flow 1500 and MaxFlowSP 800 give 400 − 1500 = −1100, which is
            ' clamped to −800.
            Block.CreateLink(CType(ErrMaxFlowSPIn.OutputPorts("Output"), IOutputPort), CType(ErrLimit.InputPorts("High"), IInputPort))
            ' ErrNegMultiply multiplies the MaxFlowSP tag by ErrMinusOne (−1), the only negative
            ' constant in FlowError.
            Block.CreateLink(CType(ErrMaxFlowSPIn_1.OutputPorts("Output"), IOutputPort), CType(ErrNegMultiply.InputPorts("Input1"), IInputPort))
            ' The low limit is −MaxFlowSP tag, at most −100, and the high limit is at least 100,
            ' so Low is always below High.
            Block.CreateLink(CType(ErrNegMultiply.OutputPorts("Output"), IOutputPort), CType(ErrLimit.InputPorts("Low"), IInputPort))
            Block.CreateLink(CType(ErrMinusOne.OutputPorts("Output"), IOutputPort), CType(ErrNegMultiply.InputPorts("Input2"), IInputPort))
            ' Input1 is the floored FlowSP tag and Input2 the floored flow, so the subtraction
            ' never sees a negative operand.
            Block.CreateLink(CType(ErrFlowSPIn.OutputPorts("Output"), IOutputPort), CType(ErrSubtract.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(ErrLimit.OutputPorts("Output"), IOutputPort), CType(FlowErrorOut.InputPorts("Input"), IInputPort))
            ' ErrPercent (100) is the second factor, so Error% is a percentage of the nominal base
            ' rather than a fraction.
            Block.CreateLink(CType(ErrPercent.OutputPorts("Output"), IOutputPort), CType(ErrPercentMultiply.InputPorts("Input2"), IInputPort))
            ' Error% is published twice: on the exported output for the top level, and on an inner
            ' tag that the deadband test reads.
            Block.CreateLink(CType(ErrPercentMultiply.OutputPorts("Output"), IOutputPort), CType(FlowErrorBlock.OutputPorts("Error%"), IInputPort))
            Block.CreateLink(CType(ErrPercentMultiply.OutputPorts("Output"), IOutputPort), CType(ErrPercentOut.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(ErrMaxFlowSPIn_2.OutputPorts("Output"), IOutputPort), CType(NomDivide.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(NomDivide.OutputPorts("Output"), IOutputPort), CType(NomMaximum.InputPorts("Input1"), IInputPort))
            ' The absolute value is taken before dividing, so Error% measures only the size of the
            ' error. The sign is carried by FlowError into the step.
            Block.CreateLink(CType(ErrAbsolute.OutputPorts("Output"), IOutputPort), CType(ErrDivide.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(NomDivisor.OutputPorts("Output"), IOutputPort), CType(NomDivide.InputPorts("Input2"), IInputPort))
            ' The floored setpoint is the second candidate for the base. Example: FlowSP 400 with
            ' a MaxFlowSP tag of 800 gives max(40, 400) = 400.
            Block.CreateLink(CType(ErrFlowSPIn_1.OutputPorts("Output"), IOutputPort), CType(NomMaximum.InputPorts("Input2"), IInputPort))
            ' Example for a small setpoint: FlowSP 20, MaxFlowSP 800 and Flow 0 give a base of
            ' max(40, 20) = 40 and a FlowError of 20. Error% is then 20 / 40 × 100 = 50, while 20
            ' / 800 × 15 = 0.375 is the step.
            Block.CreateLink(CType(MaxFlowNomIn.OutputPorts("Output"), IOutputPort), CType(ErrDivide.InputPorts("Input2"), IInputPort))
            ' MaxFlowSP5%Nom = max(MaxFlowSP tag / 20, FlowSP tag) is the base for Error%. Because
            ' the MaxFlowSP tag is at least 100, this base is at least 5, so Error% never divides
            ' by zero. Example: FlowSP 0 with MaxFlowSP 800 gives 40; FlowSP 400 gives 400.
            Block.CreateLink(CType(NomMaximum.OutputPorts("Output"), IOutputPort), CType(MaxFlowNomOut.InputPorts("Input"), IInputPort))
            ' Error% = |FlowError| / MaxFlowSP5%Nom × 100, which is never negative. Example: 150 /
            ' 400 × 100 = 37.5.
            Block.CreateLink(CType(ErrDivide.OutputPorts("Output"), IOutputPort), CType(ErrPercentMultiply.InputPorts("Input1"), IInputPort))
            ' FlowFloor and FlowSPFloor are both 0, so each Maximum takes the larger of its
            ' reading and 0.
            Block.CreateLink(CType(FlowFloor.OutputPorts("Output"), IOutputPort), CType(FlowMaximum.InputPorts("Input2"), IInputPort))
            Block.CreateLink(CType(FlowSPFloor.OutputPorts("Output"), IOutputPort), CType(FlowSPMaximum.InputPorts("Input2"), IInputPort))
            ' Example: a flow reading of −15 with FlowSP 300 counts as 0 and gives a FlowError of
            ' 300.
            Block.CreateLink(CType(FlowMaximum.OutputPorts("Output"), IOutputPort), CType(ErrSubtract.InputPorts("Input2"), IInputPort))
            ' The FlowSP tag inside FlowError is the setpoint raised to at least 0. FlowMaximum
            ' likewise raises negative flow readings to 0 before the subtraction.
            Block.CreateLink(CType(FlowSPMaximum.OutputPorts("Output"), IOutputPort), CType(ErrFlowSPOut.InputPorts("Input"), IInputPort))
            ' FlowSP_0 is true exactly when the raw FlowSP is 0 or negative, because the tag it
            ' reads never drops below 0.
            Block.CreateLink(CType(FlowSPLessOrEqual.OutputPorts("Output"), IOutputPort), CType(FlowErrorBlock.OutputPorts("FlowSP_0"), IInputPort))
            Block.CreateLink(CType(ErrFlowSPIn_2.OutputPorts("Output"), IOutputPort), CType(FlowSPLessOrEqual.InputPorts("Input1"), IInputPort))
            ' FlowSPZero is the constant 0 that the floored setpoint is compared with.
            Block.CreateLink(CType(FlowSPZero.OutputPorts("Output"), IOutputPort), CType(FlowSPLessOrEqual.InputPorts("Input2"), IInputPort))
            ' NextMovement = FlowError / MaxFlowSP tag × DamperResp. FlowError is limited to
            ' ±MaxFlowSP tag, so one step is at most DamperResp and carries FlowError's sign.
            ' Example: 150 / 800 × 15 = 2.8125. With flow at 450 instead of 250, −50 / 800 × 15 =
            ' −0.9375.
            Block.CreateLink(CType(MoveDivide.OutputPorts("Output"), IOutputPort), CType(MoveMultiply.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(MoveMultiply.OutputPorts("Output"), IOutputPort), CType(MoveSwitch.InputPorts("On"), IInputPort))
            ' The scale is the DamperResp tag after the range check, not the raw input.
            Block.CreateLink(CType(DamperRespIn.OutputPorts("Output"), IOutputPort), CType(MoveMultiply.InputPorts("Input2"), IInputPort))
            Block.CreateLink(CType(MoveSwitch.OutputPorts("Output"), IOutputPort), CType(FlowErrorBlock.OutputPorts("NextMovement"), IInputPort))
            Block.CreateLink(CType(MoveZero.OutputPorts("Output"), IOutputPort), CType(MoveSwitch.InputPorts("Off"), IInputPort))
            ' MoveDivide's dividend is the clamped FlowError read from its tag. Its divisor, on a
            ' later link, is the MaxFlowSP tag, which is at least 100.
            Block.CreateLink(CType(FlowErrorIn.OutputPorts("Output"), IOutputPort), CType(MoveDivide.InputPorts("Input1"), IInputPort))
            ' Deadband: below an Error% of 3 the step is 0, so an enabled pass leaves the stepped
            ' command unchanged.
            Block.CreateLink(CType(ErrGreaterOrEqual.OutputPorts("Output"), IOutputPort), CType(MoveSwitch.InputPorts("Select"), IInputPort))
            ' Example at the boundary: an Error% of exactly 3 passes the test of 3 or more, so the
            ' step is applied, while 2.99 gives a step of 0.
            Block.CreateLink(CType(ErrPercentIn.OutputPorts("Output"), IOutputPort), CType(ErrGreaterOrEqual.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(ErrDeadband.OutputPorts("Output"), IOutputPort), CType(ErrGreaterOrEqual.InputPorts("Input2"), IInputPort))
            ' The step uses the MaxFlowSP tag, while Error% uses MaxFlowSP5%Nom. The same
            ' FlowError can therefore give a small step but a large Error% when the setpoint is
            ' low.
            Block.CreateLink(CType(ErrMaxFlowSPIn_3.OutputPorts("Output"), IOutputPort), CType(MoveDivide.InputPorts("Input2"), IInputPort))
            ' Inside FlowError the MaxFlowSP tag is max(MaxFlowSP, 100, FlowSP). The floor of 100
            ' keeps the MoveDivide divisor at 100 or more. Including FlowSP keeps the setpoint
            ' inside the ±MaxFlowSP error limit. Examples: MaxFlowSP 0 with FlowSP 400 gives 400;
            ' MaxFlowSP 800 with FlowSP 400 gives 800.
            Block.CreateLink(CType(MaxFlowMaximum.OutputPorts("Output"), IOutputPort), CType(ErrMaxFlowSPOut.InputPorts("Input"), IInputPort))
            ' MaxFlowFloor (100) is Input2 of the three-way Maximum. Input1 is the raw MaxFlowSP
            ' and Input3 the raw FlowSP.
            Block.CreateLink(CType(MaxFlowFloor.OutputPorts("Output"), IOutputPort), CType(MaxFlowMaximum.InputPorts("Input2"), IInputPort))
            Block.CreateLink(CType(RespHigh.OutputPorts("Output"), IOutputPort), CType(RespBetween.InputPorts("HighLimit"), IInputPort))
            Block.CreateLink(CType(RespLow.OutputPorts("Output"), IOutputPort), CType(RespBetween.InputPorts("LowLimit"), IInputPort))
            Block.CreateLink(CType(FlowErrorIn_1.OutputPorts("Output"), IOutputPort), CType(ErrAbsolute.InputPorts("Input"), IInputPort))
            ' DamperResp is used only when Between reports it inside 1..100; otherwise the step
            ' scale falls back to 10.
            Block.CreateLink(CType(RespBetween.OutputPorts("Output"), IOutputPort), CType(RespSwitch.InputPorts("Select"), IInputPort))
            ' The chosen scale is published on the DamperResp tag inside FlowError, which
            ' MoveMultiply reads.
            Block.CreateLink(CType(RespSwitch.OutputPorts("Output"), IOutputPort), CType(DamperRespOut.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(RespDefault.OutputPorts("Output"), IOutputPort), CType(RespSwitch.InputPorts("Off"), IInputPort))
            Block.CreateLink(CType(FlowErrorBlock.InputPorts("Flow"), IOutputPort), CType(FlowMaximum.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(FlowErrorBlock.InputPorts("FlowSP"), IOutputPort), CType(FlowSPMaximum.InputPorts("Input1"), IInputPort))
            ' Input3 takes the raw FlowSP, not the floored tag. A negative setpoint cannot beat
            ' the floor of 100, so the result is the same.
            Block.CreateLink(CType(FlowErrorBlock.InputPorts("FlowSP"), IOutputPort), CType(MaxFlowMaximum.InputPorts("Input3"), IInputPort))
            Block.CreateLink(CType(FlowErrorBlock.InputPorts("MaxFlowSP"), IOutputPort), CType(MaxFlowMaximum.InputPorts("Input1"), IInputPort))
            ' The raw DamperResp feeds both the range test and the switch's On input, so when it
            ' passes the test it is used unchanged.
            Block.CreateLink(CType(FlowErrorBlock.InputPorts("DamperResp"), IOutputPort), CType(RespBetween.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(FlowErrorBlock.InputPorts("DamperResp"), IOutputPort), CType(RespSwitch.InputPorts("On"), IInputPort))
            ErrSubtract.Bounds = New Rectangle(468, 156, 96, 60)
            ErrMaxFlowSPIn.TagName = "MaxFlowSP"
            ErrMaxFlowSPIn.Bounds = New Rectangle(576, 192, 96, 12)
            ErrMaxFlowSPIn_1.TagName = "MaxFlowSP"
            ErrMaxFlowSPIn_1.Bounds = New Rectangle(300, 252, 96, 12)
            ErrNegMultiply.Bounds = New Rectangle(468, 228, 96, 60)
            ' Multiplying by −1 gives the negative limit without a separate input.
            ErrMinusOne.SingleValue = -1
            ErrMinusOne.Bounds = New Rectangle(300, 264, 96, 12)
            ErrFlowSPIn.TagName = "FlowSP"
            ErrFlowSPIn.Bounds = New Rectangle(300, 180, 96, 12)
            ErrLimit.Bounds = New Rectangle(744, 156, 96, 72)
            ErrPercent.SingleValue = 100
            ErrPercent.Bounds = New Rectangle(576, 408, 96, 12)
            ErrPercentMultiply.Bounds = New Rectangle(744, 372, 96, 60)
            ErrMaxFlowSPIn_2.TagName = "MaxFlowSP"
            ErrMaxFlowSPIn_2.Bounds = New Rectangle(24, 324, 96, 12)
            NomDivide.Bounds = New Rectangle(192, 300, 96, 60)
            ErrAbsolute.Bounds = New Rectangle(192, 372, 96, 48)
            ' Dividing by 20 makes the nominal base 5% of the MaxFlowSP tag. Example: a tag of 800
            ' gives 40, and a tag of 100 gives 5.
            NomDivisor.SingleValue = 20
            NomDivisor.Bounds = New Rectangle(24, 336, 96, 12)
            ErrFlowSPIn_1.TagName = "FlowSP"
            ErrFlowSPIn_1.Bounds = New Rectangle(300, 336, 96, 12)
            ' MaxFlowSP5%Nom is written by NomMaximum and read only by ErrDivide.
            MaxFlowNomIn.TagName = "MaxFlowSP5%Nom"
            MaxFlowNomIn.Bounds = New Rectangle(300, 408, 96, 12)
            MaxFlowNomOut.TagName = "MaxFlowSP5%Nom"
            MaxFlowNomOut.Bounds = New Rectangle(636, 324, 96, 12)
            NomMaximum.Bounds = New Rectangle(468, 300, 96, 60)
            ErrDivide.Bounds = New Rectangle(468, 372, 96, 60)
            FlowFloor.SingleValue = 0
            FlowFloor.Bounds = New Rectangle(24, 204, 96, 12)
            FlowSPFloor.SingleValue = 0
            FlowSPFloor.Bounds = New Rectangle(24, 132, 96, 12)
            ' Every FlowSP IncomingTag in FlowError reads this floored value, so subtraction, base
            ' and zero test all work with a setpoint of at least 0.
            ErrFlowSPOut.TagName = "FlowSP"
            ErrFlowSPOut.Bounds = New Rectangle(360, 120, 96, 12)
            FlowMaximum.Bounds = New Rectangle(192, 168, 96, 60)
            FlowSPMaximum.Bounds = New Rectangle(192, 96, 96, 60)
            FlowSPLessOrEqual.Bounds = New Rectangle(192, 444, 120, 60)
            ' The zero test reads the floored setpoint, so a raw FlowSP of −30 gives FlowSP_0
            ' true, the same as 0.
            ErrFlowSPIn_2.TagName = "FlowSP"
            ErrFlowSPIn_2.Bounds = New Rectangle(24, 468, 96, 12)
            FlowSPZero.SingleValue = 0
            FlowSPZero.Bounds = New Rectangle(24, 480, 96, 12)
            MoveDivide.Bounds = New Rectangle(192, 516, 96, 60)
            MoveMultiply.Bounds = New Rectangle(468, 516, 96, 60)
            DamperRespIn.TagName = "DamperResp"
            DamperRespIn.Bounds = New Rectangle(300, 552, 96, 12)
            MoveSwitch.Bounds = New Rectangle(744, 516, 96, 72)
            MoveZero.SingleValue = 0
            MoveZero.Bounds = New Rectangle(576, 552, 96, 12)
            ' FlowErrorIn reads the clamped value, which is why one step never exceeds DamperResp
            ' in size.
            FlowErrorIn.TagName = "FlowError"
            FlowErrorIn.Bounds = New Rectangle(24, 540, 96, 12)
            ErrGreaterOrEqual.Bounds = New Rectangle(468, 588, 120, 60)
            ErrPercentIn.TagName = "Error%"
            ErrPercentIn.Bounds = New Rectangle(300, 612, 96, 12)
            ' The deadband of 3 sits between DamperPosition's stop limit of 2 and its Position5%
            ' limit of 5. At an Error% of 2.5, no stop is requested for small error and no step is
            ' taken.
            ErrDeadband.SingleValue = 3
            ErrDeadband.Bounds = New Rectangle(300, 624, 96, 12)
            ErrMaxFlowSPIn_3.TagName = "MaxFlowSP"
            ErrMaxFlowSPIn_3.Bounds = New Rectangle(24, 552, 96, 12)
            MaxFlowMaximum.Bounds = New Rectangle(192, 12, 96, 72)
            MaxFlowFloor.SingleValue = 100
            MaxFlowFloor.Bounds = New Rectangle(24, 48, 96, 12)
            ' ErrMaxFlowSPOut feeds four readers: the high limit, the negated low limit, the
            ' nominal base and the step divisor.
            ErrMaxFlowSPOut.TagName = "MaxFlowSP"
            ErrMaxFlowSPOut.Bounds = New Rectangle(360, 36, 96, 12)
            ' RespHigh and RespLow bound the accepted DamperResp. Since FlowError is at most the
            ' MaxFlowSP tag in size, one step stays within ±100.
            RespHigh.SingleValue = 100
            RespHigh.Bounds = New Rectangle(432, 96, 96, 12)
            RespLow.SingleValue = 1
            RespLow.Bounds = New Rectangle(432, 84, 96, 12)
            DamperRespOut.TagName = "DamperResp"
            DamperRespOut.Bounds = New Rectangle(996, 48, 96, 12)
            FlowErrorOut.TagName = "FlowError"
            FlowErrorOut.Bounds = New Rectangle(912, 180, 96, 12)
            FlowErrorIn_1.TagName = "FlowError"
            FlowErrorIn_1.Bounds = New Rectangle(24, 396, 96, 12)
            ErrPercentOut.TagName = "Error%"
            ErrPercentOut.Bounds = New Rectangle(912, 408, 96, 12)
            RespBetween.PageSize = New System.Drawing.Size(1100, 850)
            RespBetween.Bounds = New Rectangle(588, 48, 120, 72)
            RespSwitch.Bounds = New Rectangle(864, 24, 96, 72)
            ' 10 is used whenever Between rejects DamperResp. Example: 0 or 150 give 10, and 40
            ' gives 40.
            RespDefault.SingleValue = 10
            RespDefault.Bounds = New Rectangle(720, 60, 96, 12)
            FlowErrorBlock.Shapes.Add(ErrSubtract)
            FlowErrorBlock.Shapes.Add(ErrMaxFlowSPIn)
            FlowErrorBlock.Shapes.Add(ErrMaxFlowSPIn_1)
            FlowErrorBlock.Shapes.Add(ErrNegMultiply)
            FlowErrorBlock.Shapes.Add(ErrMinusOne)
            FlowErrorBlock.Shapes.Add(ErrFlowSPIn)
            FlowErrorBlock.Shapes.Add(ErrLimit)
            FlowErrorBlock.Shapes.Add(ErrPercent)
            FlowErrorBlock.Shapes.Add(ErrPercentMultiply)
            FlowErrorBlock.Shapes.Add(ErrMaxFlowSPIn_2)
            FlowErrorBlock.Shapes.Add(NomDivide)
            FlowErrorBlock.Shapes.Add(ErrAbsolute)
            FlowErrorBlock.Shapes.Add(NomDivisor)
            FlowErrorBlock.Shapes.Add(ErrFlowSPIn_1)
            FlowErrorBlock.Shapes.Add(MaxFlowNomIn)
            FlowErrorBlock.Shapes.Add(MaxFlowNomOut)
            FlowErrorBlock.Shapes.Add(NomMaximum)
            FlowErrorBlock.Shapes.Add(ErrDivide)
            FlowErrorBlock.Shapes.Add(FlowFloor)
            FlowErrorBlock.Shapes.Add(FlowSPFloor)
            FlowErrorBlock.Shapes.Add(ErrFlowSPOut)
            FlowErrorBlock.Shapes.Add(FlowMaximum)
            FlowErrorBlock.Shapes.Add(FlowSPMaximum)
            FlowErrorBlock.Shapes.Add(FlowSPLessOrEqual)
            FlowErrorBlock.Shapes.Add(ErrFlowSPIn_2)
            FlowErrorBlock.Shapes.Add(FlowSPZero)
            FlowErrorBlock.Shapes.Add(MoveDivide)
            FlowErrorBlock.Shapes.Add(MoveMultiply)
            FlowErrorBlock.Shapes.Add(DamperRespIn)
            FlowErrorBlock.Shapes.Add(MoveSwitch)
            FlowErrorBlock.Shapes.Add(MoveZero)
            FlowErrorBlock.Shapes.Add(FlowErrorIn)
            FlowErrorBlock.Shapes.Add(ErrGreaterOrEqual)
            FlowErrorBlock.Shapes.Add(ErrPercentIn)
            FlowErrorBlock.Shapes.Add(ErrDeadband)
            FlowErrorBlock.Shapes.Add(ErrMaxFlowSPIn_3)
            FlowErrorBlock.Shapes.Add(MaxFlowMaximum)
            FlowErrorBlock.Shapes.Add(MaxFlowFloor)
            FlowErrorBlock.Shapes.Add(ErrMaxFlowSPOut)
            FlowErrorBlock.Shapes.Add(RespHigh)
            FlowErrorBlock.Shapes.Add(RespLow)
            FlowErrorBlock.Shapes.Add(DamperRespOut)
            FlowErrorBlock.Shapes.Add(FlowErrorOut)
            FlowErrorBlock.Shapes.Add(FlowErrorIn_1)
            FlowErrorBlock.Shapes.Add(ErrPercentOut)
            FlowErrorBlock.Shapes.Add(RespBetween)
            FlowErrorBlock.Shapes.Add(RespSwitch)
            FlowErrorBlock.Shapes.Add(RespDefault)
            ' Contents of DamperPosition: PositionReached, the stop pulse, the Position&Delay and
            ' Position5% events, and the timer that SetTimerDelay reloads.
            Dim PosTolerance As New InternalConstantNumeric
            Dim PositionReachedOut As New OutgoingTag
            Dim PosSubtract As New Subtract
            Dim PosAbsolute As New Absolute
            Dim PosLessOrEqual As New LessOrEqual
            Dim Pos5And As New [And]
            Dim PositionReachedIn As New IncomingTag
            Dim SmallErrLessOrEqual As New LessOrEqual
            Dim SmallErrLimit As New InternalConstantNumeric
            Dim StopRisingEdge As New RisingEdge
            Dim Pos5ErrLimit As New InternalConstantNumeric
            Dim Pos5GreaterOrEqual As New GreaterOrEqual
            Dim DelayAnd As New [And]
            Dim DelayZero As New InternalConstantNumeric
            Dim PositionReachedIn_1 As New IncomingTag
            Dim StopAnd As New [And]
            Dim NotReached As New [Not]
            Dim PositionReachedIn_2 As New IncomingTag
            Dim SetTimerDelay As New SimpleConditionalBlock
            Dim NotReached_1 As New [Not]
            Dim DelayLessOrEqual As New LessOrEqual
            Dim PositionReachedIn_3 As New IncomingTag
            Dim PositionTimer As New InternalTimer
            ' The inner timer's own resource management is switched off. Its index follows this
            ' block's property through the linked property on the next line.
            CType(PositionTimer, ISelfResourceManageable).ResourceManagementEnabled = False
            ' Both inner InternalTimer shapes, PositionTimer here and DelayTimer inside
            ' SetTimerDelay, are linked to this block's single InternalTimerResourceIndex.
            ' PositionTimer has no input wired in this block. DelayLessOrEqual and ElapsedSubtract
            ' read its output, and that output comes from the timer index that DelayTimer loads.
            Me.InternalTimerResourceIndexProperty.AddLinkedProperty(PositionTimer.IndexProperty)
            ' TimerOr is the single enable for SetTimerDelay. Its three inputs are NotReached_1,
            ' DelayAnd and Pos5And.
            Dim TimerOr As New [Or]
            Dim FlowDiffGreaterOrEqual As New GreaterOrEqual
            Dim FlowDiffZero As New InternalConstantNumeric
            Dim LastFlowDiffZero As New InternalConstantNumeric
            Dim LastFlowDiffGreaterOrEqual As New GreaterOrEqual
            Dim FlowDiffXor As New [Xor]
            Dim StopCondOr As New [Or]
            Dim ElapsedSubtract As New Subtract
            Dim ActTimerDelayOut As New OutgoingTag
            Dim ActTimerDelayIn As New IncomingTag
            Dim ElapsedGreaterOrEqual As New GreaterOrEqual
            Dim ElapsedLimit As New InternalConstantNumeric
            ' SetTimerDelay wraps DelayTimer so the timer is only loaded on passes where TimerOr
            ' enables it.
            SetTimerDelay.CreateExportedInput("TimerDelay", PortType.Numeric, New System.Drawing.Point(12, 36))
            SetTimerDelay.CreateExportedOutput("ActTimerDelay", PortType.Numeric, New System.Drawing.Point(348, 60))
            ' PosTolerance, 1.25, is the largest gap between command and feedback that still
            ' counts as reached.
            Block.CreateLink(CType(PosTolerance.OutputPorts("Output"), IOutputPort), CType(PosLessOrEqual.InputPorts("Input2"), IInputPort))
            ' The command is Input1 and the feedback Input2. The absolute value afterwards makes
            ' their order irrelevant to PositionReached.
            Block.CreateLink(CType(PosSubtract.OutputPorts("Output"), IOutputPort), CType(PosAbsolute.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(PosAbsolute.OutputPorts("Output"), IOutputPort), CType(PosLessOrEqual.InputPorts("Input1"), IInputPort))
            ' PositionReached is true when |DamperCmd − DamperFeedback| ≤ 1.25. Example: command
            ' 42.8 with feedback 41.7 gives 1.1, reached; feedback 41.5 gives 1.3, not reached.
            Block.CreateLink(CType(PosLessOrEqual.OutputPorts("Output"), IOutputPort), CType(PositionReachedOut.InputPorts("Input"), IInputPort))
            ' Position5% requires at least 5 elapsed, an Error% of 5 or more, and the damper at
            ' position. It lets a large error take its next step without waiting for the full
            ' delay.
            Block.CreateLink(CType(Pos5And.OutputPorts("Output"), IOutputPort), CType(DamperPositionBlock.OutputPorts("Position5%"), IInputPort))
            ' Position5% also reloads the timer, so after an early step the next delay starts from
            ' the current TimerDelay.
            Block.CreateLink(CType(Pos5And.OutputPorts("Output"), IOutputPort), CType(TimerOr.InputPorts("Input3"), IInputPort))
            ' PositionReached is the third condition of Pos5And. An early step is never taken
            ' while the damper is still moving.
            Block.CreateLink(CType(PositionReachedIn.OutputPorts("Output"), IOutputPort), CType(Pos5And.InputPorts("Input3"), IInputPort))
            ' The other stop reason is that the error is already small, Error% ≤ 2.
            Block.CreateLink(CType(SmallErrLessOrEqual.OutputPorts("Output"), IOutputPort), CType(StopCondOr.InputPorts("Input1"), IInputPort))
            ' SmallErrLimit (2) is the upper end of the small-error test.
            Block.CreateLink(CType(SmallErrLimit.OutputPorts("Output"), IOutputPort), CType(SmallErrLessOrEqual.InputPorts("Input2"), IInputPort))
            ' The rising edge makes StopMovement a one-pass pulse. A condition that stays true
            ' does not keep re-commanding the feedback.
            Block.CreateLink(CType(StopRisingEdge.OutputPorts("Output"), IOutputPort), CType(DamperPositionBlock.OutputPorts("StopMovement"), IInputPort))
            ' Pos5ErrLimit is the same 5 as ErrorThreshold in Set DamperCmd, but this test
            ' includes 5 itself.
            Block.CreateLink(CType(Pos5ErrLimit.OutputPorts("Output"), IOutputPort), CType(Pos5GreaterOrEqual.InputPorts("Input2"), IInputPort))
            Block.CreateLink(CType(Pos5GreaterOrEqual.OutputPorts("Output"), IOutputPort), CType(Pos5And.InputPorts("Input2"), IInputPort))
            ' Position&Delay means the damper is at its command and the delay has run out. It
            ' enables Set DamperCmd for the next step, which is 0 inside the deadband, and reloads
            ' the timer.
            Block.CreateLink(CType(DelayAnd.OutputPorts("Output"), IOutputPort), CType(DamperPositionBlock.OutputPorts("Position&Delay"), IInputPort))
            ' Position&Delay enables Set DamperCmd through InitOr and reloads the timer through
            ' TimerOr on the same pass. Example: the timer at 0, the damper within 1.25 and an
            ' Error% of 4 give a step, a TimerDelay 15 longer, and that longer delay loaded.
            Block.CreateLink(CType(DelayAnd.OutputPorts("Output"), IOutputPort), CType(TimerOr.InputPorts("Input2"), IInputPort))
            Block.CreateLink(CType(DelayZero.OutputPorts("Output"), IOutputPort), CType(DelayLessOrEqual.InputPorts("Input2"), IInputPort))
            ' PositionReached is Input2 of DelayAnd, so an expired timer raises nothing while the
            ' damper is still short of its command.
            Block.CreateLink(CType(PositionReachedIn_1.OutputPorts("Output"), IOutputPort), CType(DelayAnd.InputPorts("Input2"), IInputPort))
            ' A stop is only requested while the damper is still short of its command, so it can
            ' only cut a move in progress.
            Block.CreateLink(CType(StopAnd.OutputPorts("Output"), IOutputPort), CType(StopRisingEdge.InputPorts("Input"), IInputPort))
            ' StopAnd joins the stop reasons with NotReached. Once the damper is at its command,
            ' neither small error nor a crossed setpoint can cut anything.
            Block.CreateLink(CType(NotReached.OutputPorts("Output"), IOutputPort), CType(StopAnd.InputPorts("Input2"), IInputPort))
            ' NotReached inverts PositionReached. A separate Not, NotReached_1, does the same for
            ' TimerOr.
            Block.CreateLink(CType(PositionReachedIn_2.OutputPorts("Output"), IOutputPort), CType(NotReached.InputPorts("Input"), IInputPort))
            ' ActTimerDelay goes out on a tag so that ElapsedSubtract, outside SetTimerDelay, can
            ' read the delay last loaded.
            Block.CreateLink(CType(SetTimerDelay.OutputPorts("ActTimerDelay"), IOutputPort), CType(ActTimerDelayOut.InputPorts("Input"), IInputPort))
            ' NotReached_1 keeps TimerOr true while the damper moves. Example: a command of 60
            ' with feedback rising from 40 reloads the timer on every pass until feedback reaches
            ' 58.75, and the delay runs from there.
            Block.CreateLink(CType(NotReached_1.OutputPorts("Output"), IOutputPort), CType(TimerOr.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(DelayLessOrEqual.OutputPorts("Output"), IOutputPort), CType(DelayAnd.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(PositionReachedIn_3.OutputPorts("Output"), IOutputPort), CType(NotReached_1.InputPorts("Input"), IInputPort))
            ' The delay counts as expired once the shared timer output is at or below 0.
            Block.CreateLink(CType(PositionTimer.OutputPorts("Output"), IOutputPort), CType(DelayLessOrEqual.InputPorts("Input1"), IInputPort))
            ' ElapsedSubtract takes the timer output as its second operand, so the elapsed value
            ' grows as the output falls.
            Block.CreateLink(CType(PositionTimer.OutputPorts("Output"), IOutputPort), CType(ElapsedSubtract.InputPorts("Input2"), IInputPort))
            ' While the damper is still short of its command (NotReached), the timer keeps being
            ' reloaded, so the delay effectively starts from when the position is reached.
            ' Position&Delay and Position5% reload it again for the next cycle.
            Block.CreateLink(CType(TimerOr.OutputPorts("Output"), IOutputPort), CType(SetTimerDelay.InputPorts("Enabled"), IInputPort))
            Block.CreateLink(CType(FlowDiffGreaterOrEqual.OutputPorts("Output"), IOutputPort), CType(FlowDiffXor.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(FlowDiffZero.OutputPorts("Output"), IOutputPort), CType(FlowDiffGreaterOrEqual.InputPorts("Input2"), IInputPort))
            Block.CreateLink(CType(LastFlowDiffZero.OutputPorts("Output"), IOutputPort), CType(LastFlowDiffGreaterOrEqual.InputPorts("Input2"), IInputPort))
            ' Example: FlowDiff 0 with LastFlowDiff −12 puts one side on the non-negative side and
            ' the other not, so the Xor is true.
            Block.CreateLink(CType(LastFlowDiffGreaterOrEqual.OutputPorts("Output"), IOutputPort), CType(FlowDiffXor.InputPorts("Input2"), IInputPort))
            ' The flow has crossed the setpoint since the last enabled command when the signs of
            ' FlowDiff and LastFlowDiff differ. A value of 0 counts on the non-negative side.
            ' Example: −30 then +10 gives true.
            Block.CreateLink(CType(FlowDiffXor.OutputPorts("Output"), IOutputPort), CType(StopCondOr.InputPorts("Input2"), IInputPort))
            ' Example: an Error% of 1.5 while the command is 60 and feedback is 50 makes
            ' StopCondOr and NotReached true, so StopRisingEdge pulses. The pulse reaches StopOr
            ' as InitStopMovement and enables Set DamperCmd through InitOr. CmdStopSwitch then
            ' commands 50, PositionReached holds, and the stop condition clears.
            Block.CreateLink(CType(StopCondOr.OutputPorts("Output"), IOutputPort), CType(StopAnd.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(ElapsedSubtract.OutputPorts("Output"), IOutputPort), CType(ElapsedGreaterOrEqual.InputPorts("Input1"), IInputPort))
            ' ActTimerDelay is the first operand, so the elapsed value is measured against the
            ' delay actually loaded, not the TimerDelay Set DamperCmd may have computed since.
            Block.CreateLink(CType(ActTimerDelayIn.OutputPorts("Output"), IOutputPort), CType(ElapsedSubtract.InputPorts("Input1"), IInputPort))
            ' Elapsed = ActTimerDelay − timer output. Example: 60 loaded with an output of 52
            ' gives 8, which meets the limit of 5.
            Block.CreateLink(CType(ElapsedGreaterOrEqual.OutputPorts("Output"), IOutputPort), CType(Pos5And.InputPorts("Input1"), IInputPort))
            ' ElapsedLimit (5) equals TimerLow, the shortest delay. With a delay of 5 loaded, the
            ' elapsed value reaches 5 when the timer output is 0, so Position5% and Position&Delay
            ' can come on together.
            Block.CreateLink(CType(ElapsedLimit.OutputPorts("Output"), IOutputPort), CType(ElapsedGreaterOrEqual.InputPorts("Input2"), IInputPort))
            ' DamperPosition's exported inputs act as sources inside its page, in the same way as
            ' the top-level inputs.
            Block.CreateLink(CType(DamperPositionBlock.InputPorts("DamperCmd"), IOutputPort), CType(PosSubtract.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(DamperPositionBlock.InputPorts("DamperFeedback"), IOutputPort), CType(PosSubtract.InputPorts("Input2"), IInputPort))
            ' Error% feeds two tests: 2 or less for the stop, and 5 or more for Position5%.
            Block.CreateLink(CType(DamperPositionBlock.InputPorts("Error%"), IOutputPort), CType(SmallErrLessOrEqual.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(DamperPositionBlock.InputPorts("Error%"), IOutputPort), CType(Pos5GreaterOrEqual.InputPorts("Input1"), IInputPort))
            ' TimerDelay goes straight into SetTimerDelay, and its value is used only on passes on
            ' which TimerOr enables that block.
            Block.CreateLink(CType(DamperPositionBlock.InputPorts("TimerDelay"), IOutputPort), CType(SetTimerDelay.InputPorts("TimerDelay"), IInputPort))
            ' FlowDiff and LastFlowDiff are each reduced to a sign test against 0 before the Xor,
            ' so their sizes do not matter.
            Block.CreateLink(CType(DamperPositionBlock.InputPorts("FlowDiff"), IOutputPort), CType(FlowDiffGreaterOrEqual.InputPorts("Input1"), IInputPort))
            Block.CreateLink(CType(DamperPositionBlock.InputPorts("LastFlowDiff"), IOutputPort), CType(LastFlowDiffGreaterOrEqual.InputPorts("Input1"), IInputPort))
            PosTolerance.SingleValue = 1.25
            PosTolerance.Bounds = New Rectangle(456, 84, 96, 12)
            ' PositionReachedOut has four readers in DamperPosition: Pos5And, DelayAnd and the two
            ' Not shapes.
            PositionReachedOut.TagName = "PositionReached"
            PositionReachedOut.Bounds = New Rectangle(816, 72, 96, 12)
            PosSubtract.Bounds = New Rectangle(180, 48, 96, 60)
            PosAbsolute.Bounds = New Rectangle(348, 48, 96, 48)
            PosLessOrEqual.Bounds = New Rectangle(624, 48, 120, 60)
            Pos5And.Bounds = New Rectangle(516, 408, 96, 72)
            PositionReachedIn.TagName = "PositionReached"
            PositionReachedIn.Bounds = New Rectangle(348, 456, 96, 12)
            SmallErrLessOrEqual.Bounds = New Rectangle(192, 492, 120, 60)
            ' With this limit of 2 and FlowError's deadband of 3, a stop for small error only
            ' happens at error levels where no step would be taken anyway.
            SmallErrLimit.SingleValue = 2
            SmallErrLimit.Bounds = New Rectangle(24, 528, 96, 12)
            StopRisingEdge.PageSize = New System.Drawing.Size(1100, 850)
            StopRisingEdge.Bounds = New Rectangle(828, 492, 96, 48)
            ' Raising Pos5ErrLimit makes early steps rarer. Example: at 10, an Error% of 7 would
            ' wait for Position&Delay.
            Pos5ErrLimit.SingleValue = 5
            Pos5ErrLimit.Bounds = New Rectangle(24, 456, 96, 12)
            Pos5GreaterOrEqual.Bounds = New Rectangle(192, 420, 120, 60)
            DelayAnd.Bounds = New Rectangle(492, 240, 96, 60)
            DelayZero.SingleValue = 0
            DelayZero.Bounds = New Rectangle(24, 276, 96, 12)
            PositionReachedIn_1.TagName = "PositionReached"
            PositionReachedIn_1.Bounds = New Rectangle(336, 276, 96, 12)
            StopAnd.Bounds = New Rectangle(672, 492, 96, 60)
            NotReached.Bounds = New Rectangle(192, 708, 96, 48)
            PositionReachedIn_2.TagName = "PositionReached"
            PositionReachedIn_2.Bounds = New Rectangle(24, 732, 96, 12)
            SetTimerDelay.PageSize = New System.Drawing.Size(1100, 850)
            SetTimerDelay.Bounds = New Rectangle(792, 120, 156, 60)
            SetTimerDelay.Name = "SetTimerDelay"
            NotReached_1.Bounds = New Rectangle(492, 168, 96, 48)
            DelayLessOrEqual.Bounds = New Rectangle(192, 240, 120, 60)
            PositionReachedIn_3.TagName = "PositionReached"
            PositionReachedIn_3.Bounds = New Rectangle(336, 192, 96, 12)
            PositionTimer.Bounds = New Rectangle(12, 228, 108, 48)
            ' PositionTimer and DelayTimer share the Name "Internal Timer". They sit on different
            ' pages, DamperPosition's and SetTimerDelay's.
            PositionTimer.Name = "Internal Timer"
            TimerOr.Bounds = New Rectangle(660, 168, 96, 72)
            FlowDiffGreaterOrEqual.Bounds = New Rectangle(192, 564, 120, 60)
            FlowDiffZero.SingleValue = 0
            FlowDiffZero.Bounds = New Rectangle(24, 600, 96, 12)
            LastFlowDiffZero.SingleValue = 0
            LastFlowDiffZero.Bounds = New Rectangle(24, 672, 96, 12)
            LastFlowDiffGreaterOrEqual.Bounds = New Rectangle(192, 636, 120, 60)
            FlowDiffXor.Bounds = New Rectangle(372, 564, 96, 60)
            StopCondOr.Bounds = New Rectangle(516, 492, 96, 60)
            ElapsedSubtract.Bounds = New Rectangle(192, 312, 96, 60)
            ' ActTimerDelayOut and ActTimerDelayIn carry SetTimerDelay's output to ElapsedSubtract
            ' on the same page.
            ActTimerDelayOut.TagName = "ActTimerDelay"
            ActTimerDelayOut.Bounds = New Rectangle(996, 144, 96, 12)
            ActTimerDelayIn.TagName = "ActTimerDelay"
            ActTimerDelayIn.Bounds = New Rectangle(24, 336, 96, 12)
            ElapsedGreaterOrEqual.Bounds = New Rectangle(348, 312, 120, 60)
            ElapsedLimit.SingleValue = 5
            ElapsedLimit.Bounds = New Rectangle(192, 372, 96, 12)
            ' The DamperPosition shapes are added to that block's page. SetTimerDelay gets its one
            ' timer after this list.
            DamperPositionBlock.Shapes.Add(PosTolerance)
            DamperPositionBlock.Shapes.Add(PositionReachedOut)
            DamperPositionBlock.Shapes.Add(PosSubtract)
            DamperPositionBlock.Shapes.Add(PosAbsolute)
            DamperPositionBlock.Shapes.Add(PosLessOrEqual)
            DamperPositionBlock.Shapes.Add(Pos5And)
            DamperPositionBlock.Shapes.Add(PositionReachedIn)
            DamperPositionBlock.Shapes.Add(SmallErrLessOrEqual)
            DamperPositionBlock.Shapes.Add(SmallErrLimit)
            DamperPositionBlock.Shapes.Add(StopRisingEdge)
            DamperPositionBlock.Shapes.Add(Pos5ErrLimit)
            DamperPositionBlock.Shapes.Add(Pos5GreaterOrEqual)
            DamperPositionBlock.Shapes.Add(DelayAnd)
            DamperPositionBlock.Shapes.Add(DelayZero)
            DamperPositionBlock.Shapes.Add(PositionReachedIn_1)
            DamperPositionBlock.Shapes.Add(StopAnd)
            DamperPositionBlock.Shapes.Add(NotReached)
            DamperPositionBlock.Shapes.Add(PositionReachedIn_2)
            DamperPositionBlock.Shapes.Add(SetTimerDelay)
            DamperPositionBlock.Shapes.Add(NotReached_1)
            DamperPositionBlock.Shapes.Add(DelayLessOrEqual)
            DamperPositionBlock.Shapes.Add(PositionReachedIn_3)
            DamperPositionBlock.Shapes.Add(PositionTimer)
            DamperPositionBlock.Shapes.Add(TimerOr)
            DamperPositionBlock.Shapes.Add(FlowDiffGreaterOrEqual)
            DamperPositionBlock.Shapes.Add(FlowDiffZero)
            DamperPositionBlock.Shapes.Add(LastFlowDiffZero)
            DamperPositionBlock.Shapes.Add(LastFlowDiffGreaterOrEqual)
            DamperPositionBlock.Shapes.Add(FlowDiffXor)
            DamperPositionBlock.Shapes.Add(StopCondOr)
            DamperPositionBlock.Shapes.Add(ElapsedSubtract)
            DamperPositionBlock.Shapes.Add(ActTimerDelayOut)
            DamperPositionBlock.Shapes.Add(ActTimerDelayIn)
            DamperPositionBlock.Shapes.Add(ElapsedGreaterOrEqual)
            DamperPositionBlock.Shapes.Add(ElapsedLimit)
            ' DelayTimer is the only shape that takes TimerDelay as its input. Because it sits
            ' inside SetTimerDelay, that input is written only on enabled passes.
            Dim DelayTimer As New InternalTimer
            ' The flag is set to False before linking, as it is for PositionTimer.
            CType(DelayTimer, ISelfResourceManageable).ResourceManagementEnabled = False
            ' DelayTimer shares the timer index with PositionTimer. Keep both linked to the same
            ' property, or the value loaded here stops being what DamperPosition reads.
            Me.InternalTimerResourceIndexProperty.AddLinkedProperty(DelayTimer.IndexProperty)
            ' SetTimerDelay only runs while TimerOr is true. Each of those passes rewrites the
            ' timer input with TimerDelay. ActTimerDelay keeps the delay that was last loaded, so
            ' ElapsedSubtract can measure against it.
            Block.CreateLink(CType(SetTimerDelay.InputPorts("TimerDelay"), IOutputPort), CType(DelayTimer.InputPorts("Input"), IInputPort))
            Block.CreateLink(CType(SetTimerDelay.InputPorts("TimerDelay"), IOutputPort), CType(SetTimerDelay.OutputPorts("ActTimerDelay"), IInputPort))
            ' Bounds are on SetTimerDelay's own page.
            DelayTimer.Bounds = New Rectangle(168, 12, 108, 48)
            DelayTimer.Name = "Internal Timer"
            ' DelayTimer is the only shape on SetTimerDelay's page.
            SetTimerDelay.Shapes.Add(DelayTimer)
        End Sub

        ''' <summary>
        ''' Returns a separately built instance. CopyShapeProperties then carries over the
        ''' shape-level properties, which includes the timer index property.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            ' The clone starts from a freshly built block with its own inner network from
            ' CreateBlocks. CopyShapeProperties then brings over the shape's properties.
            Dim shape As New BacnetActuatorControl
            CopyShapeProperties(shape)
            Return shape
        End Function
    End Class
End Namespace
