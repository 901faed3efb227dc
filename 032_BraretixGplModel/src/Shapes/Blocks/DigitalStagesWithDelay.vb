' Builds a composite HVAC block that turns one numeric demand into 2, 3 or 4 boolean stage
' outputs, using an inner network of constant, comparison, logic, multiplexer, limit and timer
' blocks. The demand is capped at 100 by a Limit block. It is then compared with an on threshold
' and an off threshold, both picked by the current stage count. A step up or down is gated on both
' timers reading their comparison constants, or on Enable being false. The count is held by a
' feedback adder and limiter inside a conditional block, and output K is true while the count is
' at least K. Changing NumberOfStages releases resources, rebuilds the whole network through
' CreateBlocks and then reassigns resources.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Soap
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Gpl.Model.Shapes.Foundation
Imports Braretix.Gpl.Model.Configuration

Namespace Shapes.Blocks
''' <summary>
''' Composite block whose inner shapes are never edited one by one: every structural change goes
''' through CreateBlocks, which discards the old network and wires a fresh one for the current
''' NumberOfStages. It implements ISelfResourceManageable so callers can switch its resource
''' handling through that interface.
''' </summary>
<Serializable, ContextualHelp(122)> _
Public Class DigitalStagesWithDelay
	Inherits CompositeBlock
	Implements ISelfResourceManageable

	''' <summary>
	''' Typed access to the TimerOnIndex entry added in CreateProperties. Each CreateBlocksFor
	''' method links the IndexProperty of onTimer and of internalTimer1 to it, and CreateBlocks
	''' clears those links before every rebuild so timers from a discarded network do not stay
	''' attached. Hidden from the property grid.
	''' </summary>
	<Browsable(False)> _
	Public ReadOnly Property TimerOnIndexProperty() As LimitedResourceProperty
		Get
			' The cast relies on CreateProperties having added this key as a
			' LimitedResourceProperty.
			Return CType(Properties("TimerOnIndex"), LimitedResourceProperty)
		End Get
	End Property

	''' <summary>
	''' Typed access to the TimerOffIndex entry. Each CreateBlocksFor method links the IndexProperty
	''' of offTimer and of internalTimer4 to it. Like TimerOnIndexProperty, its links are cleared at
	''' the start of every CreateBlocks run.
	''' </summary>
	<Browsable(False)> _
	Public ReadOnly Property TimerOffIndexProperty() As LimitedResourceProperty
		Get
			Return CType(Properties("TimerOffIndex"), LimitedResourceProperty)
		End Get
	End Property

	''' <summary>
	''' Fixed display name for this block type; it is the same whatever the stage count.
	''' </summary>
	Public Overrides ReadOnly Property ProgrammaticName() As String
		Get
			Return "Digital Stages + Delay"
		End Get
	End Property

	Protected Overrides Function InternalGetImage() As Image
		' The icon is looked up by a key that differs from the class name, so renaming either side
		' needs the image key kept in step.
		Return Shape.GetBlockImage("MinOnOffWithDelay")
	End Function

	''' <summary>
	''' Places the block in the HVAC group of the block palette.
	''' </summary>
	Public Overrides ReadOnly Property Category() As BlockCategory
		Get
			Return BlockCategory.Hvac
		End Get
	End Property

	''' <summary>
	''' Private typed accessor for the stored stage count. OnPropertyChanged compares the changed
	''' property against this instance by reference to decide whether the network must be rebuilt.
	''' </summary>
	<Browsable(False)> _
	Private ReadOnly Property NumberOfStagesProperty() As IntegerProperty
		Get
			Return CType(Properties("NumberOfStages"), IntegerProperty)
		End Get
	End Property

	''' <summary>
	''' Public stage count shown in the designer, defaulting to 2. Its value decides which
	''' CreateBlocksFor method runs, how many OutputN ports exist and the top of the count clamp.
	''' </summary>
	<DCDescription("General_NumberOfStages_DescriptionAttribute")> _
	<DCCategory("General_CategoryAttribute_Design")> _
	<DefaultValue(2)> _
	Public Property NumberOfStages() As Integer
		Get
			' Reads the stored value straight from the property bag, so the getter never
			' validates.
			Return CInt(NumberOfStagesProperty.Value)
		End Get
		Set(value As Integer)
			' Only 2, 3 and 4 pass, since those are the only cases CreateBlocks can build. For
			' example, 1 or 5 throws with the localized message and leaves the stored value
			' unchanged, while 3 is stored. The rebuild itself is not done here; OnPropertyChanged
			' reacts when the changed property is NumberOfStagesProperty.
			If (value < 2) Or (value > 4) Then
				Throw New ArgumentException(My.Resources.Model_Strings.DigitalStagesWithDelay_NumberOfStages_NumberAccepted)
			End If
			' Writing through the property object, not a field, is what lets the property
			' machinery report the change to OnPropertyChanged.
			NumberOfStagesProperty.Value = value
		End Set
	End Property

	''' <summary>
	''' Backing flag for ISelfResourceManageable; marked NonSerialized, so it is not written with
	''' the block and starts from its initializer of True.
	''' </summary>
	<NonSerialized()> _
	Private m_ResourceManagementEnabled As Boolean = True
	''' <summary>
	''' Private, so it can only be reached through the ISelfResourceManageable interface. Nothing
	''' else in this class reads the flag.
	''' </summary>
	Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
		Get
			Return m_ResourceManagementEnabled
		End Get
		Set(value As Boolean)
			m_ResourceManagementEnabled = value
		End Set
	End Property

	''' <summary>
	''' Version string reported by this block type, fixed at "2".
	''' </summary>
	Public Overrides ReadOnly Property Version() As String
		Get
			Return "2"
		End Get
	End Property

	''' <summary>
	''' Default constructor. The network is built first so that the output ports exist before their
	''' formats are set below.
	''' </summary>
	Public Sub New()
		CreateBlocks()

		' Fixed width of the block outline in the diagram.
		Me.Width = 144

		' CreateExportedOutput makes numeric ports. Each stage output is relabelled here as a
		' boolean format, because every output comes from a GreaterOrEqual comparison.
		For Each p As IOutputPort In OutputPorts
			p.Format = New BooleanFormat
		Next p
	End Sub

	''' <summary>
	''' Deserialization constructor. After the base class restores the shape, the inner network is
	''' rebuilt from the restored NumberOfStages, so the inner shapes always come from CreateBlocks.
	''' </summary>
	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.New(info, context)
		' Output formats are not set in this path; only the default constructor and
		' OnPropertyChanged apply BooleanFormat.
		CreateBlocks()
	End Sub

	''' <summary>
	''' Registers the three stored properties: the stage count, and two timer index properties of
	''' type InternalTimerResource. The getters above look these up by key and cast them, so the key
	''' strings and types here must match.
	''' </summary>
	Protected Overrides Sub CreateProperties()
		' The stage count starts at 2, matching the DefaultValue attribute on NumberOfStages.
		Properties.Add(New IntegerProperty("NumberOfStages", 2, 2))
		Properties.Add(New LimitedResourceProperty("TimerOnIndex", GetType(Configuration.InternalTimerResource)))
		Properties.Add(New LimitedResourceProperty("TimerOffIndex", GetType(Configuration.InternalTimerResource)))
	End Sub

	''' <summary>
	''' Rebuilds the whole inner network for the current stage count. It keeps the exported inputs,
	''' clears inner shapes, outputs and timer links, then dispatches to the matching
	''' CreateBlocksFor method. It must run before anything reads OutputPorts("OutputN") or the
	''' timer links.
	''' </summary>
	Private Sub CreateBlocks()
		' A count below 2 is reset to 2, and the method returns with nothing built. Callers that
		' rely on the network must then trigger another CreateBlocks, for example through the
		' property change on NumberOfStages.
		If (NumberOfStages < 2) Then
			NumberOfStagesProperty.Value = 2
			Exit Sub
		End If

		' The four exported inputs are created only on the first build and kept across rebuilds.
		' Only the inner shapes and the outputs are recreated for a new stage count.
		If InputPorts("Input") Is Nothing Then
			CreateExportedInput("Input", PortType.Numeric, New Point(40, 50))
			CreateExportedInput("MinOn", PortType.Numeric, New Point(520, 390))
			CreateExportedInput("MinOff", PortType.Numeric, New Point(520, 470))
			CreateExportedInput("Enable", PortType.Numeric, New Point(60, 620))
		End If

		' Clearing inner shapes and outputs first lets each CreateBlocksFor method add its own
		' OutputN ports without clashing with ports from the previous count.
		Me.Shapes.Clear()
		Me.OutputPorts.Clear()
		' Drops the links from the previous network's timers. Without this, stale timers would
		' stay tied to the index properties next to the four new ones.
		Me.TimerOnIndexProperty.ClearLinkedProperties()
		Me.TimerOffIndexProperty.ClearLinkedProperties()

		' Only 2, 3 and 4 have a case. Any other value leaves the block with its inputs but no
		' inner shapes and no outputs.
		Select Case NumberOfStages
			Case 2
				CreateBlocksFor2Stages()
			Case 3
				CreateBlocksFor3Stages()
			Case 4
				CreateBlocksFor4Stages()
		End Select

	End Sub

	''' <summary>
	''' Wires the two-stage network. The demand passes inputSwitch, then is clamped by inputLimit.
	''' It is compared with an on threshold (GE6) and an off threshold (LE5), each picked by the
	''' current count through multA6 and multA3. The results are gated by idleOrDisabled into DoOn
	''' and DoOff, which drive the counter inside cond1. The count then feeds GE12 and GE9, which
	''' produce Output1 and Output2.
	''' </summary>
	Private Sub CreateBlocksFor2Stages()
		' On thresholds per count; these feed multA6 inputs 0 to 2.
		Dim onThreshold0 As New InternalConstantNumeric
		Dim onThreshold1 As New InternalConstantNumeric
		' Off thresholds per count; these feed multA3. The off-threshold constants are named by
		' the multiplexer input they feed.
		Dim offThreshold2 As New InternalConstantNumeric
		Dim GE6 As New GreaterOrEqual
		Dim onTimer As New InternalTimer
		' Each inner timer has its own resource management turned off, and its IndexProperty is
		' linked to this block's TimerOnIndex or TimerOffIndex property. The cast is needed
		' because the flag is reached through the interface.
		DirectCast(onTimer, ISelfResourceManageable).ResourceManagementEnabled = False
		Me.TimerOnIndexProperty.AddLinkedProperty(onTimer.IndexProperty)

		Dim offTimer As New InternalTimer
		DirectCast(offTimer, ISelfResourceManageable).ResourceManagementEnabled = False
		Me.TimerOffIndexProperty.AddLinkedProperty(offTimer.IndexProperty)

		' Logic gates: LE5 tests the off threshold, and10 builds DoOn, and16 checks both timers,
		' and72 builds DoOff, and or31 enables cond1 when either step is requested.
		Dim LE5 As New LessOrEqual
		Dim and10 As New [And]
		Dim and16 As New [And]
		Dim eq18 As New Equal
		Dim timerZero1 As New InternalConstantNumeric
		Dim eq26 As New Equal
		Dim timerZero2 As New InternalConstantNumeric
		Dim offThreshold1 As New InternalConstantNumeric
		Dim and72 As New [And]
		Dim or31 As New [Or]
		' cond1 holds the stage counter. Its exported inputs MinOn, MinOff, DoOn and DoOff are
		' created below. The Enabled input used later is not created in this method.
		Dim cond1 As New SimpleConditionalBlock
		Dim GE12 As New GreaterOrEqual
		Dim stage1 As New InternalConstantNumeric
		Dim GE9 As New GreaterOrEqual
		Dim stage2 As New InternalConstantNumeric
		' multA6 selects the on threshold and multA3 the off threshold, both keyed by the current
		' count.
		Dim multA6 As New Multiplexer
		Dim multA3 As New Multiplexer
		Dim offThreshold0 As New InternalConstantNumeric
		' Clamps the demand below the 100 held by const100 before any threshold comparison. The
		' lower bound comes from limitLow, which is given no value here.
		Dim inputLimit As New Limit
		Dim const100 As New InternalConstantNumeric
		Dim limitLow As New InternalConstantNumeric
		Dim onThreshold2 As New InternalConstantNumeric
		' notEnable and idleOrDisabled let a disabled block bypass the timer gate, since
		' idleOrDisabled is the OR of "both timers at their constants" and "Enable is false".
		Dim notEnable As New [Not]
		Dim idleOrDisabled As New [Or]
		' Three switches, all selected by Enable. With Enable on they pass Input, MinOn and
		' MinOff; otherwise they pass inputDisabled and the 0 constants.
		Dim minOnSwitch As New [Switch]
		Dim minOffSwitch As New [Switch]
		Dim minOnDisabled As New InternalConstantNumeric
		Dim minOffDisabled As New InternalConstantNumeric
		Dim inputSwitch As New [Switch]
		Dim inputDisabled As New InternalConstantNumeric

		' Exported outputs are created before any link that targets OutputPorts("Output1") or
		' OutputPorts("Output2"). Those lookups would find nothing if this order were reversed.
		Me.CreateExportedOutput("Output1", PortType.Numeric, New Point(820, 730))
		Me.CreateExportedOutput("Output2", PortType.Numeric, New Point(830, 830))
		' Ports exported by cond1 are used both outside, as link targets, and inside, as link
		' sources, in the inner section further down.
		cond1.CreateExportedInput("MinOn", PortType.Numeric, New Point(630, 450))
		cond1.CreateExportedInput("MinOff", PortType.Numeric, New Point(620, 580))
		cond1.CreateExportedInput("DoOn", PortType.Numeric, New Point(40, 300))
		cond1.CreateExportedInput("DoOff", PortType.Numeric, New Point(50, 570))
		cond1.CreateExportedOutput("Output", PortType.Numeric, New Point(880, 150))

		' Threshold tables: the count on the Select ports of multA6 and multA3 picks which
		' constant reaches GE6 and LE5.
		Block.CreateLink(onThreshold0.OutputPorts("Output"), multA6.InputPorts("Input0"))
		Block.CreateLink(onThreshold1.OutputPorts("Output"), multA6.InputPorts("Input1"))
		Block.CreateLink(offThreshold2.OutputPorts("Output"), multA3.InputPorts("Input2"))
		' DoOn = (limited demand >= on threshold) AND idleOrDisabled.
		Block.CreateLink(GE6.OutputPorts("Output"), and10.InputPorts("Input1"))
		' Each outer timer output is compared with its own zero-named constant; and16 is true only
		' when both comparisons hold.
		Block.CreateLink(onTimer.OutputPorts("Output"), eq18.InputPorts("Input1"))
		Block.CreateLink(offTimer.OutputPorts("Output"), eq26.InputPorts("Input1"))
		Block.CreateLink(LE5.OutputPorts("Output"), and72.InputPorts("Input2"))
		Block.CreateLink(and10.OutputPorts("Output"), or31.InputPorts("Input1"))
		Block.CreateLink(and10.OutputPorts("Output"), cond1.InputPorts("DoOn"))
		' idleOrDisabled gates both step directions, so no step happens while either timer differs
		' from its constant, unless Enable is false.
		Block.CreateLink(and16.OutputPorts("Output"), idleOrDisabled.InputPorts("Input1"))
		Block.CreateLink(eq26.OutputPorts("Output"), and16.InputPorts("Input1"))
		Block.CreateLink(eq18.OutputPorts("Output"), and16.InputPorts("Input2"))
		Block.CreateLink(timerZero1.OutputPorts("Output"), eq18.InputPorts("Input2"))
		Block.CreateLink(timerZero2.OutputPorts("Output"), eq26.InputPorts("Input2"))
		Block.CreateLink(offThreshold1.OutputPorts("Output"), multA3.InputPorts("Input1"))
		' DoOff = idleOrDisabled AND (limited demand <= off threshold). At every count the off
		' threshold set below lies under the on threshold, so DoOn and DoOff are never true
		' together.
		Block.CreateLink(and72.OutputPorts("Output"), or31.InputPorts("Input2"))
		Block.CreateLink(and72.OutputPorts("Output"), cond1.InputPorts("DoOff"))
		' cond1 is enabled only when a step up or a step down is requested. When neither is
		' requested, the count is left as it was.
		Block.CreateLink(or31.OutputPorts("Output"), cond1.InputPorts("Enabled"))
		' The count fans out to the two stage comparisons and to both multiplexer selects. Each
		' step therefore also moves both thresholds.
		Block.CreateLink(cond1.OutputPorts("Output"), GE12.InputPorts("Input1"))
		Block.CreateLink(cond1.OutputPorts("Output"), GE9.InputPorts("Input1"))
		Block.CreateLink(cond1.OutputPorts("Output"), multA6.InputPorts("Select"))
		Block.CreateLink(cond1.OutputPorts("Output"), multA3.InputPorts("Select"))
		Block.CreateLink(GE12.OutputPorts("Output"), OutputPorts("Output1"))
		Block.CreateLink(stage1.OutputPorts("Output"), GE12.InputPorts("Input2"))
		Block.CreateLink(GE9.OutputPorts("Output"), OutputPorts("Output2"))
		Block.CreateLink(stage2.OutputPorts("Output"), GE9.InputPorts("Input2"))
		' Multiplexer outputs become the second operand, so the comparisons read demand >= on
		' threshold and demand <= off threshold.
		Block.CreateLink(multA6.OutputPorts("Output"), GE6.InputPorts("Input2"))
		Block.CreateLink(multA3.OutputPorts("Output"), LE5.InputPorts("Input2"))
		Block.CreateLink(offThreshold0.OutputPorts("Output"), multA3.InputPorts("Input0"))
		' Both comparisons read the same clamped demand, never the raw Input.
		Block.CreateLink(inputLimit.OutputPorts("Output"), GE6.InputPorts("Input1"))
		Block.CreateLink(inputLimit.OutputPorts("Output"), LE5.InputPorts("Input1"))
		Block.CreateLink(const100.OutputPorts("Output"), inputLimit.InputPorts("High"))
		Block.CreateLink(limitLow.OutputPorts("Output"), inputLimit.InputPorts("Low"))
		Block.CreateLink(onThreshold2.OutputPorts("Output"), multA6.InputPorts("Input2"))
		' Not Enable forms the second leg of idleOrDisabled.
		Block.CreateLink(notEnable.OutputPorts("Output"), idleOrDisabled.InputPorts("Input2"))
		Block.CreateLink(idleOrDisabled.OutputPorts("Output"), and72.InputPorts("Input1"))
		Block.CreateLink(idleOrDisabled.OutputPorts("Output"), and10.InputPorts("Input2"))
		' cond1's MinOn and MinOff receive either the external minimum times or 0 when Enable is
		' off, through the switches.
		Block.CreateLink(minOnSwitch.OutputPorts("Output"), cond1.InputPorts("MinOn"))
		Block.CreateLink(minOffSwitch.OutputPorts("Output"), cond1.InputPorts("MinOff"))
		Block.CreateLink(minOnDisabled.OutputPorts("Output"), minOnSwitch.InputPorts("Off"))
		Block.CreateLink(minOffDisabled.OutputPorts("Output"), minOffSwitch.InputPorts("Off"))
		Block.CreateLink(inputDisabled.OutputPorts("Output"), inputSwitch.InputPorts("Off"))
		' The switched demand is what the limiter clamps; with Enable off it is inputDisabled,
		' which has no value set here.
		Block.CreateLink(inputSwitch.OutputPorts("Output"), inputLimit.InputPorts("Input"))
		Block.CreateLink(InputPorts("Input"), inputSwitch.InputPorts("On"))
		Block.CreateLink(InputPorts("MinOn"), minOnSwitch.InputPorts("On"))
		Block.CreateLink(InputPorts("MinOff"), minOffSwitch.InputPorts("On"))
		' Enable fans out to the inverter and to the Select port of all three switches.
		Block.CreateLink(InputPorts("Enable"), notEnable.InputPorts("Input"))
		Block.CreateLink(InputPorts("Enable"), minOffSwitch.InputPorts("Select"))
		Block.CreateLink(InputPorts("Enable"), minOnSwitch.InputPorts("Select"))
		Block.CreateLink(InputPorts("Enable"), inputSwitch.InputPorts("Select"))

		' Two-stage thresholds. At count 0 the on threshold is 40; at count 1, on is 90 and off is
		' 10; at count 2, off is 60. For example, at count 1 a demand of 50 is neither >= 90 nor
		' <= 10, so the count holds. A demand of 95 steps it to 2.
		onThreshold0.Bounds = New Rectangle(40, 170, 30, 18)
		onThreshold0.SingleValue = 40.0
		onThreshold1.Bounds = New Rectangle(40, 190, 30, 18)
		onThreshold1.SingleValue = 90.0
		offThreshold2.Bounds = New Rectangle(70, 770, 30, 18)
		offThreshold2.SingleValue = 60.0
		GE6.Bounds = New Rectangle(410, 130, 100, 67)
		' Timer names are set only on the two outer timers that the gate reads.
		onTimer.Bounds = New Rectangle(50, 480, 100, 50)
		onTimer.Name = "OnTimer"
		offTimer.Bounds = New Rectangle(50, 410, 100, 50)
		offTimer.Name = "OffTimer"
		LE5.Bounds = New Rectangle(320, 700, 100, 67)
		and10.Bounds = New Rectangle(550, 130, 100, 67)
		and16.Bounds = New Rectangle(330, 440, 100, 67)
		eq18.Bounds = New Rectangle(170, 410, 100, 67)
		timerZero1.Bounds = New Rectangle(60, 460, 30, 18)
		eq26.Bounds = New Rectangle(170, 480, 100, 67)
		timerZero2.Bounds = New Rectangle(60, 530, 24, 18)
		offThreshold1.Bounds = New Rectangle(70, 750, 30, 18)
		offThreshold1.SingleValue = 10.0
		and72.Bounds = New Rectangle(510, 580, 100, 67)
		or31.Bounds = New Rectangle(610, 260, 100, 67)
		cond1.Bounds = New Rectangle(790, 350, 144, 118)
		GE12.Bounds = New Rectangle(670, 710, 100, 67)
		stage1.Bounds = New Rectangle(560, 750, 30, 18)
		stage1.SingleValue = 1.0
		GE9.Bounds = New Rectangle(670, 800, 100, 67)
		stage2.Bounds = New Rectangle(570, 840, 30, 18)
		stage2.SingleValue = 2.0
		multA6.Bounds = New Rectangle(150, 150, 100, 220)
		multA3.Bounds = New Rectangle(130, 710, 100, 220)
		offThreshold0.Bounds = New Rectangle(70, 730, 30, 18)
		' Off threshold at count 0. A step down there would be clamped at the counter's low bound
		' in any case.
		offThreshold0.SingleValue = -10.0
		inputLimit.Bounds = New Rectangle(130, 30, 100, 84)
		const100.Bounds = New Rectangle(50, 80, 30, 18)
		' Upper clamp of the demand.
		const100.SingleValue = 100.0
		limitLow.Bounds = New Rectangle(50, 110, 30, 18)
		onThreshold2.Bounds = New Rectangle(40, 230, 30, 18)
		' The on threshold at the top count is 200, above the 100 clamp, so GE6 can never be true
		' there. No step up is requested past the last stage.
		onThreshold2.SingleValue = 200.0
		notEnable.Bounds = New Rectangle(180, 560, 100, 50)
		idleOrDisabled.Bounds = New Rectangle(360, 530, 100, 67)
		minOnSwitch.Bounds = New Rectangle(610, 360, 100, 84)
		minOffSwitch.Bounds = New Rectangle(600, 450, 100, 84)
		minOnDisabled.Bounds = New Rectangle(520, 420, 40, 18)
		' The minimum-time switches pass 0 when Enable is off.
		minOnDisabled.SingleValue = 0.0
		minOffDisabled.Bounds = New Rectangle(520, 500, 40, 18)
		minOffDisabled.SingleValue = 0.0
		' Both shapes are placed at the origin, unlike the rest of the layout.
		inputSwitch.Bounds = New Rectangle(0, 0, 100, 84)
		inputDisabled.Bounds = New Rectangle(0, 0, 40, 18)

		' Every top-level shape is added to this block's Shapes collection, which CreateBlocks
		' cleared before the dispatch.
		Me.Shapes.Add(onThreshold0)
		Me.Shapes.Add(onThreshold1)
		Me.Shapes.Add(offThreshold2)
		Me.Shapes.Add(GE6)
		Me.Shapes.Add(onTimer)
		Me.Shapes.Add(offTimer)
		Me.Shapes.Add(LE5)
		Me.Shapes.Add(and10)
		Me.Shapes.Add(and16)
		Me.Shapes.Add(eq18)
		Me.Shapes.Add(timerZero1)
		Me.Shapes.Add(eq26)
		Me.Shapes.Add(timerZero2)
		Me.Shapes.Add(offThreshold1)
		Me.Shapes.Add(and72)
		Me.Shapes.Add(or31)
		Me.Shapes.Add(cond1)
		Me.Shapes.Add(GE12)
		Me.Shapes.Add(stage1)
		Me.Shapes.Add(GE9)
		Me.Shapes.Add(stage2)
		Me.Shapes.Add(multA6)
		Me.Shapes.Add(multA3)
		Me.Shapes.Add(offThreshold0)
		Me.Shapes.Add(inputLimit)
		Me.Shapes.Add(const100)
		Me.Shapes.Add(limitLow)
		Me.Shapes.Add(onThreshold2)
		Me.Shapes.Add(notEnable)
		Me.Shapes.Add(idleOrDisabled)
		Me.Shapes.Add(minOnSwitch)
		Me.Shapes.Add(minOffSwitch)
		Me.Shapes.Add(minOnDisabled)
		Me.Shapes.Add(minOffDisabled)
		Me.Shapes.Add(inputSwitch)
		Me.Shapes.Add(inputDisabled)

		' Counter inside cond1: stepMux picks -1 or +1 by DoOn, add7 adds it to the previous
		' clamped count, and stageLimit clamps the sum. Its output is both cond1's Output and
		' add7's second operand, which closes the feedback loop.
		Dim stepUp As New InternalConstantNumeric
		Dim add7 As New Add
		Dim stepDown As New InternalConstantNumeric
		Dim cond7 As New SimpleConditionalBlock
		Dim cond5 As New SimpleConditionalBlock
		Dim stageLimit As New Limit
		Dim stageLow As New InternalConstantNumeric
		Dim stepMux As New Multiplexer
		Dim stageHigh As New InternalConstantNumeric
		' cond7 and cond5 wrap the minimum-on and minimum-off timers. They are enabled by DoOn and
		' DoOff respectively.
		cond7.CreateExportedInput("MinOn", PortType.Numeric, New Point(180, 220))
		cond5.CreateExportedInput("MinOff", PortType.Numeric, New Point(170, 200))

		' Select is DoOn: when DoOn is true, Input1 (+1) is chosen; otherwise, with cond1 enabled
		' only through DoOff, Input0 (-1) is chosen.
		Block.CreateLink(stepUp.OutputPorts("Output"), stepMux.InputPorts("Input1"))
		Block.CreateLink(add7.OutputPorts("Output"), stageLimit.InputPorts("Input"))
		Block.CreateLink(stepDown.OutputPorts("Output"), stepMux.InputPorts("Input0"))
		' The clamped count is exported as cond1's Output, which is what the outer comparisons and
		' multiplexers read.
		Block.CreateLink(stageLimit.OutputPorts("Output"), cond1.OutputPorts("Output"))
		' Feedback: the new count is previous count + step. For example, count 1 with DoOn gives 1
		' + 1 = 2, kept at 2 by the clamp; count 2 with DoOn gives 3, clamped back to 2.
		Block.CreateLink(stageLimit.OutputPorts("Output"), add7.InputPorts("Input2"))
		Block.CreateLink(stageLow.OutputPorts("Output"), stageLimit.InputPorts("Low"))
		Block.CreateLink(stepMux.OutputPorts("Output"), add7.InputPorts("Input1"))
		Block.CreateLink(stageHigh.OutputPorts("Output"), stageLimit.InputPorts("High"))
		' cond1's exported inputs are passed on to the nested conditional blocks.
		Block.CreateLink(cond1.InputPorts("MinOn"), cond7.InputPorts("MinOn"))
		Block.CreateLink(cond1.InputPorts("MinOff"), cond5.InputPorts("MinOff"))
		' DoOn steers both the step direction and the enabling of the minimum-on timer block.
		Block.CreateLink(cond1.InputPorts("DoOn"), stepMux.InputPorts("Select"))
		Block.CreateLink(cond1.InputPorts("DoOn"), cond7.InputPorts("Enabled"))
		' DoOff enables only the minimum-off timer block.
		Block.CreateLink(cond1.InputPorts("DoOff"), cond5.InputPorts("Enabled"))

		stepUp.Bounds = New Rectangle(40, 100, 30, 18)
		' Step magnitude is one stage per enabled evaluation of cond1.
		stepUp.SingleValue = 1.0
		add7.Bounds = New Rectangle(240, 70, 100, 67)
		stepDown.Bounds = New Rectangle(40, 50, 30, 18)
		stepDown.SingleValue = -1.0
		cond7.Bounds = New Rectangle(710, 390, 174, 67)
		cond5.Bounds = New Rectangle(720, 530, 174, 67)
		stageLimit.Bounds = New Rectangle(480, 70, 100, 84)
		stageLow.Bounds = New Rectangle(370, 130, 30, 18)
		stepMux.Bounds = New Rectangle(110, 60, 100, 220)
		stageHigh.Bounds = New Rectangle(370, 110, 30, 18)
		' Upper clamp equals the stage count, 2 here. The lower clamp stageLow has no value set in
		' this method.
		stageHigh.SingleValue = 2.0

		' Counter shapes belong to cond1, not to this block, so they only work while cond1 is
		' enabled.
		cond1.Shapes.Add(stepUp)
		cond1.Shapes.Add(add7)
		cond1.Shapes.Add(stepDown)
		cond1.Shapes.Add(cond7)
		cond1.Shapes.Add(cond5)
		cond1.Shapes.Add(stageLimit)
		cond1.Shapes.Add(stageLow)
		cond1.Shapes.Add(stepMux)
		cond1.Shapes.Add(stageHigh)

		' Timer started inside cond7. It is linked to the same TimerOnIndexProperty as the outer
		' onTimer, with its own resource management turned off.
		Dim internalTimer1 As New InternalTimer
		DirectCast(internalTimer1, ISelfResourceManageable).ResourceManagementEnabled = False
		Me.TimerOnIndexProperty.AddLinkedProperty(internalTimer1.IndexProperty)
		' The timer input is the minimum-on time arriving through cond1 and cond7.
		Block.CreateLink(cond7.InputPorts("MinOn"), internalTimer1.InputPorts("Input"))

		internalTimer1.Bounds = New Rectangle(360, 210, 100, 50)

		cond7.Shapes.Add(internalTimer1)

		' Timer inside cond5, linked to TimerOffIndexProperty in the same way as the outer
		' offTimer and fed the minimum-off time.
		Dim internalTimer4 As New InternalTimer
		DirectCast(internalTimer4, ISelfResourceManageable).ResourceManagementEnabled = False
		Me.TimerOffIndexProperty.AddLinkedProperty(internalTimer4.IndexProperty)
		Block.CreateLink(cond5.InputPorts("MinOff"), internalTimer4.InputPorts("Input"))

		internalTimer4.Bounds = New Rectangle(400, 170, 100, 50)

		cond5.Shapes.Add(internalTimer4)
	End Sub

	''' <summary>
	''' Same network as CreateBlocksFor2Stages with one extra stage. It adds a fourth input to each
	''' threshold multiplexer, Output3 from GE16 against a constant 3, and a counter clamp of 3. Any
	''' change to the shared wiring must be made in all three CreateBlocksFor methods.
	''' </summary>
	Private Sub CreateBlocksFor3Stages()
		Dim onThreshold0 As New InternalConstantNumeric
		Dim onThreshold1 As New InternalConstantNumeric
		Dim offThreshold2 As New InternalConstantNumeric
		Dim GE6 As New GreaterOrEqual
		Dim onTimer As New InternalTimer
		DirectCast(onTimer, ISelfResourceManageable).ResourceManagementEnabled = False
		Me.TimerOnIndexProperty.AddLinkedProperty(onTimer.IndexProperty)

		Dim offTimer As New InternalTimer
		DirectCast(offTimer, ISelfResourceManageable).ResourceManagementEnabled = False
		Me.TimerOffIndexProperty.AddLinkedProperty(offTimer.IndexProperty)

		Dim LE5 As New LessOrEqual
		Dim and10 As New [And]
		Dim and16 As New [And]
		Dim eq18 As New Equal
		Dim timerZero1 As New InternalConstantNumeric
		Dim eq26 As New Equal
		Dim timerZero2 As New InternalConstantNumeric
		Dim offThreshold1 As New InternalConstantNumeric
		Dim and72 As New [And]
		Dim or31 As New [Or]
		Dim cond1 As New SimpleConditionalBlock
		Dim GE12 As New GreaterOrEqual
		Dim stage1 As New InternalConstantNumeric
		Dim GE9 As New GreaterOrEqual
		Dim stage2 As New InternalConstantNumeric
		Dim multA6 As New Multiplexer
		Dim multA3 As New Multiplexer
		Dim onThreshold2 As New InternalConstantNumeric
		Dim offThreshold0 As New InternalConstantNumeric
		Dim inputLimit As New Limit
		Dim const100 As New InternalConstantNumeric
		Dim limitLow As New InternalConstantNumeric
		' Extra constants and comparison for the third stage.
		Dim offThreshold3 As New InternalConstantNumeric
		Dim onThreshold3 As New InternalConstantNumeric
		Dim stage3 As New InternalConstantNumeric
		Dim GE16 As New GreaterOrEqual
		Dim notEnable As New [Not]
		Dim idleOrDisabled As New [Or]
		Dim minOnSwitch As New [Switch]
		Dim minOffSwitch As New [Switch]
		Dim minOnDisabled As New InternalConstantNumeric
		Dim minOffDisabled As New InternalConstantNumeric
		Dim inputSwitch As New [Switch]
		Dim inputDisabled As New InternalConstantNumeric

		Me.CreateExportedOutput("Output1", PortType.Numeric, New Point(820, 730))
		Me.CreateExportedOutput("Output2", PortType.Numeric, New Point(830, 830))
		' Third output, created before GE16 is linked to it.
		Me.CreateExportedOutput("Output3", PortType.Numeric, New Point(820, 910))
		cond1.CreateExportedInput("MinOn", PortType.Numeric, New Point(630, 450))
		cond1.CreateExportedInput("MinOff", PortType.Numeric, New Point(620, 580))
		cond1.CreateExportedInput("DoOn", PortType.Numeric, New Point(40, 300))
		cond1.CreateExportedInput("DoOff", PortType.Numeric, New Point(50, 570))
		cond1.CreateExportedOutput("Output", PortType.Numeric, New Point(880, 150))

		Block.CreateLink(onThreshold0.OutputPorts("Output"), multA6.InputPorts("Input0"))
		Block.CreateLink(onThreshold1.OutputPorts("Output"), multA6.InputPorts("Input1"))
		Block.CreateLink(offThreshold2.OutputPorts("Output"), multA3.InputPorts("Input2"))
		Block.CreateLink(GE6.OutputPorts("Output"), and10.InputPorts("Input1"))
		Block.CreateLink(onTimer.OutputPorts("Output"), eq18.InputPorts("Input1"))
		Block.CreateLink(offTimer.OutputPorts("Output"), eq26.InputPorts("Input1"))
		Block.CreateLink(LE5.OutputPorts("Output"), and72.InputPorts("Input2"))
		Block.CreateLink(and10.OutputPorts("Output"), or31.InputPorts("Input1"))
		Block.CreateLink(and10.OutputPorts("Output"), cond1.InputPorts("DoOn"))
		Block.CreateLink(and16.OutputPorts("Output"), idleOrDisabled.InputPorts("Input1"))
		Block.CreateLink(eq26.OutputPorts("Output"), and16.InputPorts("Input1"))
		Block.CreateLink(eq18.OutputPorts("Output"), and16.InputPorts("Input2"))
		Block.CreateLink(timerZero1.OutputPorts("Output"), eq18.InputPorts("Input2"))
		Block.CreateLink(timerZero2.OutputPorts("Output"), eq26.InputPorts("Input2"))
		Block.CreateLink(offThreshold1.OutputPorts("Output"), multA3.InputPorts("Input1"))
		Block.CreateLink(and72.OutputPorts("Output"), or31.InputPorts("Input2"))
		Block.CreateLink(and72.OutputPorts("Output"), cond1.InputPorts("DoOff"))
		Block.CreateLink(or31.OutputPorts("Output"), cond1.InputPorts("Enabled"))
		Block.CreateLink(cond1.OutputPorts("Output"), GE12.InputPorts("Input1"))
		Block.CreateLink(cond1.OutputPorts("Output"), GE9.InputPorts("Input1"))
		Block.CreateLink(cond1.OutputPorts("Output"), multA6.InputPorts("Select"))
		Block.CreateLink(cond1.OutputPorts("Output"), multA3.InputPorts("Select"))
		' The count also drives GE16, so Output3 is true at count 3.
		Block.CreateLink(cond1.OutputPorts("Output"), GE16.InputPorts("Input1"))
		Block.CreateLink(GE12.OutputPorts("Output"), OutputPorts("Output1"))
		Block.CreateLink(stage1.OutputPorts("Output"), GE12.InputPorts("Input2"))
		Block.CreateLink(GE9.OutputPorts("Output"), OutputPorts("Output2"))
		Block.CreateLink(stage2.OutputPorts("Output"), GE9.InputPorts("Input2"))
		Block.CreateLink(multA6.OutputPorts("Output"), GE6.InputPorts("Input2"))
		Block.CreateLink(multA3.OutputPorts("Output"), LE5.InputPorts("Input2"))
		Block.CreateLink(onThreshold2.OutputPorts("Output"), multA6.InputPorts("Input2"))
		Block.CreateLink(offThreshold0.OutputPorts("Output"), multA3.InputPorts("Input0"))
		Block.CreateLink(inputLimit.OutputPorts("Output"), GE6.InputPorts("Input1"))
		Block.CreateLink(inputLimit.OutputPorts("Output"), LE5.InputPorts("Input1"))
		Block.CreateLink(const100.OutputPorts("Output"), inputLimit.InputPorts("High"))
		Block.CreateLink(limitLow.OutputPorts("Output"), inputLimit.InputPorts("Low"))
		' Thresholds used at count 3: the off threshold 73.33 and the on threshold 200.
		Block.CreateLink(offThreshold3.OutputPorts("Output"), multA3.InputPorts("Input3"))
		Block.CreateLink(onThreshold3.OutputPorts("Output"), multA6.InputPorts("Input3"))
		Block.CreateLink(stage3.OutputPorts("Output"), GE16.InputPorts("Input2"))
		Block.CreateLink(GE16.OutputPorts("Output"), OutputPorts("Output3"))
		Block.CreateLink(notEnable.OutputPorts("Output"), idleOrDisabled.InputPorts("Input2"))
		Block.CreateLink(idleOrDisabled.OutputPorts("Output"), and72.InputPorts("Input1"))
		Block.CreateLink(idleOrDisabled.OutputPorts("Output"), and10.InputPorts("Input2"))
		Block.CreateLink(minOnSwitch.OutputPorts("Output"), cond1.InputPorts("MinOn"))
		Block.CreateLink(minOffSwitch.OutputPorts("Output"), cond1.InputPorts("MinOff"))
		Block.CreateLink(minOnDisabled.OutputPorts("Output"), minOnSwitch.InputPorts("Off"))
		Block.CreateLink(minOffDisabled.OutputPorts("Output"), minOffSwitch.InputPorts("Off"))
		Block.CreateLink(inputDisabled.OutputPorts("Output"), inputSwitch.InputPorts("Off"))
		Block.CreateLink(inputSwitch.OutputPorts("Output"), inputLimit.InputPorts("Input"))
		Block.CreateLink(InputPorts("Input"), inputSwitch.InputPorts("On"))
		Block.CreateLink(InputPorts("MinOn"), minOnSwitch.InputPorts("On"))
		Block.CreateLink(InputPorts("MinOff"), minOffSwitch.InputPorts("On"))
		Block.CreateLink(InputPorts("Enable"), notEnable.InputPorts("Input"))
		Block.CreateLink(InputPorts("Enable"), minOffSwitch.InputPorts("Select"))
		Block.CreateLink(InputPorts("Enable"), minOnSwitch.InputPorts("Select"))
		Block.CreateLink(InputPorts("Enable"), inputSwitch.InputPorts("Select"))

		' Three-stage thresholds. On thresholds for counts 0 to 3 are 26.66, 60, 93.33 and 200;
		' off thresholds are -10, 6.66, 40 and 73.33. For example, at count 0 a demand of 30 is >=
		' 26.66 and steps the count to 1. There, 30 is neither >= 60 nor <= 6.66, so it holds.
		onThreshold0.Bounds = New Rectangle(40, 170, 30, 18)
		onThreshold0.SingleValue = 26.66
		onThreshold1.Bounds = New Rectangle(40, 190, 30, 18)
		onThreshold1.SingleValue = 60.0
		offThreshold2.Bounds = New Rectangle(70, 770, 30, 18)
		offThreshold2.SingleValue = 40.0
		GE6.Bounds = New Rectangle(410, 130, 100, 67)
		onTimer.Bounds = New Rectangle(50, 480, 100, 50)
		onTimer.Name = "OnTimer"
		offTimer.Bounds = New Rectangle(50, 410, 100, 50)
		offTimer.Name = "OffTimer"
		LE5.Bounds = New Rectangle(320, 700, 100, 67)
		and10.Bounds = New Rectangle(550, 130, 100, 67)
		and16.Bounds = New Rectangle(330, 440, 100, 67)
		eq18.Bounds = New Rectangle(170, 410, 100, 67)
		timerZero1.Bounds = New Rectangle(60, 460, 30, 18)
		eq26.Bounds = New Rectangle(170, 480, 100, 67)
		timerZero2.Bounds = New Rectangle(60, 530, 24, 18)
		offThreshold1.Bounds = New Rectangle(70, 750, 30, 18)
		offThreshold1.SingleValue = 6.66
		and72.Bounds = New Rectangle(510, 580, 100, 67)
		or31.Bounds = New Rectangle(610, 260, 100, 67)
		cond1.Bounds = New Rectangle(790, 350, 144, 118)
		GE12.Bounds = New Rectangle(670, 710, 100, 67)
		stage1.Bounds = New Rectangle(560, 750, 30, 18)
		stage1.SingleValue = 1.0
		GE9.Bounds = New Rectangle(670, 800, 100, 67)
		stage2.Bounds = New Rectangle(570, 840, 30, 18)
		stage2.SingleValue = 2.0
		multA6.Bounds = New Rectangle(150, 150, 100, 220)
		multA3.Bounds = New Rectangle(130, 710, 100, 220)
		onThreshold2.Bounds = New Rectangle(40, 210, 30, 18)
		onThreshold2.SingleValue = 93.33
		offThreshold0.Bounds = New Rectangle(70, 730, 30, 18)
		offThreshold0.SingleValue = -10.0
		inputLimit.Bounds = New Rectangle(130, 30, 100, 84)
		const100.Bounds = New Rectangle(50, 80, 30, 18)
		const100.SingleValue = 100.0
		limitLow.Bounds = New Rectangle(50, 110, 30, 18)
		offThreshold3.Bounds = New Rectangle(70, 790, 30, 18)
		' Off threshold at the top count; a demand of 70 at count 3 steps down to 2.
		offThreshold3.SingleValue = 73.33
		onThreshold3.Bounds = New Rectangle(40, 230, 30, 18)
		' At the top count the on threshold is again above the 100 clamp, so no step up is
		' requested.
		onThreshold3.SingleValue = 200.0
		stage3.Bounds = New Rectangle(570, 940, 30, 18)
		' Output3 compares the count against 3.
		stage3.SingleValue = 3.0
		GE16.Bounds = New Rectangle(670, 890, 100, 67)
		notEnable.Bounds = New Rectangle(180, 560, 100, 50)
		idleOrDisabled.Bounds = New Rectangle(360, 530, 100, 67)
		minOnSwitch.Bounds = New Rectangle(610, 360, 100, 84)
		minOffSwitch.Bounds = New Rectangle(600, 450, 100, 84)
		minOnDisabled.Bounds = New Rectangle(520, 420, 40, 18)
		minOnDisabled.SingleValue = 0.0
		minOffDisabled.Bounds = New Rectangle(520, 500, 40, 18)
		minOffDisabled.SingleValue = 0.0
		inputSwitch.Bounds = New Rectangle(0, 0, 100, 84)
		inputDisabled.Bounds = New Rectangle(0, 0, 40, 18)

		Me.Shapes.Add(onThreshold0)
		Me.Shapes.Add(onThreshold1)
		Me.Shapes.Add(offThreshold2)
		Me.Shapes.Add(GE6)
		Me.Shapes.Add(onTimer)
		Me.Shapes.Add(offTimer)
		Me.Shapes.Add(LE5)
		Me.Shapes.Add(and10)
		Me.Shapes.Add(and16)
		Me.Shapes.Add(eq18)
		Me.Shapes.Add(timerZero1)
		Me.Shapes.Add(eq26)
		Me.Shapes.Add(timerZero2)
		Me.Shapes.Add(offThreshold1)
		Me.Shapes.Add(and72)
		Me.Shapes.Add(or31)
		Me.Shapes.Add(cond1)
		Me.Shapes.Add(GE12)
		Me.Shapes.Add(stage1)
		Me.Shapes.Add(GE9)
		Me.Shapes.Add(stage2)
		Me.Shapes.Add(multA6)
		Me.Shapes.Add(multA3)
		Me.Shapes.Add(onThreshold2)
		Me.Shapes.Add(offThreshold0)
		Me.Shapes.Add(inputLimit)
		Me.Shapes.Add(const100)
		Me.Shapes.Add(limitLow)
		Me.Shapes.Add(offThreshold3)
		Me.Shapes.Add(onThreshold3)
		Me.Shapes.Add(stage3)
		Me.Shapes.Add(GE16)
		Me.Shapes.Add(notEnable)
		Me.Shapes.Add(idleOrDisabled)
		Me.Shapes.Add(minOnSwitch)
		Me.Shapes.Add(minOffSwitch)
		Me.Shapes.Add(minOnDisabled)
		Me.Shapes.Add(minOffDisabled)
		Me.Shapes.Add(inputSwitch)
		Me.Shapes.Add(inputDisabled)

		Dim stepUp As New InternalConstantNumeric
		Dim add7 As New Add
		Dim stepDown As New InternalConstantNumeric
		Dim cond7 As New SimpleConditionalBlock
		Dim cond5 As New SimpleConditionalBlock
		Dim stageLimit As New Limit
		Dim stageLow As New InternalConstantNumeric
		Dim stepMux As New Multiplexer
		Dim stageHigh As New InternalConstantNumeric
		cond7.CreateExportedInput("MinOn", PortType.Numeric, New Point(180, 220))
		cond5.CreateExportedInput("MinOff", PortType.Numeric, New Point(170, 200))

		Block.CreateLink(stepUp.OutputPorts("Output"), stepMux.InputPorts("Input1"))
		Block.CreateLink(add7.OutputPorts("Output"), stageLimit.InputPorts("Input"))
		Block.CreateLink(stepDown.OutputPorts("Output"), stepMux.InputPorts("Input0"))
		Block.CreateLink(stageLimit.OutputPorts("Output"), cond1.OutputPorts("Output"))
		Block.CreateLink(stageLimit.OutputPorts("Output"), add7.InputPorts("Input2"))
		Block.CreateLink(stageLow.OutputPorts("Output"), stageLimit.InputPorts("Low"))
		Block.CreateLink(stepMux.OutputPorts("Output"), add7.InputPorts("Input1"))
		Block.CreateLink(stageHigh.OutputPorts("Output"), stageLimit.InputPorts("High"))
		Block.CreateLink(cond1.InputPorts("MinOn"), cond7.InputPorts("MinOn"))
		Block.CreateLink(cond1.InputPorts("MinOff"), cond5.InputPorts("MinOff"))
		Block.CreateLink(cond1.InputPorts("DoOn"), stepMux.InputPorts("Select"))
		Block.CreateLink(cond1.InputPorts("DoOn"), cond7.InputPorts("Enabled"))
		Block.CreateLink(cond1.InputPorts("DoOff"), cond5.InputPorts("Enabled"))

		stepUp.Bounds = New Rectangle(40, 100, 30, 18)
		stepUp.SingleValue = 1.0
		add7.Bounds = New Rectangle(240, 70, 100, 67)
		stepDown.Bounds = New Rectangle(40, 50, 30, 18)
		stepDown.SingleValue = -1.0
		cond7.Bounds = New Rectangle(710, 390, 174, 67)
		cond5.Bounds = New Rectangle(720, 530, 174, 67)
		stageLimit.Bounds = New Rectangle(480, 70, 100, 84)
		stageLow.Bounds = New Rectangle(370, 130, 30, 18)
		stepMux.Bounds = New Rectangle(110, 60, 100, 220)
		stageHigh.Bounds = New Rectangle(370, 110, 30, 18)
		' The counter clamp rises to 3, matching the number of outputs.
		stageHigh.SingleValue = 3.0

		cond1.Shapes.Add(stepUp)
		cond1.Shapes.Add(add7)
		cond1.Shapes.Add(stepDown)
		cond1.Shapes.Add(cond7)
		cond1.Shapes.Add(cond5)
		cond1.Shapes.Add(stageLimit)
		cond1.Shapes.Add(stageLow)
		cond1.Shapes.Add(stepMux)
		cond1.Shapes.Add(stageHigh)

		' The inner minimum-on timer is wired and linked exactly as in the two-stage network.
		Dim internalTimer1 As New InternalTimer
		DirectCast(internalTimer1, ISelfResourceManageable).ResourceManagementEnabled = False
		Me.TimerOnIndexProperty.AddLinkedProperty(internalTimer1.IndexProperty)
		Block.CreateLink(cond7.InputPorts("MinOn"), internalTimer1.InputPorts("Input"))

		internalTimer1.Bounds = New Rectangle(360, 210, 100, 50)

		cond7.Shapes.Add(internalTimer1)

		' The inner minimum-off timer is wired and linked exactly as in the two-stage network.
		Dim internalTimer4 As New InternalTimer
		DirectCast(internalTimer4, ISelfResourceManageable).ResourceManagementEnabled = False
		Me.TimerOffIndexProperty.AddLinkedProperty(internalTimer4.IndexProperty)
		Block.CreateLink(cond5.InputPorts("MinOff"), internalTimer4.InputPorts("Input"))

		internalTimer4.Bounds = New Rectangle(400, 170, 100, 50)

		cond5.Shapes.Add(internalTimer4)
	End Sub

	''' <summary>
	''' Four-stage form of the same network. Each threshold multiplexer uses inputs 0 to 4, GE16 and
	''' GE13 add Output3 and Output4 against 3 and 4, and the counter clamp is 4.
	''' </summary>
	Private Sub CreateBlocksFor4Stages()
		Dim onThreshold0 As New InternalConstantNumeric
		Dim onThreshold1 As New InternalConstantNumeric
		Dim offThreshold2 As New InternalConstantNumeric
		Dim GE6 As New GreaterOrEqual
		Dim onTimer As New InternalTimer
		DirectCast(onTimer, ISelfResourceManageable).ResourceManagementEnabled = False
		Me.TimerOnIndexProperty.AddLinkedProperty(onTimer.IndexProperty)

		Dim offTimer As New InternalTimer
		DirectCast(offTimer, ISelfResourceManageable).ResourceManagementEnabled = False
		Me.TimerOffIndexProperty.AddLinkedProperty(offTimer.IndexProperty)

		Dim LE5 As New LessOrEqual
		Dim and10 As New [And]
		Dim and16 As New [And]
		Dim eq18 As New Equal
		Dim timerZero1 As New InternalConstantNumeric
		Dim eq26 As New Equal
		Dim timerZero2 As New InternalConstantNumeric
		Dim offThreshold1 As New InternalConstantNumeric
		Dim and72 As New [And]
		Dim or31 As New [Or]
		Dim cond1 As New SimpleConditionalBlock
		Dim GE12 As New GreaterOrEqual
		Dim stage1 As New InternalConstantNumeric
		Dim GE9 As New GreaterOrEqual
		Dim stage2 As New InternalConstantNumeric
		Dim multA6 As New Multiplexer
		Dim multA3 As New Multiplexer
		Dim onThreshold2 As New InternalConstantNumeric
		Dim offThreshold0 As New InternalConstantNumeric
		Dim inputLimit As New Limit
		Dim const100 As New InternalConstantNumeric
		Dim limitLow As New InternalConstantNumeric
		' Extra threshold constants for counts 3 and 4, and the comparisons for stages 3 and 4.
		Dim offThreshold3 As New InternalConstantNumeric
		Dim offThreshold4 As New InternalConstantNumeric
		Dim onThreshold3 As New InternalConstantNumeric
		Dim onThreshold4 As New InternalConstantNumeric
		Dim stage3 As New InternalConstantNumeric
		Dim GE16 As New GreaterOrEqual
		Dim GE13 As New GreaterOrEqual
		Dim stage4 As New InternalConstantNumeric
		Dim notEnable As New [Not]
		Dim idleOrDisabled As New [Or]
		Dim minOnSwitch As New [Switch]
		Dim minOffSwitch As New [Switch]
		Dim minOnDisabled As New InternalConstantNumeric
		Dim minOffDisabled As New InternalConstantNumeric
		Dim inputSwitch As New [Switch]
		Dim inputDisabled As New InternalConstantNumeric

		Me.CreateExportedOutput("Output1", PortType.Numeric, New Point(820, 730))
		Me.CreateExportedOutput("Output2", PortType.Numeric, New Point(830, 830))
		Me.CreateExportedOutput("Output3", PortType.Numeric, New Point(820, 910))
		' Fourth output, created before GE13 is linked to it.
		Me.CreateExportedOutput("Output4", PortType.Numeric, New Point(820, 1000))
		cond1.CreateExportedInput("MinOn", PortType.Numeric, New Point(630, 450))
		cond1.CreateExportedInput("MinOff", PortType.Numeric, New Point(620, 580))
		cond1.CreateExportedInput("DoOn", PortType.Numeric, New Point(40, 300))
		cond1.CreateExportedInput("DoOff", PortType.Numeric, New Point(50, 570))
		cond1.CreateExportedOutput("Output", PortType.Numeric, New Point(880, 150))

		Block.CreateLink(onThreshold0.OutputPorts("Output"), multA6.InputPorts("Input0"))
		Block.CreateLink(onThreshold1.OutputPorts("Output"), multA6.InputPorts("Input1"))
		Block.CreateLink(offThreshold2.OutputPorts("Output"), multA3.InputPorts("Input2"))
		Block.CreateLink(GE6.OutputPorts("Output"), and10.InputPorts("Input1"))
		Block.CreateLink(onTimer.OutputPorts("Output"), eq18.InputPorts("Input1"))
		Block.CreateLink(offTimer.OutputPorts("Output"), eq26.InputPorts("Input1"))
		Block.CreateLink(LE5.OutputPorts("Output"), and72.InputPorts("Input2"))
		Block.CreateLink(and10.OutputPorts("Output"), or31.InputPorts("Input1"))
		Block.CreateLink(and10.OutputPorts("Output"), cond1.InputPorts("DoOn"))
		Block.CreateLink(and16.OutputPorts("Output"), idleOrDisabled.InputPorts("Input1"))
		Block.CreateLink(eq26.OutputPorts("Output"), and16.InputPorts("Input1"))
		Block.CreateLink(eq18.OutputPorts("Output"), and16.InputPorts("Input2"))
		Block.CreateLink(timerZero1.OutputPorts("Output"), eq18.InputPorts("Input2"))
		Block.CreateLink(timerZero2.OutputPorts("Output"), eq26.InputPorts("Input2"))
		Block.CreateLink(offThreshold1.OutputPorts("Output"), multA3.InputPorts("Input1"))
		Block.CreateLink(and72.OutputPorts("Output"), or31.InputPorts("Input2"))
		Block.CreateLink(and72.OutputPorts("Output"), cond1.InputPorts("DoOff"))
		Block.CreateLink(or31.OutputPorts("Output"), cond1.InputPorts("Enabled"))
		Block.CreateLink(cond1.OutputPorts("Output"), GE12.InputPorts("Input1"))
		Block.CreateLink(cond1.OutputPorts("Output"), GE9.InputPorts("Input1"))
		Block.CreateLink(cond1.OutputPorts("Output"), multA6.InputPorts("Select"))
		Block.CreateLink(cond1.OutputPorts("Output"), multA3.InputPorts("Select"))
		Block.CreateLink(cond1.OutputPorts("Output"), GE16.InputPorts("Input1"))
		' GE13 reads the count for Output4.
		Block.CreateLink(cond1.OutputPorts("Output"), GE13.InputPorts("Input1"))
		Block.CreateLink(GE12.OutputPorts("Output"), OutputPorts("Output1"))
		Block.CreateLink(stage1.OutputPorts("Output"), GE12.InputPorts("Input2"))
		Block.CreateLink(GE9.OutputPorts("Output"), OutputPorts("Output2"))
		Block.CreateLink(stage2.OutputPorts("Output"), GE9.InputPorts("Input2"))
		Block.CreateLink(multA6.OutputPorts("Output"), GE6.InputPorts("Input2"))
		Block.CreateLink(multA3.OutputPorts("Output"), LE5.InputPorts("Input2"))
		Block.CreateLink(onThreshold2.OutputPorts("Output"), multA6.InputPorts("Input2"))
		Block.CreateLink(offThreshold0.OutputPorts("Output"), multA3.InputPorts("Input0"))
		Block.CreateLink(inputLimit.OutputPorts("Output"), GE6.InputPorts("Input1"))
		Block.CreateLink(inputLimit.OutputPorts("Output"), LE5.InputPorts("Input1"))
		Block.CreateLink(const100.OutputPorts("Output"), inputLimit.InputPorts("High"))
		Block.CreateLink(limitLow.OutputPorts("Output"), inputLimit.InputPorts("Low"))
		' Table entries for counts 3 and 4 on both multiplexers.
		Block.CreateLink(offThreshold3.OutputPorts("Output"), multA3.InputPorts("Input3"))
		Block.CreateLink(offThreshold4.OutputPorts("Output"), multA3.InputPorts("Input4"))
		Block.CreateLink(onThreshold3.OutputPorts("Output"), multA6.InputPorts("Input3"))
		Block.CreateLink(onThreshold4.OutputPorts("Output"), multA6.InputPorts("Input4"))
		Block.CreateLink(stage3.OutputPorts("Output"), GE16.InputPorts("Input2"))
		Block.CreateLink(GE16.OutputPorts("Output"), OutputPorts("Output3"))
		Block.CreateLink(GE13.OutputPorts("Output"), OutputPorts("Output4"))
		Block.CreateLink(stage4.OutputPorts("Output"), GE13.InputPorts("Input2"))
		Block.CreateLink(notEnable.OutputPorts("Output"), idleOrDisabled.InputPorts("Input2"))
		Block.CreateLink(idleOrDisabled.OutputPorts("Output"), and72.InputPorts("Input1"))
		Block.CreateLink(idleOrDisabled.OutputPorts("Output"), and10.InputPorts("Input2"))
		Block.CreateLink(minOnSwitch.OutputPorts("Output"), cond1.InputPorts("MinOn"))
		Block.CreateLink(minOffSwitch.OutputPorts("Output"), cond1.InputPorts("MinOff"))
		Block.CreateLink(minOnDisabled.OutputPorts("Output"), minOnSwitch.InputPorts("Off"))
		Block.CreateLink(minOffDisabled.OutputPorts("Output"), minOffSwitch.InputPorts("Off"))
		Block.CreateLink(inputDisabled.OutputPorts("Output"), inputSwitch.InputPorts("Off"))
		Block.CreateLink(inputSwitch.OutputPorts("Output"), inputLimit.InputPorts("Input"))
		Block.CreateLink(InputPorts("MinOn"), minOnSwitch.InputPorts("On"))
		Block.CreateLink(InputPorts("MinOff"), minOffSwitch.InputPorts("On"))
		Block.CreateLink(InputPorts("Enable"), notEnable.InputPorts("Input"))
		Block.CreateLink(InputPorts("Enable"), minOffSwitch.InputPorts("Select"))
		Block.CreateLink(InputPorts("Enable"), minOnSwitch.InputPorts("Select"))
		Block.CreateLink(InputPorts("Enable"), inputSwitch.InputPorts("Select"))
		' The demand link to inputSwitch is made last here; links are independent, so this order
		' gives the same wiring as the other methods.
		Block.CreateLink(InputPorts("Input"), inputSwitch.InputPorts("On"))

		onThreshold0.Bounds = New Rectangle(40, 170, 30, 18)
		' Four-stage thresholds. On thresholds for counts 0 to 4 are 20, 45, 70, 95 and 200; off
		' thresholds are -10, 5, 30, 55 and 80. For example, at count 2 a demand of 60 is neither
		' >= 70 nor <= 30, so it holds. A demand of 75 steps to 3, making Output1 to Output3 true
		' and Output4 false.
		onThreshold0.SingleValue = 20.0
		onThreshold1.Bounds = New Rectangle(40, 190, 30, 18)
		onThreshold1.SingleValue = 45.0
		offThreshold2.Bounds = New Rectangle(70, 770, 30, 18)
		offThreshold2.SingleValue = 30.0
		GE6.Bounds = New Rectangle(410, 130, 100, 67)
		onTimer.Bounds = New Rectangle(50, 480, 100, 50)
		onTimer.Name = "OnTimer"
		offTimer.Bounds = New Rectangle(50, 410, 100, 50)
		offTimer.Name = "OffTimer"
		LE5.Bounds = New Rectangle(320, 700, 100, 67)
		and10.Bounds = New Rectangle(550, 130, 100, 67)
		and16.Bounds = New Rectangle(330, 440, 100, 67)
		eq18.Bounds = New Rectangle(170, 410, 100, 67)
		timerZero1.Bounds = New Rectangle(60, 460, 30, 18)
		eq26.Bounds = New Rectangle(170, 480, 100, 67)
		timerZero2.Bounds = New Rectangle(60, 530, 24, 18)
		offThreshold1.Bounds = New Rectangle(70, 750, 30, 18)
		offThreshold1.SingleValue = 5.0
		and72.Bounds = New Rectangle(510, 580, 100, 67)
		or31.Bounds = New Rectangle(610, 260, 100, 67)
		cond1.Bounds = New Rectangle(790, 350, 144, 118)
		GE12.Bounds = New Rectangle(670, 710, 100, 67)
		stage1.Bounds = New Rectangle(560, 750, 30, 18)
		stage1.SingleValue = 1.0
		GE9.Bounds = New Rectangle(670, 800, 100, 67)
		stage2.Bounds = New Rectangle(570, 840, 30, 18)
		stage2.SingleValue = 2.0
		multA6.Bounds = New Rectangle(150, 150, 100, 220)
		multA3.Bounds = New Rectangle(130, 710, 100, 220)
		onThreshold2.Bounds = New Rectangle(40, 210, 30, 18)
		onThreshold2.SingleValue = 70.0
		offThreshold0.Bounds = New Rectangle(70, 730, 30, 18)
		offThreshold0.SingleValue = -10.0
		inputLimit.Bounds = New Rectangle(130, 30, 100, 84)
		const100.Bounds = New Rectangle(50, 80, 30, 18)
		const100.SingleValue = 100.0
		limitLow.Bounds = New Rectangle(50, 110, 30, 18)
		offThreshold3.Bounds = New Rectangle(70, 790, 30, 18)
		offThreshold3.SingleValue = 55.0
		offThreshold4.Bounds = New Rectangle(70, 810, 30, 18)
		offThreshold4.SingleValue = 80.0
		onThreshold3.Bounds = New Rectangle(40, 230, 30, 18)
		onThreshold3.SingleValue = 95.0
		onThreshold4.Bounds = New Rectangle(40, 250, 30, 18)
		' The top-count on threshold is above the 100 clamp, so a step past stage 4 is never
		' requested.
		onThreshold4.SingleValue = 200.0
		stage3.Bounds = New Rectangle(570, 940, 30, 18)
		stage3.SingleValue = 3.0
		GE16.Bounds = New Rectangle(670, 890, 100, 67)
		GE13.Bounds = New Rectangle(670, 980, 100, 67)
		stage4.Bounds = New Rectangle(570, 1020, 30, 18)
		' Output4 compares the count against 4.
		stage4.SingleValue = 4.0
		notEnable.Bounds = New Rectangle(180, 560, 100, 50)
		idleOrDisabled.Bounds = New Rectangle(360, 530, 100, 67)
		minOnSwitch.Bounds = New Rectangle(610, 360, 100, 84)
		minOffSwitch.Bounds = New Rectangle(600, 450, 100, 84)
		minOnDisabled.Bounds = New Rectangle(520, 420, 40, 18)
		minOnDisabled.SingleValue = 0.0
		minOffDisabled.Bounds = New Rectangle(520, 500, 40, 18)
		minOffDisabled.SingleValue = 0.0
		inputSwitch.Bounds = New Rectangle(0, 0, 100, 84)
		inputDisabled.Bounds = New Rectangle(0, 0, 40, 18)

		Me.Shapes.Add(onThreshold0)
		Me.Shapes.Add(onThreshold1)
		Me.Shapes.Add(offThreshold2)
		Me.Shapes.Add(GE6)
		Me.Shapes.Add(onTimer)
		Me.Shapes.Add(offTimer)
		Me.Shapes.Add(LE5)
		Me.Shapes.Add(and10)
		Me.Shapes.Add(and16)
		Me.Shapes.Add(eq18)
		Me.Shapes.Add(timerZero1)
		Me.Shapes.Add(eq26)
		Me.Shapes.Add(timerZero2)
		Me.Shapes.Add(offThreshold1)
		Me.Shapes.Add(and72)
		Me.Shapes.Add(or31)
		Me.Shapes.Add(cond1)
		Me.Shapes.Add(GE12)
		Me.Shapes.Add(stage1)
		Me.Shapes.Add(GE9)
		Me.Shapes.Add(stage2)
		Me.Shapes.Add(multA6)
		Me.Shapes.Add(multA3)
		Me.Shapes.Add(onThreshold2)
		Me.Shapes.Add(offThreshold0)
		Me.Shapes.Add(inputLimit)
		Me.Shapes.Add(const100)
		Me.Shapes.Add(limitLow)
		Me.Shapes.Add(offThreshold3)
		Me.Shapes.Add(offThreshold4)
		Me.Shapes.Add(onThreshold3)
		Me.Shapes.Add(onThreshold4)
		Me.Shapes.Add(stage3)
		Me.Shapes.Add(GE16)
		Me.Shapes.Add(GE13)
		Me.Shapes.Add(stage4)
		Me.Shapes.Add(notEnable)
		Me.Shapes.Add(idleOrDisabled)
		Me.Shapes.Add(minOnSwitch)
		Me.Shapes.Add(minOffSwitch)
		Me.Shapes.Add(minOnDisabled)
		Me.Shapes.Add(minOffDisabled)
		Me.Shapes.Add(inputSwitch)
		Me.Shapes.Add(inputDisabled)

		Dim stepUp As New InternalConstantNumeric
		Dim add7 As New Add
		Dim stepDown As New InternalConstantNumeric
		Dim cond7 As New SimpleConditionalBlock
		Dim cond5 As New SimpleConditionalBlock
		Dim stageLimit As New Limit
		Dim stageLow As New InternalConstantNumeric
		Dim stepMux As New Multiplexer
		Dim stageHigh As New InternalConstantNumeric

		cond7.CreateExportedInput("MinOn", PortType.Numeric, New Point(180, 220))
		cond5.CreateExportedInput("MinOff", PortType.Numeric, New Point(170, 200))

		Block.CreateLink(stepUp.OutputPorts("Output"), stepMux.InputPorts("Input1"))
		Block.CreateLink(add7.OutputPorts("Output"), stageLimit.InputPorts("Input"))
		Block.CreateLink(stepDown.OutputPorts("Output"), stepMux.InputPorts("Input0"))
		Block.CreateLink(stageLimit.OutputPorts("Output"), cond1.OutputPorts("Output"))
		Block.CreateLink(stageLimit.OutputPorts("Output"), add7.InputPorts("Input2"))
		Block.CreateLink(stageLow.OutputPorts("Output"), stageLimit.InputPorts("Low"))
		Block.CreateLink(stepMux.OutputPorts("Output"), add7.InputPorts("Input1"))
		Block.CreateLink(stageHigh.OutputPorts("Output"), stageLimit.InputPorts("High"))
		Block.CreateLink(cond1.InputPorts("MinOn"), cond7.InputPorts("MinOn"))
		Block.CreateLink(cond1.InputPorts("MinOff"), cond5.InputPorts("MinOff"))
		Block.CreateLink(cond1.InputPorts("DoOn"), stepMux.InputPorts("Select"))
		Block.CreateLink(cond1.InputPorts("DoOn"), cond7.InputPorts("Enabled"))
		Block.CreateLink(cond1.InputPorts("DoOff"), cond5.InputPorts("Enabled"))

		stepUp.Bounds = New Rectangle(40, 100, 30, 18)
		stepUp.SingleValue = 1.0
		add7.Bounds = New Rectangle(240, 70, 100, 67)
		stepDown.Bounds = New Rectangle(40, 50, 30, 18)
		stepDown.SingleValue = -1.0
		cond7.Bounds = New Rectangle(710, 390, 174, 67)
		cond5.Bounds = New Rectangle(720, 530, 174, 67)
		stageLimit.Bounds = New Rectangle(480, 70, 100, 84)
		stageLow.Bounds = New Rectangle(370, 130, 30, 18)
		stepMux.Bounds = New Rectangle(110, 60, 100, 220)
		stageHigh.Bounds = New Rectangle(370, 110, 30, 18)
		' The counter clamp matches the four outputs.
		stageHigh.SingleValue = 4.0

		cond1.Shapes.Add(stepUp)
		cond1.Shapes.Add(add7)
		cond1.Shapes.Add(stepDown)
		cond1.Shapes.Add(cond7)
		cond1.Shapes.Add(cond5)
		cond1.Shapes.Add(stageLimit)
		cond1.Shapes.Add(stageLow)
		cond1.Shapes.Add(stepMux)
		cond1.Shapes.Add(stageHigh)

		' The inner minimum-on timer is linked to TimerOnIndexProperty as in the other stage
		' counts.
		Dim internalTimer1 As New InternalTimer
		DirectCast(internalTimer1, ISelfResourceManageable).ResourceManagementEnabled = False
		Me.TimerOnIndexProperty.AddLinkedProperty(internalTimer1.IndexProperty)
		Block.CreateLink(cond7.InputPorts("MinOn"), internalTimer1.InputPorts("Input"))

		internalTimer1.Bounds = New Rectangle(360, 210, 100, 50)

		cond7.Shapes.Add(internalTimer1)

		' The inner minimum-off timer is linked to TimerOffIndexProperty as in the other stage
		' counts.
		Dim internalTimer4 As New InternalTimer
		DirectCast(internalTimer4, ISelfResourceManageable).ResourceManagementEnabled = False
		Me.TimerOffIndexProperty.AddLinkedProperty(internalTimer4.IndexProperty)
		Block.CreateLink(cond5.InputPorts("MinOff"), internalTimer4.InputPorts("Input"))

		internalTimer4.Bounds = New Rectangle(400, 170, 100, 50)

		cond5.Shapes.Add(internalTimer4)
	End Sub

	''' <summary>
	''' The copy is built by the default constructor, with its own two-stage network and boolean
	''' outputs. It then takes this block's property values through CopyShapeProperties.
	''' </summary>
	Public Overrides Function Clone() As Shape
		Dim newShape As New DigitalStagesWithDelay
		Me.CopyShapeProperties(newShape)

		Return newShape
	End Function

	''' <summary>
	''' Runs after any property change. Only a change to the stage count rebuilds the network, but
	''' output formats are reapplied and the captured BlockState is restored on every call.
	''' </summary>
	Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
		' We do this because the number of stages might need the first or the last stage
		'  to be moved to get a better presentation so the state is unpredictable.
		Dim state As New BlockState(Me)

		' Reference comparison against the stage-count property object. The order is release,
		' rebuild, assign, so that the timer resources are handed back before the timers that hold
		' them are discarded. The new timers are then linked before resources are assigned again.
		If prop Is NumberOfStagesProperty Then
			Me.DeassignResources()
			Me.CreateBlocks()
			Me.AssignResources()
		End If

		' After a rebuild the OutputN ports are new numeric ports. This loop gives them the
		' boolean format that the constructor gave the originals.
		For Each p As IOutputPort In OutputPorts
			p.Format = New BooleanFormat
		Next p

		' Restoring after the rebuild puts the saved block state back on the new network.
		state.Restore(Me)

		' The base handler is called only after the network and formats are final, so it sees the
		' rebuilt block.
		MyBase.OnPropertyChanged(prop, oldValue, newValue)
	End Sub
End Class
End Namespace
