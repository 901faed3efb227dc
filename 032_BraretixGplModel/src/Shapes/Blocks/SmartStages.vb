' Builds a composite block that turns one numeric input into two, three or four stage outputs by
' generating its whole internal block graph in code, and regenerates that graph when
' NumberOfStages changes. Both constructors and OnPropertyChanged go through CreateBlocks.
' CreateBlocks keeps the five exported inputs, clears the child shapes, output ports and timer
' links, then runs the builder for the stage count. Each builder wires a divide-and-compare ladder
' that sets the Select of each stage switch. It also builds two nested composites whose
' percentages are compared to feed the On input of every switch. The three internal timers of each
' build share the TimerPeriodIndex resource value through linked properties.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Attributes
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Ports
Imports System.Drawing
Imports System
Imports System.ComponentModel

Namespace Shapes.Blocks

   ''' <summary>
   ''' Represents the smart stages.
   ''' </summary>
   '''
   <Serializable()> _
   <ContextualHelp(ContextualHelpIDs.SmartStages)> _
   Public Class SmartStages
      Inherits CompositeBlock
      Implements ISelfResourceManageable

      ' Prevents resource allocation and deassignment when the block creates or changes its internal structure (example: NumberOfStages property change)
      <NonSerialized()> _
      Private m_ResourceManagementEnabled As Boolean

      ''' <summary>
      ''' Browsable(False) hides this from the property grid. It returns the TimerPeriodIndex entry
      ''' registered in CreateProperties, converted implicitly to LimitedResourceProperty, so the
      ''' string here and the one there must stay identical. Every builder links the IndexProperty
      ''' of each of its three InternalTimer children to this property, so the nested timers follow
      ''' the one resource value held by this block. CreateBlocks clears those links before each
      ''' rebuild.
      ''' </summary>
      <ComponentModel.Browsable(False)>
      Public ReadOnly Property TimerPeriodIndexProperty As LimitedResourceProperty
         Get
            Return Properties("TimerPeriodIndex")
         End Get
      End Property

      ''' <summary>
      ''' The programmatic name is the same text for every stage count; regenerating the internal
      ''' graph does not change it.
      ''' </summary>
      Public Overrides ReadOnly Property ProgrammaticName As String
         Get
            Return "Smart Stages"
         End Get
      End Property

      ''' <summary>
      ''' The picture comes from the shared block image lookup under one fixed key, so the icon
      ''' stays the same for two, three or four stages even though the number of output ports
      ''' changes.
      ''' </summary>
      Protected Overrides Function InternalGetImage() As System.Drawing.Image
         Return Shape.GetBlockImage("SmartStages")
      End Function

      ''' <summary>
      ''' The Hvac category is reported for every stage count.
      ''' </summary>
      Public Overrides ReadOnly Property Category As BlockCategory
         Get
            Return BlockCategory.Hvac
         End Get
      End Property

      ''' <summary>
      ''' Private typed accessor to the stored stage count. CreateBlocks writes through it to force
      ''' the fallback value 2 without passing the public setter's range check. OnPropertyChanged
      ''' compares the changed property against it by reference to decide whether the graph must be
      ''' rebuilt.
      ''' </summary>
      <ComponentModel.Browsable(False)>
      Private ReadOnly Property NumberOfStagesProperty As IntegerProperty
         Get
            Return Me.Properties("NumberOfStages")
         End Get
      End Property

      ''' <summary>
      ''' Public stage count shown in the property grid. Only 2, 3 and 4 pass the setter, and each
      ''' value selects exactly one of the three CreateBlocksFor builders in CreateBlocks.
      ''' DefaultValue(2) agrees with the 2 given when the property is created in CreateProperties,
      ''' so a new block starts with Output1 and Output2 only.
      ''' </summary>
      <DCDescription("General_NumberOfStages_DescriptionAttribute")> _
      <DCCategory("General_CategoryAttribute_Design")> _
      <System.ComponentModel.DefaultValue(2)> _
      Public Property NumberOfStages As Integer
         Get
            ' CInt turns the stored object back into an Integer. CreateBlocks reads this getter
            ' first on every rebuild, including during both constructors.
            Return CInt(NumberOfStagesProperty.Value)
         End Get
         Set(ByVal value As Integer)
            ' Both bounds are checked; Or evaluates both sides, which does no harm here. A value
            ' of 1 or 5 throws ArgumentException with a localized message before the stored value
            ' is touched, so the internal graph, its outputs and its timer resources stay as they
            ' were.
            If value < 2 Or value > 4 Then
               Throw New System.ArgumentException(My.Resources.Model_Strings.SmartStages_NumberOfStages_NumberOfStages_NumberAccepted)
            End If

            ' The setter only stores the value. The rebuild for the new count happens in
            ' OnPropertyChanged, which deassigns resources, calls CreateBlocks and reassigns
            ' resources when it is told that this property changed.
            NumberOfStagesProperty.Value = value
         End Set
      End Property

      ''' <summary>
      ''' Private implementation of ISelfResourceManageable.ResourceManagementEnabled, reachable
      ''' only through an interface cast, the same way each builder switches the flag off on its
      ''' InternalTimer children. The backing field is NonSerialized, so both constructors set it to
      ''' True themselves instead of relying on stored data.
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
      ''' Turns resource management on, builds the graph for the stored stage count, then marks
      ''' every output port with a BooleanFormat. The format loop must run after CreateBlocks,
      ''' because CreateBlocks clears the output ports and the chosen builder creates Output1 to
      ''' OutputN anew.
      ''' </summary>
      Public Sub New()
         m_ResourceManagementEnabled = True
         CreateBlocks()

         ' The loop covers however many outputs the builder created: two, three or four.
         For Each port As IOutputPort In Me.OutputPorts
            port.Format = New BooleanFormat()
         Next
      End Sub

      ''' <summary>
      ''' Deserialization constructor. The base constructor restores the serialized state, which
      ''' cannot include m_ResourceManagementEnabled because that field is NonSerialized, so the
      ''' flag is set to True here before anything else.
      ''' </summary>
      Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)

         m_ResourceManagementEnabled = True
         ' CreateBlocks reads the NumberOfStages restored by the base constructor, so a
         ' deserialized four-stage block regenerates Output1 to Output4 and its Stage4 row. A
         ' stored count below 2 only makes CreateBlocks write 2 and return.
         CreateBlocks()
      End Sub

      ''' <summary>
      ''' Registers the two named properties that NumberOfStagesProperty and
      ''' TimerPeriodIndexProperty look up by string; the strings here must stay in step with those
      ''' accessors. The stage count starts at 2, matching the DefaultValue attribute on
      ''' NumberOfStages.
      ''' </summary>
      Protected Overrides Sub CreateProperties()
         Properties.Add(New IntegerProperty("NumberOfStages", 2, 2))
         ' The timer index property is typed with InternalTimerResource. Each builder later links
         ' the IndexProperty of its three InternalTimer children to this single property.
         Properties.Add(New LimitedResourceProperty("TimerPeriodIndex", GetType(Model.Configuration.InternalTimerResource)))
      End Sub

      ''' <summary>
      ''' Central rebuild step shared by both constructors and OnPropertyChanged. It makes sure the
      ''' five exported inputs exist, empties the child shapes, the exported outputs and the
      ''' timer-index links, then builds the graph for the current NumberOfStages. OnPropertyChanged
      ''' deassigns resources before calling it and assigns them after, because the rebuild throws
      ''' away the old timers and creates three new ones.
      ''' </summary>
      Private Sub CreateBlocks()

         ' Guards a stored count below 2, such as 0. The value is replaced by 2 directly through
         ' the property, bypassing the setter's check. Nothing is cleared or built in this call,
         ' so any children already present stay in place.
         If NumberOfStages < 2 Then
            Me.NumberOfStagesProperty.Value = 2
            Return
         End If

         ' The five exported inputs are created only when no Input port exists, which happens once
         ' per instance. Later rebuilds keep them because only Shapes and OutputPorts are cleared
         ' below. Every builder links from the ports named Input, MinOn, MinOff, Period and
         ' Enable, so these names must match the strings used there.
         If Me.InputPorts("Input") Is Nothing Then
            CreateExportedInput("Input", PortType.Numeric, New Point(24, 212), True)
            CreateExportedInput("MinOn", PortType.Numeric, New Point(24, 336), True)
            CreateExportedInput("MinOff", PortType.Numeric, New Point(24, 420), True)
            CreateExportedInput("Period", PortType.Numeric, New Point(48, 924), True)
            CreateExportedInput("Enable", PortType.Numeric, New Point(48, 756), True)
         End If

         ' Clearing comes after the inputs are ensured and before the builder runs. Every builder
         ' declares fresh child blocks and exported outputs with the same names, so the old ones
         ' must be gone first. A change from 4 to 2 stages, for example, removes Output3, Output4
         ' and the Stage3 and Stage4 rows here, and the two-stage builder never recreates them.
         Me.Shapes.Clear()
         Me.OutputPorts.Clear()
         ' Each build links three InternalTimer index properties to TimerPeriodIndex: TimerPeriod,
         ' noname46 and OFF1_Timer. Clearing first keeps timers from the previous build out of
         ' that set, so after any rebuild exactly the three new timers follow the resource value.
         Me.TimerPeriodIndexProperty.ClearLinkedProperties()

         ' Dispatches on the stored count. There is no Case Else, so a value outside 2 to 4 that
         ' reached the property without the setter leaves the block with no children and no
         ' outputs after the clearing above.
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
      ''' Builds the two-stage graph. The gated input is divided by 50, and the quotient is compared
      ''' with 1 and 2 to drive the Select of the Stage1 and Stage2 switches. A nested composite
      ''' turns the same gated input into a percentage within its 50-wide band and compares it with
      ''' a second composite's clamped timer percentage; that comparison feeds the On input of both
      ''' switches. The other two builders repeat this structure with a different divisor and more
      ''' comparison rows.
      ''' </summary>
      Private Sub CreateBlocksFor2Stages()
         'Define the size of the smart stage page
         PageSize = New System.Drawing.Size(1181, 1575)

         'Instantiate block
         Dim TimerPeriod As New InternalTimer()
         ' The child timer must not allocate or release a timer resource of its own. The cast
         ' reaches the private interface member, and the link on the next line makes its index
         ' follow the parent's TimerPeriodIndex instead. The same two steps are repeated for
         ' noname46 and OFF1_Timer.
         DirectCast(TimerPeriod, ISelfResourceManageable).ResourceManagementEnabled = False
         TimerPeriodIndexProperty.AddLinkedProperty(TimerPeriod.IndexProperty)
         ' Constant compared by Equal with TimerPeriod's output. No SingleValue is assigned to it
         ' below, so it keeps the InternalConstantNumeric starting value.
         Dim noname9 As New InternalConstantNumeric()
         ' Conditional block whose Enabled input comes from the Or chain built below. Its exported
         ' Period input feeds the noname46 timer placed inside it.
         Dim noname26_Stage1PeriodTimer As New SimpleConditionalBlock()
         ' Nested composite that outputs PeriodPercent from its Period, MinOnTime and MinOffTime
         ' inputs. Its children are built in the OFF phase section further down.
         Dim noname26 As New SimpleCompositeBlock()
         ' Equal test between TimerPeriod's output and noname9, one of the three terms of the
         ' Enabled Or chain.
         Dim noname140_PeriodPercent As New Equal()
         ' Divides the gated input by noname16_100, which is set to 50 in this builder. Its
         ' quotient is the value every stage comparison tests.
         Dim noname24 As New Divide()
         Dim noname16_100 As New InternalConstantNumeric()
         Dim noname38_17 As New [Or]()
         Dim noname17 As New [Or]()
         ' GreaterThan between TimerPeriod's output on Input1 and the external Period on Input2,
         ' another term of the Enabled Or chain.
         Dim noname28_Stage1MinOnTime As New GreaterThan()
         ' Equal between the gated input and noname20_100, the third term of the Or chain.
         Dim noname29_Stage1MinOffTime As New Equal()
         Dim noname20_100 As New InternalConstantNumeric()
         ' Nested composite that turns the gated input into OutPercent. Its Modulus, Multiply and
         ' Divide children are built in the Stage2 section at the end.
         Dim noname25 As New SimpleCompositeBlock()
         Dim noname14ConstantZero As New InternalConstantNumeric()
         Dim noname35_Stage1 As New Switch()
         Dim noname13ConstantZero As New InternalConstantNumeric()
         ' LessThan of the quotient against 1; its result is the Stage1 Select.
         Dim noname1_Stage2_Is_TimedOut As New LessThan()
         Dim noname143_0 As New InternalConstantNumeric()
         Dim noname12_Stage2 As New Switch()
         ' GreaterOrEqual of the quotient against 1, the lower half of the Stage2 band test.
         Dim noname18_100 As New GreaterOrEqual()
         Dim noname148_Stage2Percent As New LessThan()
         Dim noname22_100 As New InternalConstantNumeric()
         Dim noname33 As New [And]()
         ' GreaterOrEqual of the quotient against 2; its result is the Stage2 Off value.
         Dim noname23_100 As New GreaterOrEqual()
         Dim noname134_100 As New InternalConstantNumeric()
         Dim noname31_Stage1MinOff As New Switch()
         Dim noname146_120 As New InternalConstantNumeric()
         Dim noname30_Stage1MinOn As New Switch()
         Dim noname36_Stage1OffTimer As New InternalConstantNumeric()
         ' LessThan of PeriodPercent against OutPercent; its output is the On input shared by all
         ' the stage switches.
         Dim noname27_Stage1Is_TimedOut As New LessThan()
         ' Input gate. Enable selects between the external Input and noname17ConstantZero, and
         ' everything downstream reads this switch's output rather than Input directly.
         Dim noname34_Stage1 As New Switch()
         Dim noname17ConstantZero As New InternalConstantNumeric()

         'Create outputs
         CreateExportedOutput("Output1", PortType.Numeric, New Point(1104, 264))
         ' The two-stage graph has only Output1 and Output2. The three- and four-stage builders
         ' add Output3 and Output4, each with its own switch.
         CreateExportedOutput("Output2", PortType.Numeric, New Point(1116, 420))
         ' The exported ports on the nested blocks must exist before the links below, because
         ' those links reach them by these names: Period, MinOnTime, MinOffTime, PeriodPercent,
         ' Input and OutPercent. They are used both from this page and from inside the nested
         ' blocks.
         noname26_Stage1PeriodTimer.CreateExportedInput("Period", PortType.Numeric, New Point(132, 192))
         noname26.CreateExportedInput("Period", PortType.Numeric, New Point(24, 492))
         noname26.CreateExportedInput("MinOnTime", PortType.Numeric, New Point(24, 540))
         noname26.CreateExportedInput("MinOffTime", PortType.Numeric, New Point(24, 420))
         noname26.CreateExportedOutput("PeriodPercent", PortType.Numeric, New Point(1032, 312))
         noname25.CreateExportedInput("Input", PortType.Numeric, New Point(84, 264))
         noname25.CreateExportedOutput("OutPercent", PortType.Numeric, New Point(708, 264))

         ' Create the links
         CreateLink(TimerPeriod.OutputPorts("Output"), noname140_PeriodPercent.InputPorts("Input1"))
         ' TimerPeriod's output is tested twice for the conditional block's Enabled signal. One
         ' test checks it for equality with noname9. The other checks whether it is greater than
         ' the external Period, which is linked to Input2 of noname28 further down.
         CreateLink(TimerPeriod.OutputPorts("Output"), noname28_Stage1MinOnTime.InputPorts("Input1"))
         CreateLink(noname9.OutputPorts("Output"), noname140_PeriodPercent.InputPorts("Input2"))
         ' noname27 compares PeriodPercent on Input1 with OutPercent on Input2, which is linked
         ' below. Its result is the On input of every stage switch in this build.
         CreateLink(noname26.OutputPorts("PeriodPercent"), noname27_Stage1Is_TimedOut.InputPorts("Input1"))
         CreateLink(noname140_PeriodPercent.OutputPorts("Output"), noname17.InputPorts("Input2"))
         ' The quotient from noname24 fans out to four comparisons. With Input 75 and divisor 50
         ' the quotient is 1.5. Below 1 is false, at least 1 is true, below 2 is true and at least
         ' 2 is false.
         CreateLink(noname24.OutputPorts("Output"), noname1_Stage2_Is_TimedOut.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname18_100.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname148_Stage2Percent.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname23_100.InputPorts("Input1"))
         CreateLink(noname16_100.OutputPorts("Output"), noname24.InputPorts("Input2"))
         ' Or chain for Enabled. noname38_17 combines "TimerPeriod greater than Period" with
         ' "gated input equal to noname20_100", and noname17 adds "TimerPeriod equal to noname9".
         ' Any one of the three comparisons being true makes the signal reaching Enabled true.
         CreateLink(noname38_17.OutputPorts("Output"), noname17.InputPorts("Input1"))
         CreateLink(noname17.OutputPorts("Output"), noname26_Stage1PeriodTimer.InputPorts("Enabled"))
         CreateLink(noname28_Stage1MinOnTime.OutputPorts("Output"), noname38_17.InputPorts("Input1"))
         ' The Equal test's Input1 is the gated input, linked later from noname34's output, and
         ' its Input2 is noname20_100.
         CreateLink(noname29_Stage1MinOffTime.OutputPorts("Output"), noname38_17.InputPorts("Input2"))
         CreateLink(noname20_100.OutputPorts("Output"), noname29_Stage1MinOffTime.InputPorts("Input2"))
         CreateLink(noname25.OutputPorts("OutPercent"), noname27_Stage1Is_TimedOut.InputPorts("Input2"))
         CreateLink(noname14ConstantZero.OutputPorts("Output"), noname1_Stage2_Is_TimedOut.InputPorts("Input2"))
         CreateLink(noname35_Stage1.OutputPorts("Output"), Me.OutputPorts("Output1"))
         CreateLink(noname13ConstantZero.OutputPorts("Output"), noname35_Stage1.InputPorts("Off"))
         ' The Stage1 Select is "quotient < 1", because noname14ConstantZero is given SingleValue
         ' 1 below. Input 30 gives 0.6, so the test is true; Input 75 gives 1.5, so it is false.
         ' The switch's Off input is noname13ConstantZero, which is also set to 1.
         CreateLink(noname1_Stage2_Is_TimedOut.OutputPorts("Output"), noname35_Stage1.InputPorts("Select"))
         CreateLink(noname143_0.OutputPorts("Output"), noname18_100.InputPorts("Input2"))
         CreateLink(noname12_Stage2.OutputPorts("Output"), Me.OutputPorts("Output2"))
         CreateLink(noname18_100.OutputPorts("Output"), noname33.InputPorts("Input1"))
         ' noname33 combines "quotient >= 1" (noname143_0 = 1) with "quotient < 2" (noname22_100 =
         ' 2), so the Stage2 Select is true for quotients in [1, 2). Input 75 gives 1.5 and is
         ' inside that band; Input 100 gives exactly 2 and is not.
         CreateLink(noname148_Stage2Percent.OutputPorts("Output"), noname33.InputPorts("Input2"))
         CreateLink(noname22_100.OutputPorts("Output"), noname148_Stage2Percent.InputPorts("Input2"))
         CreateLink(noname33.OutputPorts("Output"), noname12_Stage2.InputPorts("Select"))
         ' The Stage2 Off input is not a constant but the comparison "quotient >= 2" against
         ' noname134_100 = 2. Input 100 makes it true and Input 75 makes it false.
         CreateLink(noname23_100.OutputPorts("Output"), noname12_Stage2.InputPorts("Off"))
         CreateLink(noname134_100.OutputPorts("Output"), noname23_100.InputPorts("Input2"))
         ' The two minimum-time switches choose, by Enable, between the external MinOff and MinOn
         ' values on their On inputs, linked at the end, and the constants noname146_120 and
         ' noname36_Stage1OffTimer on their Off inputs. Neither constant gets a SingleValue below.
         CreateLink(noname31_Stage1MinOff.OutputPorts("Output"), noname26.InputPorts("MinOffTime"))
         CreateLink(noname146_120.OutputPorts("Output"), noname31_Stage1MinOff.InputPorts("Off"))
         CreateLink(noname30_Stage1MinOn.OutputPorts("Output"), noname26.InputPorts("MinOnTime"))
         CreateLink(noname36_Stage1OffTimer.OutputPorts("Output"), noname30_Stage1MinOn.InputPorts("Off"))
         ' The single comparison result from noname27 goes to the On input of both stage switches.
         ' Each switch's own Select then decides whether that shared result or the switch's Off
         ' value reaches its output.
         CreateLink(noname27_Stage1Is_TimedOut.OutputPorts("Output"), noname12_Stage2.InputPorts("On"))
         CreateLink(noname27_Stage1Is_TimedOut.OutputPorts("Output"), noname35_Stage1.InputPorts("On"))
         CreateLink(noname17ConstantZero.OutputPorts("Output"), noname34_Stage1.InputPorts("Off"))
         ' The gated input has three readers: the divider that forms the stage quotient, the Equal
         ' test in the Enabled chain and the OutPercent composite.
         CreateLink(noname34_Stage1.OutputPorts("Output"), noname24.InputPorts("Input1"))
         CreateLink(noname34_Stage1.OutputPorts("Output"), noname29_Stage1MinOffTime.InputPorts("Input1"))
         CreateLink(noname34_Stage1.OutputPorts("Output"), noname25.InputPorts("Input"))
         ' External ports are linked last. They exist for every stage count because CreateBlocks
         ' creates them before calling the builder and never clears them.
         CreateLink(InputPorts("MinOn"), noname30_Stage1MinOn.InputPorts("On"))
         CreateLink(InputPorts("MinOff"), noname31_Stage1MinOff.InputPorts("On"))
         CreateLink(InputPorts("Period"), noname26_Stage1PeriodTimer.InputPorts("Period"))
         CreateLink(InputPorts("Period"), noname26.InputPorts("Period"))
         ' Period reaches three places: the conditional block, the PeriodPercent composite and the
         ' greater-than test on TimerPeriod's output.
         CreateLink(InputPorts("Period"), noname28_Stage1MinOnTime.InputPorts("Input2"))
         ' Enable is the Select of three switches: the input gate and the MinOn and MinOff
         ' switches. One signal therefore swaps the input and both minimum times at once.
         CreateLink(InputPorts("Enable"), noname31_Stage1MinOff.InputPorts("Select"))
         CreateLink(InputPorts("Enable"), noname30_Stage1MinOn.InputPorts("Select"))
         CreateLink(InputPorts("Enable"), noname34_Stage1.InputPorts("Select"))
         CreateLink(InputPorts("Input"), noname34_Stage1.InputPorts("On"))

         ' Place the blocks on the page
         '========================The instanciated blocks==================

         'Defining the size of the Timer Period block
         TimerPeriod.Bounds = New System.Drawing.Rectangle(60, 1164, 96, 48)
         ' From here to the Shapes.Add calls, the code sets only page placement, the page size of
         ' nested blocks and the SingleValue of constants. Of these, only the SingleValue lines
         ' change what the graph computes.
         noname9.Bounds = New System.Drawing.Rectangle(84, 1248, 48, 12)
         ' Each nested block gets its own 1100 by 850 page, separate from this block's 1181 by
         ' 1575 page set at the start.
         noname26_Stage1PeriodTimer.PageSize = New System.Drawing.Size(1100, 850)
         noname26_Stage1PeriodTimer.Bounds = New System.Drawing.Rectangle(600, 1212, 96, 60)
         noname26.PageSize = New System.Drawing.Size(1100, 850)
         noname26.Bounds = New System.Drawing.Rectangle(264, 672, 180, 72)
         noname140_PeriodPercent.Bounds = New System.Drawing.Rectangle(204, 1176, 96, 60)
         noname24.Bounds = New System.Drawing.Rectangle(276, 264, 96, 60)
         ' The stage divisor. Across the three builders it is 50, 33.33 and 25, which is 100
         ' divided by the stage count, with the three-stage value rounded. An input of 100 gives a
         ' quotient of 2 here, about 3.0003 with 33.33 and exactly 4 with 25.
         noname16_100.SingleValue = 50
         noname16_100.Bounds = New System.Drawing.Rectangle(60, 300, 48, 12)
         noname38_17.Bounds = New System.Drawing.Rectangle(348, 1008, 96, 60)
         noname17.Bounds = New System.Drawing.Rectangle(468, 1080, 96, 60)
         noname28_Stage1MinOnTime.Bounds = New System.Drawing.Rectangle(204, 996, 96, 60)
         noname29_Stage1MinOffTime.Bounds = New System.Drawing.Rectangle(192, 1080, 96, 60)
         noname20_100.Bounds = New System.Drawing.Rectangle(84, 1104, 48, 12)
         noname25.PageSize = New System.Drawing.Size(1100, 850)
         noname25.Bounds = New System.Drawing.Rectangle(264, 816, 180, 48)
         ' The constants whose names contain ConstantZero hold 1 after this assignment.
         ' noname14ConstantZero is the threshold of the "quotient < 1" test, and
         ' noname13ConstantZero is the Stage1 Off value.
         noname14ConstantZero.SingleValue = 1
         noname14ConstantZero.Bounds = New System.Drawing.Rectangle(468, 300, 48, 12)
         noname35_Stage1.Bounds = New System.Drawing.Rectangle(960, 240, 96, 72)
         noname13ConstantZero.SingleValue = 1
         noname13ConstantZero.Bounds = New System.Drawing.Rectangle(840, 276, 48, 12)
         noname1_Stage2_Is_TimedOut.Bounds = New System.Drawing.Rectangle(552, 264, 120, 60)
         ' noname143_0 is set to 1, the lower bound of the Stage2 band.
         noname143_0.SingleValue = 1
         noname143_0.Bounds = New System.Drawing.Rectangle(468, 396, 48, 12)
         noname12_Stage2.Bounds = New System.Drawing.Rectangle(960, 396, 96, 72)
         noname18_100.Bounds = New System.Drawing.Rectangle(552, 360, 120, 60)
         noname148_Stage2Percent.Bounds = New System.Drawing.Rectangle(552, 432, 120, 60)
         ' noname22_100 and noname134_100 are both 2. The first is the upper bound of the Stage2
         ' band and the second is the threshold of the Stage2 Off comparison.
         noname22_100.SingleValue = 2
         noname22_100.Bounds = New System.Drawing.Rectangle(468, 468, 48, 12)
         noname33.Bounds = New System.Drawing.Rectangle(768, 420, 96, 60)
         noname23_100.Bounds = New System.Drawing.Rectangle(792, 336, 120, 60)
         noname134_100.SingleValue = 2
         noname134_100.Bounds = New System.Drawing.Rectangle(720, 372, 48, 12)
         noname31_Stage1MinOff.Bounds = New System.Drawing.Rectangle(96, 768, 96, 72)
         ' noname146_120, noname36_Stage1OffTimer, noname17ConstantZero, noname9 and noname20_100
         ' get bounds but no SingleValue. The values they feed are the InternalConstantNumeric
         ' starting value.
         noname146_120.Bounds = New System.Drawing.Rectangle(24, 804, 48, 12)
         noname30_Stage1MinOn.Bounds = New System.Drawing.Rectangle(96, 684, 96, 72)
         noname36_Stage1OffTimer.Bounds = New System.Drawing.Rectangle(24, 720, 48, 12)
         noname27_Stage1Is_TimedOut.Bounds = New System.Drawing.Rectangle(540, 732, 96, 60)
         noname34_Stage1.Bounds = New System.Drawing.Rectangle(148, 196, 96, 72)
         noname17ConstantZero.Bounds = New System.Drawing.Rectangle(24, 236, 48, 12)

         ' Add the blocks to the shapes collection
         Me.Shapes.Add(TimerPeriod)
         ' Adding the children to Me.Shapes puts them on this block's page. The contents of
         ' noname26_Stage1PeriodTimer, noname26 and noname25 are added to their own Shapes
         ' collections in the sections below.
         Me.Shapes.Add(noname9)
         Me.Shapes.Add(noname26_Stage1PeriodTimer)
         Me.Shapes.Add(noname26)
         Me.Shapes.Add(noname140_PeriodPercent)
         Me.Shapes.Add(noname24)
         Me.Shapes.Add(noname16_100)
         Me.Shapes.Add(noname38_17)
         Me.Shapes.Add(noname17)
         Me.Shapes.Add(noname28_Stage1MinOnTime)
         Me.Shapes.Add(noname29_Stage1MinOffTime)
         Me.Shapes.Add(noname20_100)
         Me.Shapes.Add(noname25)
         Me.Shapes.Add(noname14ConstantZero)
         Me.Shapes.Add(noname35_Stage1)
         Me.Shapes.Add(noname13ConstantZero)
         Me.Shapes.Add(noname1_Stage2_Is_TimedOut)
         Me.Shapes.Add(noname143_0)
         Me.Shapes.Add(noname12_Stage2)
         Me.Shapes.Add(noname18_100)
         Me.Shapes.Add(noname148_Stage2Percent)
         Me.Shapes.Add(noname22_100)
         Me.Shapes.Add(noname33)
         Me.Shapes.Add(noname23_100)
         Me.Shapes.Add(noname134_100)
         Me.Shapes.Add(noname31_Stage1MinOff)
         Me.Shapes.Add(noname146_120)
         Me.Shapes.Add(noname30_Stage1MinOn)
         Me.Shapes.Add(noname36_Stage1OffTimer)
         Me.Shapes.Add(noname27_Stage1Is_TimedOut)
         Me.Shapes.Add(noname34_Stage1)
         Me.Shapes.Add(noname17ConstantZero)

         '==============================================================


         'ADJUST the cycle period =====================================

         Dim noname46 As New InternalTimer()
         ' Second timer, placed inside the conditional block rather than on this page. Like
         ' TimerPeriod, it gives up its own resource handling and follows TimerPeriodIndex.
         DirectCast(noname46, ISelfResourceManageable).ResourceManagementEnabled = False
         TimerPeriodIndexProperty.AddLinkedProperty(noname46.IndexProperty)

         'link the blocks
         CreateLink(noname26_Stage1PeriodTimer.InputPorts("Period"), noname46.InputPorts("Input"))
         ' The link just above uses the conditional block's own exported Period input as a source.
         ' The external Period, linked to that port on this page, therefore reaches noname46's
         ' Input.
         noname46.Bounds = New System.Drawing.Rectangle(312, 192, 96, 48)

         'Add the blocks to the shapes collection
         noname26_Stage1PeriodTimer.Shapes.Add(noname46)

         '=============================================================

         'ADJUST the OFF phase (MinOnTime and MinOffTime)
         Dim OFF1_Timer As New InternalTimer()
         ' Third timer, inside the PeriodPercent composite. Its output is the value fed to the
         ' Linear block, and it also follows TimerPeriodIndex.
         DirectCast(OFF1_Timer, ISelfResourceManageable).ResourceManagementEnabled = False
         TimerPeriodIndexProperty.AddLinkedProperty(OFF1_Timer.IndexProperty)
         ' The Linear block gets X1 = Period, X2 = noname64_100, Y1 = noname63_0 and Y2 =
         ' noname87_100. Of these, only Y2 receives a SingleValue below.
         Dim noname33_Stage1OffTimer As New Linear()
         Dim noname87_100 As New InternalConstantNumeric()
         ' Final clamp of the composite. Its Input is the Linear result, its Low comes from the
         ' MinOnTime path and its High from the MinOffTime path. Its output is wired straight to
         ' the exported PeriodPercent.
         Dim noname38_50 As New Limit()
         Dim noname60_Stage1MinOn_divide_By_period As New Divide()
         Dim noname59_Stage1MinOff_divide_By_period As New Divide()
         Dim noname63_0 As New InternalConstantNumeric()
         Dim noname64_100 As New InternalConstantNumeric()
         Dim noname65_Stay_MinOn_by_periodPercent As New Multiply()
         Dim noname12_SubPercent As New Subtract()
         Dim noname13_100 As New InternalConstantNumeric()
         Dim noname17_100 As New InternalConstantNumeric()
         Dim noname66_Stay_MinOn As New Multiply()
         Dim noname8_0 As New InternalConstantNumeric()
         Dim noname58_Stay_Off As New Limit()
         Dim noname34_0 As New InternalConstantNumeric()
         Dim noname14_100 As New InternalConstantNumeric()
         Dim noname24_Null As New Limit()
         Dim noname18_0 As New InternalConstantNumeric()
         Dim noname39_0 As New InternalConstantNumeric()

         'Creating the Links between  blocks
         CreateLink(OFF1_Timer.OutputPorts("Output"), noname33_Stage1OffTimer.InputPorts("Input"))
         CreateLink(noname33_Stage1OffTimer.OutputPorts("Output"), noname38_50.InputPorts("Input"))
         CreateLink(noname87_100.OutputPorts("Output"), noname33_Stage1OffTimer.InputPorts("Y2"))
         ' Linking an inner output to the composite's own exported output is how a result leaves a
         ' nested block; noname25 uses the same pattern for OutPercent.
         CreateLink(noname38_50.OutputPorts("Output"), noname26.OutputPorts("PeriodPercent"))
         ' noname60 receives MinOffTime as Input1 and noname59 receives MinOnTime; both take
         ' Period as Input2, and those links are at the end of this group. The noname60 chain
         ' leads to the High bound and the noname59 chain to the Low bound.
         CreateLink(noname60_Stage1MinOn_divide_By_period.OutputPorts("Output"), noname66_Stay_MinOn.InputPorts("Input1"))
         CreateLink(noname59_Stage1MinOff_divide_By_period.OutputPorts("Output"), noname65_Stay_MinOn_by_periodPercent.InputPorts("Input1"))
         ' noname63_0 (Y1) and noname64_100 (X2) feed the Linear block with the
         ' InternalConstantNumeric starting value, since neither receives a SingleValue.
         CreateLink(noname63_0.OutputPorts("Output"), noname33_Stage1OffTimer.InputPorts("Y1"))
         CreateLink(noname64_100.OutputPorts("Output"), noname33_Stage1OffTimer.InputPorts("X2"))
         CreateLink(noname65_Stay_MinOn_by_periodPercent.OutputPorts("Output"), noname58_Stay_Off.InputPorts("Input"))
         ' High bound = noname13_100 (100) minus the clamped MinOffTime percent from
         ' noname24_Null. Example: Period 600 and MinOffTime 60 give 60 / 600 times 100 = 10, so
         ' High is 90.
         CreateLink(noname12_SubPercent.OutputPorts("Output"), noname38_50.InputPorts("High"))
         CreateLink(noname13_100.OutputPorts("Output"), noname12_SubPercent.InputPorts("Input1"))
         ' noname17_100 = 100 turns the MinOnTime / Period ratio into a percent before the
         ' noname58 clamp.
         CreateLink(noname17_100.OutputPorts("Output"), noname65_Stay_MinOn_by_periodPercent.InputPorts("Input2"))
         CreateLink(noname66_Stay_MinOn.OutputPorts("Output"), noname24_Null.InputPorts("Input"))
         CreateLink(noname8_0.OutputPorts("Output"), noname66_Stay_MinOn.InputPorts("Input2"))
         ' Low bound = the clamped MinOnTime percent from noname58_Stay_Off. Example: Period 600
         ' and MinOnTime 120 give 20. Together with MinOffTime 60, PeriodPercent then stays
         ' between 20 and 90 whatever the Linear value.
         CreateLink(noname58_Stay_Off.OutputPorts("Output"), noname38_50.InputPorts("Low"))
         ' noname58 is bounded above by noname34_0 (100) and below by noname14_100, which has no
         ' SingleValue. noname24_Null likewise has High noname39_0 (100) and Low noname18_0, also
         ' without a SingleValue.
         CreateLink(noname34_0.OutputPorts("Output"), noname58_Stay_Off.InputPorts("High"))
         CreateLink(noname14_100.OutputPorts("Output"), noname58_Stay_Off.InputPorts("Low"))
         ' The clamped MinOffTime percent from noname24_Null is the value subtracted from 100.
         CreateLink(noname24_Null.OutputPorts("Output"), noname12_SubPercent.InputPorts("Input2"))
         CreateLink(noname39_0.OutputPorts("Output"), noname24_Null.InputPorts("High"))
         CreateLink(noname18_0.OutputPorts("Output"), noname24_Null.InputPorts("Low"))
         ' The composite's exported Period is a source for both divisions and for Linear X1, so
         ' both bounds and the Linear mapping scale with the external Period.
         CreateLink(noname26.InputPorts("Period"), noname60_Stage1MinOn_divide_By_period.InputPorts("Input2"))
         CreateLink(noname26.InputPorts("Period"), noname59_Stage1MinOff_divide_By_period.InputPorts("Input2"))
         CreateLink(noname26.InputPorts("Period"), noname33_Stage1OffTimer.InputPorts("X1"))
         ' MinOnTime goes to noname59 and MinOffTime to noname60. Swapping these two links would
         ' exchange which minimum time sets the Low bound and which sets the High bound.
         CreateLink(noname26.InputPorts("MinOnTime"), noname59_Stage1MinOff_divide_By_period.InputPorts("Input1"))
         CreateLink(noname26.InputPorts("MinOffTime"), noname60_Stage1MinOn_divide_By_period.InputPorts("Input1"))

         'Placing Bounds on the blocks
         OFF1_Timer.Bounds = New System.Drawing.Rectangle(24, 192, 96, 48)
         noname33_Stage1OffTimer.Bounds = New System.Drawing.Rectangle(288, 192, 96, 96)
         ' Y2 = 100 sets the top of the Linear output scale. The other three Linear inputs come
         ' from Period and from constants without a SingleValue.
         noname87_100.SingleValue = 100
         noname87_100.Bounds = New System.Drawing.Rectangle(192, 264, 48, 12)
         noname38_50.Bounds = New System.Drawing.Rectangle(888, 288, 96, 72)
         noname60_Stage1MinOn_divide_By_period.Bounds = New System.Drawing.Rectangle(288, 396, 96, 60)
         noname59_Stage1MinOff_divide_By_period.Bounds = New System.Drawing.Rectangle(288, 516, 96, 60)
         noname63_0.Bounds = New System.Drawing.Rectangle(192, 240, 48, 12)
         noname64_100.Bounds = New System.Drawing.Rectangle(192, 252, 48, 12)
         noname65_Stay_MinOn_by_periodPercent.Bounds = New System.Drawing.Rectangle(420, 516, 96, 60)
         noname12_SubPercent.Bounds = New System.Drawing.Rectangle(708, 312, 96, 60)
         noname13_100.SingleValue = 100
         noname13_100.Bounds = New System.Drawing.Rectangle(552, 336, 48, 12)
         noname17_100.SingleValue = 100
         noname17_100.Bounds = New System.Drawing.Rectangle(336, 588, 48, 12)
         noname66_Stay_MinOn.Bounds = New System.Drawing.Rectangle(420, 396, 96, 60)
         ' noname8_0, noname34_0 and noname39_0 are all set to 100. They are the multiplier that
         ' turns the MinOffTime ratio into a percent and the upper clamps of both percent paths.
         ' noname17_100 and noname13_100, also 100, are the other multiplier and the subtraction
         ' base.
         noname8_0.SingleValue = 100
         noname8_0.Bounds = New System.Drawing.Rectangle(336, 468, 48, 12)
         noname58_Stay_Off.Bounds = New System.Drawing.Rectangle(576, 504, 96, 72)
         noname34_0.SingleValue = 100
         noname34_0.Bounds = New System.Drawing.Rectangle(480, 600, 48, 12)
         noname14_100.Bounds = New System.Drawing.Rectangle(480, 588, 48, 12)
         noname24_Null.Bounds = New System.Drawing.Rectangle(576, 396, 96, 72)
         noname18_0.Bounds = New System.Drawing.Rectangle(492, 468, 48, 12)
         noname39_0.SingleValue = 100
         noname39_0.Bounds = New System.Drawing.Rectangle(492, 492, 48, 12)

         ' The OFF phase blocks go into noname26.Shapes, so they sit on that composite's page next
         ' to the exported ports created at the start of the builder.
         noname26.Shapes.Add(OFF1_Timer)
         noname26.Shapes.Add(noname33_Stage1OffTimer)
         noname26.Shapes.Add(noname87_100)
         noname26.Shapes.Add(noname38_50)
         noname26.Shapes.Add(noname60_Stage1MinOn_divide_By_period)
         noname26.Shapes.Add(noname59_Stage1MinOff_divide_By_period)
         noname26.Shapes.Add(noname63_0)
         noname26.Shapes.Add(noname64_100)
         noname26.Shapes.Add(noname65_Stay_MinOn_by_periodPercent)
         noname26.Shapes.Add(noname12_SubPercent)
         noname26.Shapes.Add(noname13_100)
         noname26.Shapes.Add(noname17_100)
         noname26.Shapes.Add(noname66_Stay_MinOn)
         noname26.Shapes.Add(noname8_0)
         noname26.Shapes.Add(noname58_Stay_Off)
         noname26.Shapes.Add(noname34_0)
         noname26.Shapes.Add(noname14_100)
         noname26.Shapes.Add(noname24_Null)
         noname26.Shapes.Add(noname18_0)
         noname26.Shapes.Add(noname39_0)
         '============================================================

         'Stage2==============================================================================================================================================
         'ADJUST the percent of Stage2 here
         Dim noname124_Stage2 As New Multiply()
         ' In this builder noname124_Stage2 is the Multiply and noname125_Stage2 is the Divide.
         ' The other two builders swap these two names but wire the same chain: Modulus, then
         ' Multiply, then Divide, then OutPercent.
         Dim noname125_Stage2 As New Divide()
         Dim noname126_100 As New InternalConstantNumeric()
         Dim noname90_100 As New InternalConstantNumeric()
         Dim noname88_100 As New InternalConstantNumeric()
         Dim noname89_Stage2Percent As New Modulus()

         'Link these blocks
         CreateLink(noname124_Stage2.OutputPorts("Output"), noname125_Stage2.InputPorts("Input1"))
         ' The Divide result leaves the composite through its exported OutPercent, the value
         ' noname27 compares with PeriodPercent.
         CreateLink(noname125_Stage2.OutputPorts("Output"), noname25.OutputPorts("OutPercent"))
         CreateLink(noname126_100.OutputPorts("Output"), noname125_Stage2.InputPorts("Input2"))
         CreateLink(noname90_100.OutputPorts("Output"), noname89_Stage2Percent.InputPorts("Input2"))
         CreateLink(noname88_100.OutputPorts("Output"), noname124_Stage2.InputPorts("Input1"))
         CreateLink(noname89_Stage2Percent.OutputPorts("Output"), noname124_Stage2.InputPorts("Input2"))
         ' OutPercent = (gated input mod 50) times 100 / 50. For Input 75: 75 mod 50 = 25, times
         ' 100 = 2500, divided by 50 = 50, halfway through the current band. Input 100 gives 0 and
         ' Input 30 gives 60.
         CreateLink(noname25.InputPorts("Input"), noname89_Stage2Percent.InputPorts("Input1"))

         'Bounds
         noname124_Stage2.Bounds = New System.Drawing.Rectangle(312, 144, 96, 60)
         noname125_Stage2.Bounds = New System.Drawing.Rectangle(516, 252, 96, 60)
         ' noname126_100 and noname90_100 hold the same 50 as the stage divisor noname16_100. The
         ' percentage therefore restarts at 0 exactly where the quotient crosses the next whole
         ' number; Input 50 gives quotient 1 and percent 0. noname88_100 = 100 scales the
         ' remainder to a percent.
         noname126_100.SingleValue = 50
         noname126_100.Bounds = New System.Drawing.Rectangle(372, 384, 48, 12)
         noname90_100.SingleValue = 50
         noname90_100.Bounds = New System.Drawing.Rectangle(84, 348, 48, 12)
         noname88_100.SingleValue = 100
         noname88_100.Bounds = New System.Drawing.Rectangle(84, 168, 48, 12)
         noname89_Stage2Percent.Bounds = New System.Drawing.Rectangle(192, 264, 96, 60)

         'Add to COMPOSITEBLOCK
         noname25.Shapes.Add(noname124_Stage2)
         noname25.Shapes.Add(noname125_Stage2)
         noname25.Shapes.Add(noname126_100)
         noname25.Shapes.Add(noname90_100)
         noname25.Shapes.Add(noname88_100)
         noname25.Shapes.Add(noname89_Stage2Percent)
         '===============================================================================================================================================

      End Sub

      ''' <summary>
      ''' Builds the three-stage graph. It is the two-stage structure with divisor 33.33, plus
      ''' Output3 with its own switch and a third comparison row for quotients from 2 to 3. The
      ''' conditional block, the PeriodPercent composite and the three shared timers are wired as in
      ''' the two-stage builder; only their page positions differ.
      ''' </summary>
      Private Sub CreateBlocksFor3Stages()

         'Define the size of the smart stage page
         PageSize = New System.Drawing.Size(1181, 1575)

         'Instantiate block
         Dim TimerPeriod As New InternalTimer()
         ' Same resource handling as every other InternalTimer in these builders: its own
         ' management is off and its index is linked to TimerPeriodIndex.
         DirectCast(TimerPeriod, ISelfResourceManageable).ResourceManagementEnabled = False
         TimerPeriodIndexProperty.AddLinkedProperty(TimerPeriod.IndexProperty)
         Dim noname9 As New InternalConstantNumeric()
         Dim noname26_Stage1PeriodTimer As New SimpleConditionalBlock()
         Dim noname26 As New SimpleCompositeBlock()
         Dim noname140_PeriodPercent As New Equal()
         Dim noname24 As New Divide()
         Dim noname16_100 As New InternalConstantNumeric()
         Dim noname38_17 As New [Or]()
         Dim noname17 As New [Or]()
         Dim noname28_Stage1MinOnTime As New GreaterThan()
         Dim noname29_Stage1MinOffTime As New Equal()
         Dim noname20_100 As New InternalConstantNumeric()
         Dim noname25 As New SimpleCompositeBlock()
         Dim noname14ConstantZero As New InternalConstantNumeric()
         Dim noname35_Stage1 As New Switch()
         Dim noname13ConstantZero As New InternalConstantNumeric()
         Dim noname1_Stage2_Is_TimedOut As New LessThan()
         Dim noname143_0 As New InternalConstantNumeric()
         Dim noname12_Stage2 As New Switch()
         Dim noname18_100 As New GreaterOrEqual()
         Dim noname148_Stage2Percent As New LessThan()
         Dim noname22_100 As New InternalConstantNumeric()
         Dim noname33 As New [And]()
         Dim noname23_100 As New GreaterOrEqual()
         Dim noname134_100 As New InternalConstantNumeric()
         Dim noname31_Stage1MinOff As New Switch()
         Dim noname146_120 As New InternalConstantNumeric()
         Dim noname30_Stage1MinOn As New Switch()
         Dim noname36_Stage1OffTimer As New InternalConstantNumeric()
         Dim noname27_Stage1Is_TimedOut As New LessThan()
         ' Stage3 row. noname10_Stage3 is the output switch. noname42 and noname41 test "quotient
         ' >= 2" and "quotient < 3", and noname43 combines them into the Select. noname11 tests
         ' "quotient >= 3" for the Off input.
         Dim noname10_Stage3 As New Switch()
         Dim noname15_Off_Stage3Percent As New InternalConstantNumeric()
         Dim noname42_Stage3 As New GreaterOrEqual()
         Dim noname41_Stage3 As New LessThan()
         Dim noname40_Stage3 As New InternalConstantNumeric()
         Dim noname43_Stage3 As New [And]()
         Dim noname11_Stage3 As New GreaterOrEqual()
         Dim noname32_Stage3 As New InternalConstantNumeric()
         Dim noname34_Stage1 As New Switch()
         Dim noname17ConstantZero As New InternalConstantNumeric()

         'Create outputs
         CreateExportedOutput("Output1", PortType.Numeric, New Point(996, 72))
         CreateExportedOutput("Output2", PortType.Numeric, New Point(1008, 228))
         ' Output3 exists only in the three- and four-stage graphs. Its switch follows the same
         ' Select, On and Off pattern as the first two.
         CreateExportedOutput("Output3", PortType.Numeric, New Point(1008, 348))
         noname26_Stage1PeriodTimer.CreateExportedInput("Period", PortType.Numeric, New Point(132, 192))
         noname26.CreateExportedInput("Period", PortType.Numeric, New Point(24, 492))
         noname26.CreateExportedInput("MinOnTime", PortType.Numeric, New Point(24, 540))
         noname26.CreateExportedInput("MinOffTime", PortType.Numeric, New Point(24, 420))
         noname26.CreateExportedOutput("PeriodPercent", PortType.Numeric, New Point(1032, 312))
         noname25.CreateExportedInput("Input", PortType.Numeric, New Point(84, 264))
         noname25.CreateExportedOutput("OutPercent", PortType.Numeric, New Point(708, 264))

         ' Create the links
         CreateLink(TimerPeriod.OutputPorts("Output"), noname140_PeriodPercent.InputPorts("Input1"))
         CreateLink(TimerPeriod.OutputPorts("Output"), noname28_Stage1MinOnTime.InputPorts("Input1"))
         CreateLink(noname9.OutputPorts("Output"), noname140_PeriodPercent.InputPorts("Input2"))
         CreateLink(noname26.OutputPorts("PeriodPercent"), noname27_Stage1Is_TimedOut.InputPorts("Input1"))
         CreateLink(noname140_PeriodPercent.OutputPorts("Output"), noname17.InputPorts("Input2"))
         CreateLink(noname24.OutputPorts("Output"), noname1_Stage2_Is_TimedOut.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname18_100.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname148_Stage2Percent.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname23_100.InputPorts("Input1"))
         ' The quotient now has seven readers: the four Stage1 and Stage2 tests plus noname11,
         ' noname42 and noname41 for Stage3.
         CreateLink(noname24.OutputPorts("Output"), noname11_Stage3.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname42_Stage3.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname41_Stage3.InputPorts("Input1"))
         CreateLink(noname16_100.OutputPorts("Output"), noname24.InputPorts("Input2"))
         CreateLink(noname38_17.OutputPorts("Output"), noname17.InputPorts("Input1"))
         CreateLink(noname17.OutputPorts("Output"), noname26_Stage1PeriodTimer.InputPorts("Enabled"))
         CreateLink(noname28_Stage1MinOnTime.OutputPorts("Output"), noname38_17.InputPorts("Input1"))
         CreateLink(noname29_Stage1MinOffTime.OutputPorts("Output"), noname38_17.InputPorts("Input2"))
         CreateLink(noname20_100.OutputPorts("Output"), noname29_Stage1MinOffTime.InputPorts("Input2"))
         CreateLink(noname25.OutputPorts("OutPercent"), noname27_Stage1Is_TimedOut.InputPorts("Input2"))
         CreateLink(noname14ConstantZero.OutputPorts("Output"), noname1_Stage2_Is_TimedOut.InputPorts("Input2"))
         CreateLink(noname35_Stage1.OutputPorts("Output"), Me.OutputPorts("Output1"))
         CreateLink(noname13ConstantZero.OutputPorts("Output"), noname35_Stage1.InputPorts("Off"))
         CreateLink(noname1_Stage2_Is_TimedOut.OutputPorts("Output"), noname35_Stage1.InputPorts("Select"))
         CreateLink(noname143_0.OutputPorts("Output"), noname18_100.InputPorts("Input2"))
         CreateLink(noname12_Stage2.OutputPorts("Output"), Me.OutputPorts("Output2"))
         CreateLink(noname18_100.OutputPorts("Output"), noname33.InputPorts("Input1"))
         CreateLink(noname148_Stage2Percent.OutputPorts("Output"), noname33.InputPorts("Input2"))
         CreateLink(noname22_100.OutputPorts("Output"), noname148_Stage2Percent.InputPorts("Input2"))
         CreateLink(noname33.OutputPorts("Output"), noname12_Stage2.InputPorts("Select"))
         CreateLink(noname23_100.OutputPorts("Output"), noname12_Stage2.InputPorts("Off"))
         CreateLink(noname134_100.OutputPorts("Output"), noname23_100.InputPorts("Input2"))
         CreateLink(noname31_Stage1MinOff.OutputPorts("Output"), noname26.InputPorts("MinOffTime"))
         CreateLink(noname146_120.OutputPorts("Output"), noname31_Stage1MinOff.InputPorts("Off"))
         CreateLink(noname30_Stage1MinOn.OutputPorts("Output"), noname26.InputPorts("MinOnTime"))
         CreateLink(noname36_Stage1OffTimer.OutputPorts("Output"), noname30_Stage1MinOn.InputPorts("Off"))
         CreateLink(noname27_Stage1Is_TimedOut.OutputPorts("Output"), noname12_Stage2.InputPorts("On"))
         CreateLink(noname27_Stage1Is_TimedOut.OutputPorts("Output"), noname35_Stage1.InputPorts("On"))
         ' noname27's shared result also feeds the Stage3 switch's On input, so all three switches
         ' take the same On value.
         CreateLink(noname27_Stage1Is_TimedOut.OutputPorts("Output"), noname10_Stage3.InputPorts("On"))
         CreateLink(noname10_Stage3.OutputPorts("Output"), Me.OutputPorts("Output3"))
         CreateLink(noname15_Off_Stage3Percent.OutputPorts("Output"), noname42_Stage3.InputPorts("Input2"))
         CreateLink(noname42_Stage3.OutputPorts("Output"), noname43_Stage3.InputPorts("Input1"))
         CreateLink(noname41_Stage3.OutputPorts("Output"), noname43_Stage3.InputPorts("Input2"))
         CreateLink(noname40_Stage3.OutputPorts("Output"), noname41_Stage3.InputPorts("Input2"))
         ' The Stage3 Select is "quotient in [2, 3)". Input 80 gives 80 / 33.33, about 2.40, which
         ' is >= 2 (noname15 = 2) and < 3 (noname40 = 3).
         CreateLink(noname43_Stage3.OutputPorts("Output"), noname10_Stage3.InputPorts("Select"))
         ' The Stage3 Off value is "quotient >= 3" (noname32 = 3). Because 33.33 is slightly less
         ' than a third of 100, Input 100 gives about 3.0003. For that input this test is true and
         ' the [2, 3) band is false.
         CreateLink(noname11_Stage3.OutputPorts("Output"), noname10_Stage3.InputPorts("Off"))
         CreateLink(noname32_Stage3.OutputPorts("Output"), noname11_Stage3.InputPorts("Input2"))
         CreateLink(noname17ConstantZero.OutputPorts("Output"), noname34_Stage1.InputPorts("Off"))
         CreateLink(noname34_Stage1.OutputPorts("Output"), noname24.InputPorts("Input1"))
         CreateLink(noname34_Stage1.OutputPorts("Output"), noname29_Stage1MinOffTime.InputPorts("Input1"))
         CreateLink(noname34_Stage1.OutputPorts("Output"), noname25.InputPorts("Input"))
         CreateLink(InputPorts("MinOn"), noname30_Stage1MinOn.InputPorts("On"))
         CreateLink(InputPorts("MinOff"), noname31_Stage1MinOff.InputPorts("On"))
         CreateLink(InputPorts("Period"), noname26_Stage1PeriodTimer.InputPorts("Period"))
         CreateLink(InputPorts("Period"), noname26.InputPorts("Period"))
         CreateLink(InputPorts("Period"), noname28_Stage1MinOnTime.InputPorts("Input2"))
         CreateLink(InputPorts("Enable"), noname31_Stage1MinOff.InputPorts("Select"))
         CreateLink(InputPorts("Enable"), noname30_Stage1MinOn.InputPorts("Select"))
         CreateLink(InputPorts("Enable"), noname34_Stage1.InputPorts("Select"))
         CreateLink(InputPorts("Input"), noname34_Stage1.InputPorts("On"))

         ' Place the blocks on the page
         '========================The instanciated blocks==================

         'Defining the size of the Timer Period block
         TimerPeriod.Bounds = New System.Drawing.Rectangle(48, 1092, 96, 48)
         noname9.Bounds = New System.Drawing.Rectangle(72, 1176, 48, 12)
         noname26_Stage1PeriodTimer.PageSize = New System.Drawing.Size(1100, 850)
         noname26_Stage1PeriodTimer.Bounds = New System.Drawing.Rectangle(588, 1140, 96, 60)
         noname26.PageSize = New System.Drawing.Size(1100, 850)
         noname26.Bounds = New System.Drawing.Rectangle(288, 660, 180, 72)
         noname140_PeriodPercent.Bounds = New System.Drawing.Rectangle(192, 1104, 96, 60)
         noname24.Bounds = New System.Drawing.Rectangle(132, 72, 96, 60)
         ' Divisor 33.33 for three stages. For Input 80 the quotient is about 2.40: "< 1" is
         ' false, the Stage2 band [1, 2) is false, ">= 2" is true and the Stage3 band [2, 3) is
         ' true.
         noname16_100.SingleValue = 33.33
         noname16_100.Bounds = New System.Drawing.Rectangle(12, 108, 48, 12)
         noname38_17.Bounds = New System.Drawing.Rectangle(336, 936, 96, 60)
         noname17.Bounds = New System.Drawing.Rectangle(456, 1008, 96, 60)
         noname28_Stage1MinOnTime.Bounds = New System.Drawing.Rectangle(192, 924, 96, 60)
         noname29_Stage1MinOffTime.Bounds = New System.Drawing.Rectangle(180, 1008, 96, 60)
         noname20_100.Bounds = New System.Drawing.Rectangle(72, 1032, 48, 12)
         noname25.PageSize = New System.Drawing.Size(1100, 850)
         noname25.Bounds = New System.Drawing.Rectangle(288, 804, 180, 48)
         ' The thresholds 1 and 2 of the Stage1 and Stage2 rows keep their two-stage values; only
         ' the divisor above changed.
         noname14ConstantZero.SingleValue = 1
         noname14ConstantZero.Bounds = New System.Drawing.Rectangle(360, 108, 48, 12)
         noname35_Stage1.Bounds = New System.Drawing.Rectangle(852, 48, 96, 72)
         noname13ConstantZero.SingleValue = 1
         noname13ConstantZero.Bounds = New System.Drawing.Rectangle(732, 84, 48, 12)
         noname1_Stage2_Is_TimedOut.Bounds = New System.Drawing.Rectangle(444, 72, 120, 60)
         noname143_0.SingleValue = 1
         noname143_0.Bounds = New System.Drawing.Rectangle(360, 204, 48, 12)
         noname12_Stage2.Bounds = New System.Drawing.Rectangle(852, 204, 96, 72)
         noname18_100.Bounds = New System.Drawing.Rectangle(444, 168, 120, 60)
         noname148_Stage2Percent.Bounds = New System.Drawing.Rectangle(444, 240, 120, 60)
         noname22_100.SingleValue = 2
         noname22_100.Bounds = New System.Drawing.Rectangle(360, 276, 48, 12)
         noname33.Bounds = New System.Drawing.Rectangle(660, 228, 96, 60)
         noname23_100.Bounds = New System.Drawing.Rectangle(684, 144, 120, 60)
         noname134_100.SingleValue = 2
         noname134_100.Bounds = New System.Drawing.Rectangle(612, 180, 48, 12)
         noname31_Stage1MinOff.Bounds = New System.Drawing.Rectangle(120, 756, 96, 72)
         noname146_120.Bounds = New System.Drawing.Rectangle(48, 792, 48, 12)
         noname30_Stage1MinOn.Bounds = New System.Drawing.Rectangle(120, 672, 96, 72)
         noname36_Stage1OffTimer.Bounds = New System.Drawing.Rectangle(48, 708, 48, 12)
         noname27_Stage1Is_TimedOut.Bounds = New System.Drawing.Rectangle(564, 720, 96, 60)
         noname10_Stage3.Bounds = New System.Drawing.Rectangle(852, 324, 96, 72)
         ' noname15_Off_Stage3Percent is 2, and noname40 and noname32 are 3. These are the bounds
         ' of the Stage3 band and its Off threshold.
         noname15_Off_Stage3Percent.SingleValue = 2
         noname15_Off_Stage3Percent.Bounds = New System.Drawing.Rectangle(360, 360, 48, 12)
         noname42_Stage3.Bounds = New System.Drawing.Rectangle(444, 324, 120, 60)
         noname41_Stage3.Bounds = New System.Drawing.Rectangle(444, 396, 120, 60)
         noname40_Stage3.SingleValue = 3
         noname40_Stage3.Bounds = New System.Drawing.Rectangle(360, 432, 48, 12)
         noname43_Stage3.Bounds = New System.Drawing.Rectangle(660, 384, 96, 60)
         noname11_Stage3.Bounds = New System.Drawing.Rectangle(672, 300, 120, 60)
         noname32_Stage3.SingleValue = 3
         noname32_Stage3.Bounds = New System.Drawing.Rectangle(612, 336, 48, 12)
         noname34_Stage1.Bounds = New System.Drawing.Rectangle(148, 196, 96, 72)
         noname17ConstantZero.Bounds = New System.Drawing.Rectangle(24, 236, 48, 12)

         ' Add the blocks to the shapes collection
         Me.Shapes.Add(TimerPeriod)
         Me.Shapes.Add(noname9)
         Me.Shapes.Add(noname26_Stage1PeriodTimer)
         Me.Shapes.Add(noname26)
         Me.Shapes.Add(noname140_PeriodPercent)
         Me.Shapes.Add(noname24)
         Me.Shapes.Add(noname16_100)
         Me.Shapes.Add(noname38_17)
         Me.Shapes.Add(noname17)
         Me.Shapes.Add(noname28_Stage1MinOnTime)
         Me.Shapes.Add(noname29_Stage1MinOffTime)
         Me.Shapes.Add(noname20_100)
         Me.Shapes.Add(noname25)
         Me.Shapes.Add(noname14ConstantZero)
         Me.Shapes.Add(noname35_Stage1)
         Me.Shapes.Add(noname13ConstantZero)
         Me.Shapes.Add(noname1_Stage2_Is_TimedOut)
         Me.Shapes.Add(noname143_0)
         Me.Shapes.Add(noname12_Stage2)
         Me.Shapes.Add(noname18_100)
         Me.Shapes.Add(noname148_Stage2Percent)
         Me.Shapes.Add(noname22_100)
         Me.Shapes.Add(noname33)
         Me.Shapes.Add(noname23_100)
         Me.Shapes.Add(noname134_100)
         Me.Shapes.Add(noname31_Stage1MinOff)
         Me.Shapes.Add(noname146_120)
         Me.Shapes.Add(noname30_Stage1MinOn)
         Me.Shapes.Add(noname36_Stage1OffTimer)
         Me.Shapes.Add(noname27_Stage1Is_TimedOut)
         ' The Stage3 row joins this page's Shapes like the rest; none of it goes into the nested
         ' composites.
         Me.Shapes.Add(noname10_Stage3)
         Me.Shapes.Add(noname15_Off_Stage3Percent)
         Me.Shapes.Add(noname42_Stage3)
         Me.Shapes.Add(noname41_Stage3)
         Me.Shapes.Add(noname40_Stage3)
         Me.Shapes.Add(noname43_Stage3)
         Me.Shapes.Add(noname11_Stage3)
         Me.Shapes.Add(noname32_Stage3)
         Me.Shapes.Add(noname34_Stage1)
         Me.Shapes.Add(noname17ConstantZero)

         '==============================================================


         'ADJUST the cycle period =====================================

         Dim noname46 As New InternalTimer()
         ' The timer inside the conditional block is set up as in the two-stage build, including
         ' the link from the conditional block's Period input.
         DirectCast(noname46, ISelfResourceManageable).ResourceManagementEnabled = False
         TimerPeriodIndexProperty.AddLinkedProperty(noname46.IndexProperty)

         'link the blocks
         CreateLink(noname26_Stage1PeriodTimer.InputPorts("Period"), noname46.InputPorts("Input"))
         noname46.Bounds = New System.Drawing.Rectangle(312, 192, 96, 48)

         'Add the blocks to the shapes collection
         noname26_Stage1PeriodTimer.Shapes.Add(noname46)

         '=============================================================

         'ADJUST the OFF phase (MinOnTime and MinOffTime)
         Dim OFF1_Timer As New InternalTimer()
         DirectCast(OFF1_Timer, ISelfResourceManageable).ResourceManagementEnabled = False
         TimerPeriodIndexProperty.AddLinkedProperty(OFF1_Timer.IndexProperty)
         Dim noname33_Stage1OffTimer As New Linear()
         Dim noname87_100 As New InternalConstantNumeric()
         Dim noname38_50 As New Limit()
         Dim noname60_Stage1MinOn_divide_By_period As New Divide()
         Dim noname59_Stage1MinOff_divide_By_period As New Divide()
         Dim noname63_0 As New InternalConstantNumeric()
         Dim noname64_100 As New InternalConstantNumeric()
         Dim noname65_Stay_MinOn_by_periodPercent As New Multiply()
         Dim noname12_SubPercent As New Subtract()
         Dim noname13_100 As New InternalConstantNumeric()
         Dim noname17_100 As New InternalConstantNumeric()
         Dim noname66_Stay_MinOn As New Multiply()
         Dim noname8_0 As New InternalConstantNumeric()
         Dim noname58_Stay_Off As New Limit()
         Dim noname34_0 As New InternalConstantNumeric()
         Dim noname14_100 As New InternalConstantNumeric()
         Dim noname24_Null As New Limit()
         Dim noname18_0 As New InternalConstantNumeric()
         Dim noname39_0 As New InternalConstantNumeric()

         'Creating the Links between  blocks
         CreateLink(OFF1_Timer.OutputPorts("Output"), noname33_Stage1OffTimer.InputPorts("Input"))
         CreateLink(noname33_Stage1OffTimer.OutputPorts("Output"), noname38_50.InputPorts("Input"))
         CreateLink(noname87_100.OutputPorts("Output"), noname33_Stage1OffTimer.InputPorts("Y2"))
         ' Same PeriodPercent clamp as in the two-stage builder. None of its values depends on the
         ' stage count.
         CreateLink(noname38_50.OutputPorts("Output"), noname26.OutputPorts("PeriodPercent"))
         CreateLink(noname60_Stage1MinOn_divide_By_period.OutputPorts("Output"), noname66_Stay_MinOn.InputPorts("Input1"))
         CreateLink(noname59_Stage1MinOff_divide_By_period.OutputPorts("Output"), noname65_Stay_MinOn_by_periodPercent.InputPorts("Input1"))
         CreateLink(noname63_0.OutputPorts("Output"), noname33_Stage1OffTimer.InputPorts("Y1"))
         CreateLink(noname64_100.OutputPorts("Output"), noname33_Stage1OffTimer.InputPorts("X2"))
         CreateLink(noname65_Stay_MinOn_by_periodPercent.OutputPorts("Output"), noname58_Stay_Off.InputPorts("Input"))
         CreateLink(noname12_SubPercent.OutputPorts("Output"), noname38_50.InputPorts("High"))
         CreateLink(noname13_100.OutputPorts("Output"), noname12_SubPercent.InputPorts("Input1"))
         CreateLink(noname17_100.OutputPorts("Output"), noname65_Stay_MinOn_by_periodPercent.InputPorts("Input2"))
         CreateLink(noname66_Stay_MinOn.OutputPorts("Output"), noname24_Null.InputPorts("Input"))
         CreateLink(noname8_0.OutputPorts("Output"), noname66_Stay_MinOn.InputPorts("Input2"))
         CreateLink(noname58_Stay_Off.OutputPorts("Output"), noname38_50.InputPorts("Low"))
         CreateLink(noname34_0.OutputPorts("Output"), noname58_Stay_Off.InputPorts("High"))
         CreateLink(noname14_100.OutputPorts("Output"), noname58_Stay_Off.InputPorts("Low"))
         CreateLink(noname24_Null.OutputPorts("Output"), noname12_SubPercent.InputPorts("Input2"))
         CreateLink(noname39_0.OutputPorts("Output"), noname24_Null.InputPorts("High"))
         CreateLink(noname18_0.OutputPorts("Output"), noname24_Null.InputPorts("Low"))
         CreateLink(noname26.InputPorts("Period"), noname60_Stage1MinOn_divide_By_period.InputPorts("Input2"))
         CreateLink(noname26.InputPorts("Period"), noname59_Stage1MinOff_divide_By_period.InputPorts("Input2"))
         CreateLink(noname26.InputPorts("Period"), noname33_Stage1OffTimer.InputPorts("X1"))
         CreateLink(noname26.InputPorts("MinOnTime"), noname59_Stage1MinOff_divide_By_period.InputPorts("Input1"))
         CreateLink(noname26.InputPorts("MinOffTime"), noname60_Stage1MinOn_divide_By_period.InputPorts("Input1"))

         'Placing Bounds on the blocks
         OFF1_Timer.Bounds = New System.Drawing.Rectangle(24, 192, 96, 48)
         noname33_Stage1OffTimer.Bounds = New System.Drawing.Rectangle(288, 192, 96, 96)
         noname87_100.SingleValue = 100
         noname87_100.Bounds = New System.Drawing.Rectangle(192, 264, 48, 12)
         noname38_50.Bounds = New System.Drawing.Rectangle(888, 288, 96, 72)
         noname60_Stage1MinOn_divide_By_period.Bounds = New System.Drawing.Rectangle(288, 396, 96, 60)
         noname59_Stage1MinOff_divide_By_period.Bounds = New System.Drawing.Rectangle(288, 516, 96, 60)
         noname63_0.Bounds = New System.Drawing.Rectangle(192, 240, 48, 12)
         noname64_100.Bounds = New System.Drawing.Rectangle(192, 252, 48, 12)
         noname65_Stay_MinOn_by_periodPercent.Bounds = New System.Drawing.Rectangle(420, 516, 96, 60)
         noname12_SubPercent.Bounds = New System.Drawing.Rectangle(708, 312, 96, 60)
         noname13_100.SingleValue = 100
         noname13_100.Bounds = New System.Drawing.Rectangle(552, 336, 48, 12)
         noname17_100.SingleValue = 100
         noname17_100.Bounds = New System.Drawing.Rectangle(336, 588, 48, 12)
         noname66_Stay_MinOn.Bounds = New System.Drawing.Rectangle(420, 396, 96, 60)
         ' The OFF phase constants are the same 100 values as in the two-stage builder, so Period,
         ' MinOn and MinOff map to the same clamped percentage for every stage count.
         noname8_0.SingleValue = 100
         noname8_0.Bounds = New System.Drawing.Rectangle(336, 468, 48, 12)
         noname58_Stay_Off.Bounds = New System.Drawing.Rectangle(576, 504, 96, 72)
         noname34_0.SingleValue = 100
         noname34_0.Bounds = New System.Drawing.Rectangle(480, 600, 48, 12)
         noname14_100.Bounds = New System.Drawing.Rectangle(480, 588, 48, 12)
         noname24_Null.Bounds = New System.Drawing.Rectangle(576, 396, 96, 72)
         noname18_0.Bounds = New System.Drawing.Rectangle(492, 468, 48, 12)
         noname39_0.SingleValue = 100
         noname39_0.Bounds = New System.Drawing.Rectangle(492, 492, 48, 12)

         noname26.Shapes.Add(OFF1_Timer)
         noname26.Shapes.Add(noname33_Stage1OffTimer)
         noname26.Shapes.Add(noname87_100)
         noname26.Shapes.Add(noname38_50)
         noname26.Shapes.Add(noname60_Stage1MinOn_divide_By_period)
         noname26.Shapes.Add(noname59_Stage1MinOff_divide_By_period)
         noname26.Shapes.Add(noname63_0)
         noname26.Shapes.Add(noname64_100)
         noname26.Shapes.Add(noname65_Stay_MinOn_by_periodPercent)
         noname26.Shapes.Add(noname12_SubPercent)
         noname26.Shapes.Add(noname13_100)
         noname26.Shapes.Add(noname17_100)
         noname26.Shapes.Add(noname66_Stay_MinOn)
         noname26.Shapes.Add(noname8_0)
         noname26.Shapes.Add(noname58_Stay_Off)
         noname26.Shapes.Add(noname34_0)
         noname26.Shapes.Add(noname14_100)
         noname26.Shapes.Add(noname24_Null)
         noname26.Shapes.Add(noname18_0)
         noname26.Shapes.Add(noname39_0)
         '============================================================

         'Stage2==============================================================================================================================================
         'ADJUST the percent of Stage2 here
         Dim noname125_Stage2 As New Multiply()
         ' Here noname125 is the Multiply and noname124 is the Divide, the reverse of the
         ' two-stage naming. The links below still run from Modulus to Multiply to Divide to
         ' OutPercent.
         Dim noname124_Stage2 As New Divide()
         Dim noname126_100 As New InternalConstantNumeric()
         Dim noname90_100 As New InternalConstantNumeric()
         Dim noname88_100 As New InternalConstantNumeric()
         Dim noname89_Stage2Percent As New Modulus()

         'Link these blocks
         CreateLink(noname125_Stage2.OutputPorts("Output"), noname124_Stage2.InputPorts("Input1"))
         ' The Divide output leaves through OutPercent, as in the two-stage build.
         CreateLink(noname124_Stage2.OutputPorts("Output"), noname25.OutputPorts("OutPercent"))
         CreateLink(noname126_100.OutputPorts("Output"), noname124_Stage2.InputPorts("Input2"))
         CreateLink(noname90_100.OutputPorts("Output"), noname89_Stage2Percent.InputPorts("Input2"))
         CreateLink(noname88_100.OutputPorts("Output"), noname125_Stage2.InputPorts("Input1"))
         CreateLink(noname89_Stage2Percent.OutputPorts("Output"), noname125_Stage2.InputPorts("Input2"))
         CreateLink(noname25.InputPorts("Input"), noname89_Stage2Percent.InputPorts("Input1"))

         'Bounds
         noname125_Stage2.Bounds = New System.Drawing.Rectangle(312, 144, 96, 60)
         noname124_Stage2.Bounds = New System.Drawing.Rectangle(516, 252, 96, 60)
         ' Both band constants hold 33.33 to match the divisor. For Input 80: 80 mod 33.33 =
         ' 13.34, times 100 = 1334, divided by 33.33 is about 40.02. Input 100 leaves a remainder
         ' of 0.01 and gives about 0.03 percent.
         noname126_100.SingleValue = 33.33
         noname126_100.Bounds = New System.Drawing.Rectangle(372, 384, 48, 12)
         noname90_100.SingleValue = 33.33
         noname90_100.Bounds = New System.Drawing.Rectangle(84, 348, 48, 12)
         noname88_100.SingleValue = 100
         noname88_100.Bounds = New System.Drawing.Rectangle(84, 168, 48, 12)
         noname89_Stage2Percent.Bounds = New System.Drawing.Rectangle(192, 264, 96, 60)

         'Add to COMPOSITEBLOCK
         noname25.Shapes.Add(noname125_Stage2)
         noname25.Shapes.Add(noname124_Stage2)
         noname25.Shapes.Add(noname126_100)
         noname25.Shapes.Add(noname90_100)
         noname25.Shapes.Add(noname88_100)
         noname25.Shapes.Add(noname89_Stage2Percent)
         '===============================================================================================================================================

      End Sub

      ''' <summary>
      ''' Builds the four-stage graph: the three-stage structure with divisor 25, plus a Stage4 row
      ''' and Output4. The Stage1 to Stage3 comparisons keep the thresholds 1, 2 and 3. The timer,
      ''' conditional block and OFF phase sections are repeated unchanged.
      ''' </summary>
      Private Sub CreateBlocksFor4Stages()

         'Define the size of the smart stage page
         PageSize = New System.Drawing.Size(1181, 1575)

         'Instantiate block
         Dim TimerPeriod As New InternalTimer()
         DirectCast(TimerPeriod, ISelfResourceManageable).ResourceManagementEnabled = False
         TimerPeriodIndexProperty.AddLinkedProperty(TimerPeriod.IndexProperty)
         Dim noname9 As New InternalConstantNumeric()
         Dim noname26_Stage1PeriodTimer As New SimpleConditionalBlock()
         Dim noname26 As New SimpleCompositeBlock()
         Dim noname140_PeriodPercent As New Equal()
         Dim noname24 As New Divide()
         Dim noname16_100 As New InternalConstantNumeric()
         Dim noname38_17 As New [Or]()
         Dim noname17 As New [Or]()
         Dim noname28_Stage1MinOnTime As New GreaterThan()
         Dim noname29_Stage1MinOffTime As New Equal()
         Dim noname20_100 As New InternalConstantNumeric()
         Dim noname25 As New SimpleCompositeBlock()
         Dim noname14ConstantZero As New InternalConstantNumeric()
         Dim noname35_Stage1 As New Switch()
         Dim noname13ConstantZero As New InternalConstantNumeric()
         Dim noname1_Stage2_Is_TimedOut As New LessThan()
         Dim noname143_0 As New InternalConstantNumeric()
         Dim noname12_Stage2 As New Switch()
         Dim noname18_100 As New GreaterOrEqual()
         Dim noname148_Stage2Percent As New LessThan()
         Dim noname22_100 As New InternalConstantNumeric()
         Dim noname33 As New [And]()
         Dim noname23_100 As New GreaterOrEqual()
         Dim noname134_100 As New InternalConstantNumeric()
         Dim noname31_Stage1MinOff As New Switch()
         Dim noname146_120 As New InternalConstantNumeric()
         Dim noname30_Stage1MinOn As New Switch()
         Dim noname36_Stage1OffTimer As New InternalConstantNumeric()
         Dim noname27_Stage1Is_TimedOut As New LessThan()
         Dim noname10_Stage3 As New Switch()
         Dim noname15_Off_Stage3Percent As New InternalConstantNumeric()
         Dim noname42_Stage3 As New GreaterOrEqual()
         Dim noname41_Stage3 As New LessThan()
         Dim noname40_Stage3 As New InternalConstantNumeric()
         Dim noname43_Stage3 As New [And]()
         Dim noname11_Stage3 As New GreaterOrEqual()
         Dim noname32_Stage3 As New InternalConstantNumeric()
         ' Stage4 row. noname92_Stage4 is the output switch. noname127 and noname149 test
         ' "quotient >= 3" and "quotient < 4", and noname135 combines them into the Select.
         ' noname145 tests "quotient >= 3" for the Off input.
         Dim noname92_Stage4 As New Switch()
         Dim noname135_Stage4 As New [And]()
         Dim noname69_Stage4 As New InternalConstantNumeric()
         Dim noname127_Stage4_Is_TimedOut As New GreaterOrEqual()
         Dim noname149_Stage4_Is_TimedOut As New LessThan()
         Dim noname131_Stage4 As New InternalConstantNumeric()
         Dim noname145_Stage4 As New GreaterOrEqual()
         Dim noname133_Stage4 As New InternalConstantNumeric()
         Dim noname34_Stage1 As New Switch()
         Dim noname17ConstantZero As New InternalConstantNumeric()

         'Create outputs
         CreateExportedOutput("Output1", PortType.Numeric, New Point(996, 72))
         CreateExportedOutput("Output2", PortType.Numeric, New Point(1008, 228))
         CreateExportedOutput("Output3", PortType.Numeric, New Point(1008, 348))
         ' Output4 is created only in this variant. A later change to fewer stages removes it when
         ' CreateBlocks clears the output ports.
         CreateExportedOutput("Output4", PortType.Numeric, New Point(1008, 468))
         noname26_Stage1PeriodTimer.CreateExportedInput("Period", PortType.Numeric, New Point(132, 192))
         noname26.CreateExportedInput("Period", PortType.Numeric, New Point(24, 492))
         noname26.CreateExportedInput("MinOnTime", PortType.Numeric, New Point(24, 540))
         noname26.CreateExportedInput("MinOffTime", PortType.Numeric, New Point(24, 420))
         noname26.CreateExportedOutput("PeriodPercent", PortType.Numeric, New Point(1032, 312))
         noname25.CreateExportedInput("Input", PortType.Numeric, New Point(84, 264))
         noname25.CreateExportedOutput("OutPercent", PortType.Numeric, New Point(708, 264))

         ' Create the links
         CreateLink(TimerPeriod.OutputPorts("Output"), noname140_PeriodPercent.InputPorts("Input1"))
         CreateLink(TimerPeriod.OutputPorts("Output"), noname28_Stage1MinOnTime.InputPorts("Input1"))
         CreateLink(noname9.OutputPorts("Output"), noname140_PeriodPercent.InputPorts("Input2"))
         CreateLink(noname26.OutputPorts("PeriodPercent"), noname27_Stage1Is_TimedOut.InputPorts("Input1"))
         CreateLink(noname140_PeriodPercent.OutputPorts("Output"), noname17.InputPorts("Input2"))
         CreateLink(noname24.OutputPorts("Output"), noname1_Stage2_Is_TimedOut.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname18_100.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname148_Stage2Percent.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname23_100.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname11_Stage3.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname42_Stage3.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname41_Stage3.InputPorts("Input1"))

         'Input Port into Stage4 row
         CreateLink(noname24.OutputPorts("Output"), noname127_Stage4_Is_TimedOut.InputPorts("Input1"))
         ' The Stage4 comparisons also read the quotient, which gives it ten readers in all.
         CreateLink(noname24.OutputPorts("Output"), noname149_Stage4_Is_TimedOut.InputPorts("Input1"))
         CreateLink(noname24.OutputPorts("Output"), noname145_Stage4.InputPorts("Input1"))

         CreateLink(noname16_100.OutputPorts("Output"), noname24.InputPorts("Input2"))
         CreateLink(noname38_17.OutputPorts("Output"), noname17.InputPorts("Input1"))
         CreateLink(noname17.OutputPorts("Output"), noname26_Stage1PeriodTimer.InputPorts("Enabled"))
         CreateLink(noname28_Stage1MinOnTime.OutputPorts("Output"), noname38_17.InputPorts("Input1"))
         CreateLink(noname29_Stage1MinOffTime.OutputPorts("Output"), noname38_17.InputPorts("Input2"))
         CreateLink(noname20_100.OutputPorts("Output"), noname29_Stage1MinOffTime.InputPorts("Input2"))
         CreateLink(noname25.OutputPorts("OutPercent"), noname27_Stage1Is_TimedOut.InputPorts("Input2"))
         CreateLink(noname14ConstantZero.OutputPorts("Output"), noname1_Stage2_Is_TimedOut.InputPorts("Input2"))
         CreateLink(noname35_Stage1.OutputPorts("Output"), Me.OutputPorts("Output1"))
         CreateLink(noname13ConstantZero.OutputPorts("Output"), noname35_Stage1.InputPorts("Off"))
         CreateLink(noname1_Stage2_Is_TimedOut.OutputPorts("Output"), noname35_Stage1.InputPorts("Select"))
         CreateLink(noname143_0.OutputPorts("Output"), noname18_100.InputPorts("Input2"))
         CreateLink(noname12_Stage2.OutputPorts("Output"), Me.OutputPorts("Output2"))
         CreateLink(noname18_100.OutputPorts("Output"), noname33.InputPorts("Input1"))
         CreateLink(noname148_Stage2Percent.OutputPorts("Output"), noname33.InputPorts("Input2"))
         CreateLink(noname22_100.OutputPorts("Output"), noname148_Stage2Percent.InputPorts("Input2"))
         CreateLink(noname33.OutputPorts("Output"), noname12_Stage2.InputPorts("Select"))
         CreateLink(noname23_100.OutputPorts("Output"), noname12_Stage2.InputPorts("Off"))
         CreateLink(noname134_100.OutputPorts("Output"), noname23_100.InputPorts("Input2"))
         CreateLink(noname31_Stage1MinOff.OutputPorts("Output"), noname26.InputPorts("MinOffTime"))
         CreateLink(noname146_120.OutputPorts("Output"), noname31_Stage1MinOff.InputPorts("Off"))
         CreateLink(noname30_Stage1MinOn.OutputPorts("Output"), noname26.InputPorts("MinOnTime"))
         CreateLink(noname36_Stage1OffTimer.OutputPorts("Output"), noname30_Stage1MinOn.InputPorts("Off"))
         CreateLink(noname27_Stage1Is_TimedOut.OutputPorts("Output"), noname12_Stage2.InputPorts("On"))
         CreateLink(noname27_Stage1Is_TimedOut.OutputPorts("Output"), noname35_Stage1.InputPorts("On"))
         CreateLink(noname27_Stage1Is_TimedOut.OutputPorts("Output"), noname10_Stage3.InputPorts("On"))
         ' The fourth switch also takes the shared noname27 result as its On input.
         CreateLink(noname27_Stage1Is_TimedOut.OutputPorts("Output"), noname92_Stage4.InputPorts("On"))
         CreateLink(noname10_Stage3.OutputPorts("Output"), Me.OutputPorts("Output3"))
         CreateLink(noname15_Off_Stage3Percent.OutputPorts("Output"), noname42_Stage3.InputPorts("Input2"))
         CreateLink(noname42_Stage3.OutputPorts("Output"), noname43_Stage3.InputPorts("Input1"))
         CreateLink(noname41_Stage3.OutputPorts("Output"), noname43_Stage3.InputPorts("Input2"))
         CreateLink(noname40_Stage3.OutputPorts("Output"), noname41_Stage3.InputPorts("Input2"))
         CreateLink(noname43_Stage3.OutputPorts("Output"), noname10_Stage3.InputPorts("Select"))
         CreateLink(noname11_Stage3.OutputPorts("Output"), noname10_Stage3.InputPorts("Off"))
         CreateLink(noname32_Stage3.OutputPorts("Output"), noname11_Stage3.InputPorts("Input2"))

         ' Create the link between  Stage 4 row and the Switch
         CreateLink(noname92_Stage4.OutputPorts("Output"), Me.OutputPorts("Output4"))
         ' The Stage4 Select is "quotient in [3, 4)". Input 90 gives 90 / 25 = 3.6, which is >= 3
         ' (noname69 = 3) and < 4 (noname131 = 4). The Stage4 band is true and the Stage3 band [2,
         ' 3) is false.
         CreateLink(noname135_Stage4.OutputPorts("Output"), noname92_Stage4.InputPorts("Select"))
         CreateLink(noname69_Stage4.OutputPorts("Output"), noname127_Stage4_Is_TimedOut.InputPorts("Input2"))
         CreateLink(noname127_Stage4_Is_TimedOut.OutputPorts("Output"), noname135_Stage4.InputPorts("Input1"))
         CreateLink(noname149_Stage4_Is_TimedOut.OutputPorts("Output"), noname135_Stage4.InputPorts("Input2"))
         CreateLink(noname131_Stage4.OutputPorts("Output"), noname149_Stage4_Is_TimedOut.InputPorts("Input2"))
         ' The Stage4 Off value is "quotient >= 3" with noname133 = 3, the same threshold as the
         ' Stage3 Off test. Input 90 makes both tests true, and Input 60 (quotient 2.4) makes both
         ' false.
         CreateLink(noname145_Stage4.OutputPorts("Output"), noname92_Stage4.InputPorts("Off"))
         CreateLink(noname133_Stage4.OutputPorts("Output"), noname145_Stage4.InputPorts("Input2"))

         CreateLink(noname17ConstantZero.OutputPorts("Output"), noname34_Stage1.InputPorts("Off"))
         CreateLink(noname34_Stage1.OutputPorts("Output"), noname24.InputPorts("Input1"))
         CreateLink(noname34_Stage1.OutputPorts("Output"), noname29_Stage1MinOffTime.InputPorts("Input1"))
         CreateLink(noname34_Stage1.OutputPorts("Output"), noname25.InputPorts("Input"))
         CreateLink(InputPorts("MinOn"), noname30_Stage1MinOn.InputPorts("On"))
         CreateLink(InputPorts("MinOff"), noname31_Stage1MinOff.InputPorts("On"))
         CreateLink(InputPorts("Period"), noname26_Stage1PeriodTimer.InputPorts("Period"))
         CreateLink(InputPorts("Period"), noname26.InputPorts("Period"))
         CreateLink(InputPorts("Period"), noname28_Stage1MinOnTime.InputPorts("Input2"))
         CreateLink(InputPorts("Enable"), noname31_Stage1MinOff.InputPorts("Select"))
         CreateLink(InputPorts("Enable"), noname30_Stage1MinOn.InputPorts("Select"))
         CreateLink(InputPorts("Enable"), noname34_Stage1.InputPorts("Select"))
         CreateLink(InputPorts("Input"), noname34_Stage1.InputPorts("On"))

         ' Place the blocks on the page
         '========================The instanciated blocks==================

         'Defining the size of the Timer Period block
         TimerPeriod.Bounds = New System.Drawing.Rectangle(48, 1092, 96, 48)
         noname9.Bounds = New System.Drawing.Rectangle(72, 1176, 48, 12)
         noname26_Stage1PeriodTimer.PageSize = New System.Drawing.Size(1100, 850)
         noname26_Stage1PeriodTimer.Bounds = New System.Drawing.Rectangle(588, 1140, 96, 60)
         noname26.PageSize = New System.Drawing.Size(1100, 850)
         noname26.Bounds = New System.Drawing.Rectangle(288, 660, 180, 72)
         noname140_PeriodPercent.Bounds = New System.Drawing.Rectangle(192, 1104, 96, 60)
         noname24.Bounds = New System.Drawing.Rectangle(132, 72, 96, 60)
         ' Divisor 25 for four stages. Input 100 gives exactly 4, which lies outside the Stage4
         ' band [3, 4) but satisfies both ">= 3" Off tests. Input 60 gives 2.4, inside the Stage3
         ' band.
         noname16_100.SingleValue = 25
         noname16_100.Bounds = New System.Drawing.Rectangle(12, 108, 48, 12)
         noname38_17.Bounds = New System.Drawing.Rectangle(336, 936, 96, 60)
         noname17.Bounds = New System.Drawing.Rectangle(456, 1008, 96, 60)
         noname28_Stage1MinOnTime.Bounds = New System.Drawing.Rectangle(192, 924, 96, 60)
         noname29_Stage1MinOffTime.Bounds = New System.Drawing.Rectangle(180, 1008, 96, 60)
         noname20_100.Bounds = New System.Drawing.Rectangle(72, 1044, 48, 12)
         noname25.PageSize = New System.Drawing.Size(1100, 850)
         noname25.Bounds = New System.Drawing.Rectangle(288, 804, 180, 48)
         noname14ConstantZero.SingleValue = 1
         noname14ConstantZero.Bounds = New System.Drawing.Rectangle(360, 108, 48, 12)
         noname35_Stage1.Bounds = New System.Drawing.Rectangle(852, 48, 96, 72)
         noname13ConstantZero.SingleValue = 1
         noname13ConstantZero.Bounds = New System.Drawing.Rectangle(732, 84, 48, 12)
         noname1_Stage2_Is_TimedOut.Bounds = New System.Drawing.Rectangle(444, 72, 120, 60)
         noname143_0.SingleValue = 1
         noname143_0.Bounds = New System.Drawing.Rectangle(360, 204, 48, 12)
         noname12_Stage2.Bounds = New System.Drawing.Rectangle(852, 204, 96, 72)
         noname18_100.Bounds = New System.Drawing.Rectangle(444, 168, 120, 60)
         noname148_Stage2Percent.Bounds = New System.Drawing.Rectangle(444, 240, 120, 60)
         noname22_100.SingleValue = 2
         noname22_100.Bounds = New System.Drawing.Rectangle(360, 276, 48, 12)
         noname33.Bounds = New System.Drawing.Rectangle(660, 228, 96, 60)
         noname23_100.Bounds = New System.Drawing.Rectangle(684, 144, 120, 60)
         noname134_100.SingleValue = 2
         noname134_100.Bounds = New System.Drawing.Rectangle(588, 180, 48, 12)
         noname31_Stage1MinOff.Bounds = New System.Drawing.Rectangle(120, 756, 96, 72)
         noname146_120.Bounds = New System.Drawing.Rectangle(48, 792, 48, 12)
         noname30_Stage1MinOn.Bounds = New System.Drawing.Rectangle(120, 672, 96, 72)
         noname36_Stage1OffTimer.Bounds = New System.Drawing.Rectangle(48, 708, 48, 12)
         noname27_Stage1Is_TimedOut.Bounds = New System.Drawing.Rectangle(564, 720, 96, 60)
         noname10_Stage3.Bounds = New System.Drawing.Rectangle(852, 324, 96, 72)
         ' The Stage3 constants keep their three-stage values: a band from 2 to 3 and an Off
         ' threshold of 3.
         noname15_Off_Stage3Percent.SingleValue = 2
         noname15_Off_Stage3Percent.Bounds = New System.Drawing.Rectangle(360, 360, 48, 12)
         noname42_Stage3.Bounds = New System.Drawing.Rectangle(444, 324, 120, 60)
         noname41_Stage3.Bounds = New System.Drawing.Rectangle(444, 396, 120, 60)
         noname40_Stage3.SingleValue = 3
         noname40_Stage3.Bounds = New System.Drawing.Rectangle(360, 432, 48, 12)
         noname43_Stage3.Bounds = New System.Drawing.Rectangle(660, 384, 96, 60)
         noname11_Stage3.Bounds = New System.Drawing.Rectangle(672, 300, 120, 60)
         noname32_Stage3.SingleValue = 3
         noname32_Stage3.Bounds = New System.Drawing.Rectangle(588, 336, 48, 12)

         ' Bounds for the Stage4 row elements
         noname92_Stage4.Bounds = New System.Drawing.Rectangle(852, 444, 96, 72)
         noname135_Stage4.Bounds = New System.Drawing.Rectangle(672, 528, 96, 60)
         ' Stage4 constants: 3 and 4 bound the band, and noname133 gives the Off threshold of 3.
         noname69_Stage4.SingleValue = 3
         noname69_Stage4.Bounds = New System.Drawing.Rectangle(360, 504, 48, 12)
         noname127_Stage4_Is_TimedOut.Bounds = New System.Drawing.Rectangle(444, 468, 120, 60)
         noname149_Stage4_Is_TimedOut.Bounds = New System.Drawing.Rectangle(444, 540, 120, 60)
         noname131_Stage4.SingleValue = 4
         noname131_Stage4.Bounds = New System.Drawing.Rectangle(360, 576, 48, 12)
         noname145_Stage4.Bounds = New System.Drawing.Rectangle(660, 456, 120, 60)
         noname133_Stage4.SingleValue = 3
         noname133_Stage4.Bounds = New System.Drawing.Rectangle(588, 492, 48, 12)

         noname34_Stage1.Bounds = New System.Drawing.Rectangle(148, 196, 96, 72)
         noname17ConstantZero.Bounds = New System.Drawing.Rectangle(24, 236, 48, 12)

         ' Add the blocks to the shapes collection
         Me.Shapes.Add(TimerPeriod)
         Me.Shapes.Add(noname9)
         Me.Shapes.Add(noname26_Stage1PeriodTimer)
         Me.Shapes.Add(noname26)
         Me.Shapes.Add(noname140_PeriodPercent)
         Me.Shapes.Add(noname24)
         Me.Shapes.Add(noname16_100)
         Me.Shapes.Add(noname38_17)
         Me.Shapes.Add(noname17)
         Me.Shapes.Add(noname28_Stage1MinOnTime)
         Me.Shapes.Add(noname29_Stage1MinOffTime)
         Me.Shapes.Add(noname20_100)
         Me.Shapes.Add(noname25)
         Me.Shapes.Add(noname14ConstantZero)
         Me.Shapes.Add(noname35_Stage1)
         Me.Shapes.Add(noname13ConstantZero)
         Me.Shapes.Add(noname1_Stage2_Is_TimedOut)
         Me.Shapes.Add(noname143_0)
         Me.Shapes.Add(noname12_Stage2)
         Me.Shapes.Add(noname18_100)
         Me.Shapes.Add(noname148_Stage2Percent)
         Me.Shapes.Add(noname22_100)
         Me.Shapes.Add(noname33)
         Me.Shapes.Add(noname23_100)
         Me.Shapes.Add(noname134_100)
         Me.Shapes.Add(noname31_Stage1MinOff)
         Me.Shapes.Add(noname146_120)
         Me.Shapes.Add(noname30_Stage1MinOn)
         Me.Shapes.Add(noname36_Stage1OffTimer)
         Me.Shapes.Add(noname27_Stage1Is_TimedOut)
         Me.Shapes.Add(noname10_Stage3)
         Me.Shapes.Add(noname15_Off_Stage3Percent)
         Me.Shapes.Add(noname42_Stage3)
         Me.Shapes.Add(noname41_Stage3)
         Me.Shapes.Add(noname40_Stage3)
         Me.Shapes.Add(noname43_Stage3)
         Me.Shapes.Add(noname11_Stage3)
         Me.Shapes.Add(noname32_Stage3)
         ' The eight blocks of the Stage4 row are added to this page together with the rest.
         Me.Shapes.Add(noname92_Stage4)
         Me.Shapes.Add(noname135_Stage4)
         Me.Shapes.Add(noname69_Stage4)
         Me.Shapes.Add(noname127_Stage4_Is_TimedOut)
         Me.Shapes.Add(noname149_Stage4_Is_TimedOut)
         Me.Shapes.Add(noname131_Stage4)
         Me.Shapes.Add(noname145_Stage4)
         Me.Shapes.Add(noname133_Stage4)
         Me.Shapes.Add(noname34_Stage1)
         Me.Shapes.Add(noname17ConstantZero)
         '==============================================================


         'ADJUST the cycle period =====================================

         Dim noname46 As New InternalTimer()
         ' The timer inside the conditional block is set up as in the smaller builders.
         DirectCast(noname46, ISelfResourceManageable).ResourceManagementEnabled = False
         TimerPeriodIndexProperty.AddLinkedProperty(noname46.IndexProperty)

         'link the blocks
         CreateLink(noname26_Stage1PeriodTimer.InputPorts("Period"), noname46.InputPorts("Input"))
         noname46.Bounds = New System.Drawing.Rectangle(312, 192, 96, 48)

         'Add the blocks to the shapes collection
         noname26_Stage1PeriodTimer.Shapes.Add(noname46)

         '=============================================================

         'ADJUST the OFF phase (MinOnTime and MinOffTime)
         Dim OFF1_Timer As New InternalTimer()
         DirectCast(OFF1_Timer, ISelfResourceManageable).ResourceManagementEnabled = False
         TimerPeriodIndexProperty.AddLinkedProperty(OFF1_Timer.IndexProperty)
         Dim noname33_Stage1OffTimer As New Linear()
         Dim noname87_100 As New InternalConstantNumeric()
         Dim noname38_50 As New Limit()
         Dim noname60_Stage1MinOn_divide_By_period As New Divide()
         Dim noname59_Stage1MinOff_divide_By_period As New Divide()
         Dim noname63_0 As New InternalConstantNumeric()
         Dim noname64_100 As New InternalConstantNumeric()
         Dim noname65_Stay_MinOn_by_periodPercent As New Multiply()
         Dim noname12_SubPercent As New Subtract()
         Dim noname13_100 As New InternalConstantNumeric()
         Dim noname17_100 As New InternalConstantNumeric()
         Dim noname66_Stay_MinOn As New Multiply()
         Dim noname8_0 As New InternalConstantNumeric()
         Dim noname58_Stay_Off As New Limit()
         Dim noname34_0 As New InternalConstantNumeric()
         Dim noname14_100 As New InternalConstantNumeric()
         Dim noname24_Null As New Limit()
         Dim noname18_0 As New InternalConstantNumeric()
         Dim noname39_0 As New InternalConstantNumeric()

         'Creating the Links between  blocks
         CreateLink(OFF1_Timer.OutputPorts("Output"), noname33_Stage1OffTimer.InputPorts("Input"))
         CreateLink(noname33_Stage1OffTimer.OutputPorts("Output"), noname38_50.InputPorts("Input"))
         CreateLink(noname87_100.OutputPorts("Output"), noname33_Stage1OffTimer.InputPorts("Y2"))
         ' Same PeriodPercent clamp and output link as in the other builders.
         CreateLink(noname38_50.OutputPorts("Output"), noname26.OutputPorts("PeriodPercent"))
         CreateLink(noname60_Stage1MinOn_divide_By_period.OutputPorts("Output"), noname66_Stay_MinOn.InputPorts("Input1"))
         CreateLink(noname59_Stage1MinOff_divide_By_period.OutputPorts("Output"), noname65_Stay_MinOn_by_periodPercent.InputPorts("Input1"))
         CreateLink(noname63_0.OutputPorts("Output"), noname33_Stage1OffTimer.InputPorts("Y1"))
         CreateLink(noname64_100.OutputPorts("Output"), noname33_Stage1OffTimer.InputPorts("X2"))
         CreateLink(noname65_Stay_MinOn_by_periodPercent.OutputPorts("Output"), noname58_Stay_Off.InputPorts("Input"))
         CreateLink(noname12_SubPercent.OutputPorts("Output"), noname38_50.InputPorts("High"))
         CreateLink(noname13_100.OutputPorts("Output"), noname12_SubPercent.InputPorts("Input1"))
         CreateLink(noname17_100.OutputPorts("Output"), noname65_Stay_MinOn_by_periodPercent.InputPorts("Input2"))
         CreateLink(noname66_Stay_MinOn.OutputPorts("Output"), noname24_Null.InputPorts("Input"))
         CreateLink(noname8_0.OutputPorts("Output"), noname66_Stay_MinOn.InputPorts("Input2"))
         CreateLink(noname58_Stay_Off.OutputPorts("Output"), noname38_50.InputPorts("Low"))
         CreateLink(noname34_0.OutputPorts("Output"), noname58_Stay_Off.InputPorts("High"))
         CreateLink(noname14_100.OutputPorts("Output"), noname58_Stay_Off.InputPorts("Low"))
         CreateLink(noname24_Null.OutputPorts("Output"), noname12_SubPercent.InputPorts("Input2"))
         CreateLink(noname39_0.OutputPorts("Output"), noname24_Null.InputPorts("High"))
         CreateLink(noname18_0.OutputPorts("Output"), noname24_Null.InputPorts("Low"))
         CreateLink(noname26.InputPorts("Period"), noname60_Stage1MinOn_divide_By_period.InputPorts("Input2"))
         CreateLink(noname26.InputPorts("Period"), noname59_Stage1MinOff_divide_By_period.InputPorts("Input2"))
         CreateLink(noname26.InputPorts("Period"), noname33_Stage1OffTimer.InputPorts("X1"))
         CreateLink(noname26.InputPorts("MinOnTime"), noname59_Stage1MinOff_divide_By_period.InputPorts("Input1"))
         CreateLink(noname26.InputPorts("MinOffTime"), noname60_Stage1MinOn_divide_By_period.InputPorts("Input1"))

         'Placing Bounds on the blocks
         OFF1_Timer.Bounds = New System.Drawing.Rectangle(24, 192, 96, 48)
         noname33_Stage1OffTimer.Bounds = New System.Drawing.Rectangle(288, 192, 96, 96)
         noname87_100.SingleValue = 100
         noname87_100.Bounds = New System.Drawing.Rectangle(192, 264, 48, 12)
         noname38_50.Bounds = New System.Drawing.Rectangle(888, 288, 96, 72)
         noname60_Stage1MinOn_divide_By_period.Bounds = New System.Drawing.Rectangle(288, 396, 96, 60)
         noname59_Stage1MinOff_divide_By_period.Bounds = New System.Drawing.Rectangle(288, 516, 96, 60)
         noname63_0.Bounds = New System.Drawing.Rectangle(192, 240, 48, 12)
         noname64_100.Bounds = New System.Drawing.Rectangle(192, 252, 48, 12)
         noname65_Stay_MinOn_by_periodPercent.Bounds = New System.Drawing.Rectangle(420, 516, 96, 60)
         noname12_SubPercent.Bounds = New System.Drawing.Rectangle(708, 312, 96, 60)
         noname13_100.SingleValue = 100
         noname13_100.Bounds = New System.Drawing.Rectangle(552, 336, 48, 12)
         noname17_100.SingleValue = 100
         noname17_100.Bounds = New System.Drawing.Rectangle(336, 588, 48, 12)
         noname66_Stay_MinOn.Bounds = New System.Drawing.Rectangle(420, 396, 96, 60)
         noname8_0.SingleValue = 100
         noname8_0.Bounds = New System.Drawing.Rectangle(336, 468, 48, 12)
         noname58_Stay_Off.Bounds = New System.Drawing.Rectangle(576, 504, 96, 72)
         noname34_0.SingleValue = 100
         noname34_0.Bounds = New System.Drawing.Rectangle(480, 600, 48, 12)
         noname14_100.Bounds = New System.Drawing.Rectangle(480, 588, 48, 12)
         noname24_Null.Bounds = New System.Drawing.Rectangle(576, 396, 96, 72)
         noname18_0.Bounds = New System.Drawing.Rectangle(492, 468, 48, 12)
         noname39_0.SingleValue = 100
         noname39_0.Bounds = New System.Drawing.Rectangle(492, 492, 48, 12)

         noname26.Shapes.Add(OFF1_Timer)
         noname26.Shapes.Add(noname33_Stage1OffTimer)
         noname26.Shapes.Add(noname87_100)
         noname26.Shapes.Add(noname38_50)
         noname26.Shapes.Add(noname60_Stage1MinOn_divide_By_period)
         noname26.Shapes.Add(noname59_Stage1MinOff_divide_By_period)
         noname26.Shapes.Add(noname63_0)
         noname26.Shapes.Add(noname64_100)
         noname26.Shapes.Add(noname65_Stay_MinOn_by_periodPercent)
         noname26.Shapes.Add(noname12_SubPercent)
         noname26.Shapes.Add(noname13_100)
         noname26.Shapes.Add(noname17_100)
         noname26.Shapes.Add(noname66_Stay_MinOn)
         noname26.Shapes.Add(noname8_0)
         noname26.Shapes.Add(noname58_Stay_Off)
         noname26.Shapes.Add(noname34_0)
         noname26.Shapes.Add(noname14_100)
         noname26.Shapes.Add(noname24_Null)
         noname26.Shapes.Add(noname18_0)
         noname26.Shapes.Add(noname39_0)

         '============================================================

         'Stage2==============================================================================================================================================
         'ADJUST the percent of Stage2 here
         Dim noname125_Stage2 As New Multiply()
         ' As in the three-stage builder, noname125 is the Multiply and noname124 is the Divide.
         Dim noname124_Stage2 As New Divide()
         Dim noname126_100 As New InternalConstantNumeric()
         Dim noname90_100 As New InternalConstantNumeric()
         Dim noname88_100 As New InternalConstantNumeric()
         Dim noname89_Stage2Percent As New Modulus()

         'Link these blocks
         CreateLink(noname125_Stage2.OutputPorts("Output"), noname124_Stage2.InputPorts("Input1"))
         CreateLink(noname124_Stage2.OutputPorts("Output"), noname25.OutputPorts("OutPercent"))
         CreateLink(noname126_100.OutputPorts("Output"), noname124_Stage2.InputPorts("Input2"))
         CreateLink(noname90_100.OutputPorts("Output"), noname89_Stage2Percent.InputPorts("Input2"))
         CreateLink(noname88_100.OutputPorts("Output"), noname125_Stage2.InputPorts("Input1"))
         CreateLink(noname89_Stage2Percent.OutputPorts("Output"), noname125_Stage2.InputPorts("Input2"))
         CreateLink(noname25.InputPorts("Input"), noname89_Stage2Percent.InputPorts("Input1"))

         'Bounds
         noname125_Stage2.Bounds = New System.Drawing.Rectangle(312, 144, 96, 60)
         noname124_Stage2.Bounds = New System.Drawing.Rectangle(516, 252, 96, 60)
         ' The band constants are 25 to match the divisor. For Input 60: 60 mod 25 = 10, times 100
         ' = 1000, divided by 25 = 40. Input 100 gives 0, so OutPercent restarts at each multiple
         ' of 25.
         noname126_100.SingleValue = 25
         noname126_100.Bounds = New System.Drawing.Rectangle(372, 384, 48, 12)
         noname90_100.SingleValue = 25
         noname90_100.Bounds = New System.Drawing.Rectangle(84, 348, 48, 12)
         noname88_100.SingleValue = 100
         noname88_100.Bounds = New System.Drawing.Rectangle(84, 168, 48, 12)
         noname89_Stage2Percent.Bounds = New System.Drawing.Rectangle(192, 264, 96, 60)

         'Add to COMPOSITEBLOCK
         noname25.Shapes.Add(noname125_Stage2)
         noname25.Shapes.Add(noname124_Stage2)
         noname25.Shapes.Add(noname126_100)
         noname25.Shapes.Add(noname90_100)
         noname25.Shapes.Add(noname88_100)
         noname25.Shapes.Add(noname89_Stage2Percent)
         '===============================================================================================================================================

      End Sub

      ''' <summary>
      ''' Clone creates a fresh SmartStages with the parameterless constructor, which builds a graph
      ''' and formats outputs for the new instance. It then hands that instance to
      ''' CopyShapeProperties before returning it.
      ''' </summary>
      Public Overrides Function Clone() As Shape
         Dim clonedBlock As New SmartStages

         CopyShapeProperties(clonedBlock)

         Return clonedBlock
      End Function

      ''' <summary>
      ''' Handles every property change of this block. The block state is captured first and
      ''' restored at the end. A stage count change triggers the full deassign, rebuild and assign
      ''' sequence. The output ports are reformatted, and finally the base handler runs with the
      ''' original arguments.
      ''' </summary>
      Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
         ' BlockState is taken from Me before any rebuild so that state.Restore can put it back on
         ' the rebuilt block. Both happen for every property, not only for NumberOfStages.
         Dim state As New BlockState(Me)

         ' The comparison is by reference with the accessor's object, so only the NumberOfStages
         ' entry triggers a rebuild. A change to TimerPeriodIndex goes straight to the formatting
         ' and the base call.
         If prop Is NumberOfStagesProperty Then
            ' Resources are released while the old timers still exist. CreateBlocks then drops
            ' those timers and their links, and AssignResources runs after the three new timers
            ' are linked. Deassigning after the rebuild would act on the new children instead of
            ' the old ones.
            DeassignResources()
            CreateBlocks()
            AssignResources()
         End If

         ' Runs for every property change. After a rebuild, the output ports are the ones the
         ' builder just created with no format assignment, so BooleanFormat is applied here as in
         ' the parameterless constructor.
         For Each port As IOutputPort In Me.OutputPorts
            port.Format = New BooleanFormat()
         Next

         ' Puts the captured state back onto the current block, which may have been rebuilt,
         ' before the base handler sees the change.
         state.Restore(Me)

         ' The base handler is called last, after the rebuild and restore, with the original
         ' property and values.
         MyBase.OnPropertyChanged(prop, oldValue, newValue)
      End Sub

   End Class

End Namespace
