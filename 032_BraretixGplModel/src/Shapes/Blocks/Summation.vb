' Defines a composite math block that keeps a running sum of its Input and a count, built entirely
' from inner blocks wired in CreateBlocks. Reset drives the Select of two switches that choose
' between constant start values and the fed-back sum and count. A timer output, negated by a Not
' block, selects whether each loop takes the new Add result or keeps the previous value. Three
' InternalTimer shapes follow the block's TimerIndex through linked properties, and their interval
' comes from two constants that AssignConstantValues recomputes from TimeBase and TimeInterval.
' Both constructors rebuild the inner network, so the constant fields are set again each time.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Tools

Namespace Shapes.Blocks

   ''' <summary>
   ''' The summation block calculates the sum of the input values
   ''' every time they are sampled. The value of the Reset input
   ''' resets the sum to zero and sets the count to zero when the
   ''' input is sampled and is not zero. Sampling the inputs can
   ''' occur at regular intervals of time.
   ''' </summary>
   <Serializable>
   <ContextualHelpAttribute(159)>
   Public Class Summation
      Inherits CompositeBlock
      Implements ISelfResourceManageable

      Public Overrides ReadOnly Property ProgrammaticName As String
         Get
            Return "Summation"
         End Get
      End Property

      Protected Overrides Function InternalGetImage() As System.Drawing.Image
         Return Shape.GetBlockImage("Summation")
      End Function

      Public Overrides ReadOnly Property Category As BlockCategory
         Get
            Return BlockCategory.Math
         End Get
      End Property

      ''' <summary>
      ''' Looks up the property by name, so the name must match the one added in CreateProperties;
      ''' CreateBlocks links each inner timer's IndexProperty to it.
      ''' </summary>
      <Browsable(False)>
      Public ReadOnly Property TimerIndexProperty As LimitedResourceProperty
         Get
            Return CType(Me.Properties("TimerIndex"), LimitedResourceProperty)
         End Get
      End Property

      ''' <summary>
      ''' Reads and writes the timer index through TimerIndexProperty, to which every inner timer's
      ''' IndexProperty is linked.
      ''' </summary>
      <Browsable(False)>
      Public Property TimerIndex As Integer
         Get
            Return CInt(Me.TimerIndexProperty.Value)
         End Get
         Set(value As Integer)
            Me.TimerIndexProperty.Value = value
         End Set
      End Property

      ''' <summary>
      ''' Backs ISelfResourceManageable.ResourceManagementEnabled; not serialized, so its
      ''' initializer makes it True again on every construction, deserialization included.
      ''' </summary>
      <NonSerialized>
      Private m_ResourceManagementEnabled As Boolean = True

      Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
         Get
            Return Me.m_ResourceManagementEnabled
         End Get
         Set(value As Boolean)
            Me.m_ResourceManagementEnabled = value
         End Set
      End Property

      <Browsable(False)>
      Public ReadOnly Property TimeBaseProperty As IntegerProperty
         Get
            Return CType(Me.Properties("TimeBase"), IntegerProperty)
         End Get
      End Property

      ''' <summary>
      ''' Kept as an integer in TimeBaseProperty starting at 0; the timers' metadata text names 0 as
      ''' Second.
      ''' </summary>
      <DCDescription("Summation_TimeBase_DescriptionAttribute")>
      <DCCategory("General_CategoryAttribute_Design")>
      <DefaultValue(GetType(TimeBase), "Second")>
      Public Property TimeBase As TimeBase
         Get
            Return CType(Me.TimeBaseProperty.Value, TimeBase)
         End Get
         Set(value As TimeBase)
            Me.TimeBaseProperty.Value = value
         End Set
      End Property

      <Browsable(False)>
      Public ReadOnly Property TimeIntervalProperty As IntegerProperty
         Get
            Return CType(Me.Properties("TimeInterval"), IntegerProperty)
         End Get
      End Property

      <DCDescription("Summation_TimeInterval_DescriptionAttribute")>
      <DCCategory("General_CategoryAttribute_Design")>
      <DefaultValue(30)>
      Public Property TimeInterval As Integer
         Get
            Return CInt(Me.TimeIntervalProperty.Value)
         End Get
         Set(value As Integer)
            ' Negative intervals throw before reaching the property; zero is accepted.
            If value < 0 Then
               Throw New ArgumentException(My.Resources.Model_Strings.Summation_TimeInterval_GreaterThanZero)
            End If
            Me.TimeIntervalProperty.Value = value
         End Set
      End Property

      Public Overrides ReadOnly Property ExtraInformation As String
         Get
            ' Appends the description text of the current TimeBase member, obtained through
            ' EnumTools.
            Return "TimeBase: " + EnumTools.GetEnumMemberDescription(GetType(TimeBase), Me.TimeBase)
         End Get
      End Property

      ''' <summary>
      ''' The inner network is built right after the base constructor, so the properties
      ''' CreateBlocks reads by name must already exist then.
      ''' </summary>
      Public Sub New()
         MyBase.New()
         Me.CreateBlocks()
      End Sub

      ''' <summary>
      ''' Deserialization also rebuilds the inner shapes from scratch instead of restoring them,
      ''' which lets the constant fields stay NonSerialized.
      ''' </summary>
      Protected Sub New(info As SerializationInfo, context As StreamingContext)
         MyBase.New(info, context)
         Me.CreateBlocks()
      End Sub

      ''' <summary>
      ''' Registers the three properties the typed accessors look up by name: TimerIndex as a
      ''' limited resource of type InternalTimerResource, TimeBase with 0 and TimeInterval with 30.
      ''' </summary>
      Protected Overrides Sub CreateProperties()
         Me.Properties.Add(New LimitedResourceProperty("TimerIndex", GetType(InternalTimerResource)))
         Me.Properties.Add(New IntegerProperty("TimeBase", 0, 0))
         Me.Properties.Add(New IntegerProperty("TimeInterval", 30, 30))
      End Sub

      ''' <summary>
      ''' Builds and wires the inner network. The constants must be stored in m_InternalConstant3
      ''' and m_InternalConstant4 before the final AssignConstantValues call, or their values stay
      ''' at 30.
      ''' </summary>
      Public Sub CreateBlocks()
         Me.PageSize = New Size(1100, 850)

         Dim timer As New InternalTimer()
         ' Each inner timer has its own resource management switched off and follows this block's
         ' TimerIndex through a linked property instead.
         CType(timer, ISelfResourceManageable).ResourceManagementEnabled = False
         Me.TimerIndexProperty.AddLinkedProperty(timer.IndexProperty)
         Dim orBlock As New [Or]()
         Dim ifEnabled As New SimpleConditionalBlock()
         Dim invert As New [Not]()
         Dim accumulatorAdd As New Add()
         Dim accumulatorSwitch As New [Switch]()
         Dim resetSwitch As New [Switch]()
         Dim accumulatorA0 As New InternalConstantNumeric()
         Dim counterSwitch As New [Switch]()
         Dim counterA0 As New InternalConstantNumeric()
         Dim counterSwitch2 As New [Switch]()
         Dim counterAdd As New Add()
         Dim counterA1 As New InternalConstantNumeric()
         Dim ifNotReset As New SimpleConditionalBlock()
         Dim timerExplanation As New TextShape()
         Dim fbContainer As New SimpleCompositeBlock()

         ' These exported ports are the block's outside interface; the links below reach them by
         ' these names through Me.InputPorts and Me.OutputPorts.
         Me.CreateExportedInput("Input", PortType.Numeric, New Point(156, 216))
         Me.CreateExportedInput("Reset", PortType.Numeric, New Point(156, 432))
         Me.CreateExportedOutput("Output", PortType.Numeric, New Point(996, 312))
         Me.CreateExportedOutput("Count", PortType.Numeric, New Point(996, 528))

         fbContainer.CreateExportedInput("FbIn", PortType.Numeric, New Point(12, 72))
         fbContainer.CreateExportedOutput("Output", PortType.Numeric, New Point(204, 72))
         fbContainer.CreateExportedOutput("FbOut", PortType.Numeric, New Point(204, 120))

         ' The negated timer output drives the Select of resetSwitch and counterSwitch2, and also
         ' enables ifEnabled through the Or with Reset.
         CreateLink(timer.OutputPorts("Output"), invert.InputPorts("Input"))
         CreateLink(orBlock.OutputPorts("Output"), ifEnabled.InputPorts("Enabled"))
         CreateLink(invert.OutputPorts("Output"), orBlock.InputPorts("Input2"))
         CreateLink(invert.OutputPorts("Output"), resetSwitch.InputPorts("Select"))
         CreateLink(invert.OutputPorts("Output"), counterSwitch2.InputPorts("Select"))
         ' Accumulator loop: accumulatorSwitch's output goes to Output, back into accumulatorAdd
         ' and into resetSwitch's Off input, and resetSwitch's output returns to
         ' accumulatorSwitch's Off input. A pass thus either takes Input plus the previous sum or
         ' keeps the previous sum, while Reset on accumulatorSwitch's Select swaps in
         ' accumulatorA0.
         CreateLink(accumulatorAdd.OutputPorts("Output"), resetSwitch.InputPorts("On"))
         CreateLink(accumulatorSwitch.OutputPorts("Output"), accumulatorAdd.InputPorts("Input2"))
         CreateLink(accumulatorSwitch.OutputPorts("Output"), Me.OutputPorts("Output"))
         CreateLink(accumulatorSwitch.OutputPorts("Output"), resetSwitch.InputPorts("Off"))
         CreateLink(resetSwitch.OutputPorts("Output"), accumulatorSwitch.InputPorts("Off"))
         CreateLink(accumulatorA0.OutputPorts("Output"), accumulatorSwitch.InputPorts("On"))
         ' Counter loop of the same shape: counterAdd adds counterA1, set to 1, to the previous
         ' count, and Reset on counterSwitch's Select swaps in counterA0.
         CreateLink(counterSwitch.OutputPorts("Output"), counterAdd.InputPorts("Input2"))
         CreateLink(counterSwitch.OutputPorts("Output"), Me.OutputPorts("Count"))
         CreateLink(counterSwitch.OutputPorts("Output"), counterSwitch2.InputPorts("Off"))
         CreateLink(counterA0.OutputPorts("Output"), counterSwitch.InputPorts("On"))
         CreateLink(counterSwitch2.OutputPorts("Output"), counterSwitch.InputPorts("Off"))
         CreateLink(counterAdd.OutputPorts("Output"), counterSwitch2.InputPorts("On"))
         CreateLink(counterA1.OutputPorts("Output"), counterAdd.InputPorts("Input1"))
         ' FbOut is fed back into FbIn of the same container. Inside, FbOut carries the constant 1
         ' and Output is the Not of FbIn. Output enables ifNotReset, and the timerExplanation note
         ' asks for this part to run before the rest in place of a Startup block.
         CreateLink(fbContainer.OutputPorts("FbOut"), fbContainer.InputPorts("FbIn"))
         CreateLink(fbContainer.OutputPorts("Output"), ifNotReset.InputPorts("Enabled"))
         CreateLink(Me.InputPorts("Input"), accumulatorAdd.InputPorts("Input1"))
         CreateLink(Me.InputPorts("Reset"), orBlock.InputPorts("Input1"))
         CreateLink(Me.InputPorts("Reset"), counterSwitch.InputPorts("Select"))
         CreateLink(Me.InputPorts("Reset"), accumulatorSwitch.InputPorts("Select"))

         ' Metadata text for the TimeBase setting, mapping Second, Minute and Hour to 0, 1 and 2.
         timer.Description = "Prop:Name=TimeBase;" & Environment.NewLine &
            "DefaultValue=Second;" & Environment.NewLine &
            "Description=Time base for the sampling interval;" & Environment.NewLine &
            "Browsable=True;" & Environment.NewLine &
            "DataType=Enum:TimeBase(Second:0, Minute:1, Hour:2);" & Environment.NewLine &
            "LinkType=Conditional;" & Environment.NewLine &
            "Condition=" & Environment.NewLine
         timer.Bounds = New Rectangle(156, 696, 108, 48)
         orBlock.Bounds = New Rectangle(456, 636, 96, 60)
         ifEnabled.PageSize = New Size(1100, 850)
         ifEnabled.Bounds = New Rectangle(612, 636, 156, 48)
         invert.Bounds = New Rectangle(300, 696, 96, 48)
         accumulatorAdd.Bounds = New Rectangle(828, 192, 96, 60)
         accumulatorSwitch.Bounds = New Rectangle(672, 288, 96, 72)
         resetSwitch.Bounds = New Rectangle(456, 300, 96, 72)
         accumulatorA0.Bounds = New Rectangle(588, 276, 48, 12)
         counterSwitch.Bounds = New Rectangle(672, 504, 96, 72)
         counterA0.Bounds = New Rectangle(588, 492, 48, 12)
         counterSwitch2.Bounds = New Rectangle(456, 516, 96, 72)
         counterAdd.Bounds = New Rectangle(828, 408, 96, 60)
         counterA1.SingleValue = 1F
         counterA1.Bounds = New Rectangle(756, 432, 48, 12)
         ifNotReset.PageSize = New Size(1100, 850)
         ifNotReset.Bounds = New Rectangle(168, 84, 156, 48)
         timerExplanation.Text = "Be sure this is executed before the rest." & Environment.NewLine &
            "The Startup block is not used because if the" & Environment.NewLine &
            "summation block is used inside a conditional block," & Environment.NewLine &
            "the startup block will always output 0 the the " & Environment.NewLine &
            "conditional block is not called on the first loop."
         timerExplanation.Bounds = New Rectangle(24, 12, 216, 60)
         fbContainer.PageSize = New Size(1100, 850)
         fbContainer.Bounds = New Rectangle(24, 84, 96, 60)

         Me.Shapes.Add(timer)
         Me.Shapes.Add(orBlock)
         Me.Shapes.Add(ifEnabled)
         Me.Shapes.Add(invert)
         Me.Shapes.Add(accumulatorAdd)
         Me.Shapes.Add(accumulatorSwitch)
         Me.Shapes.Add(resetSwitch)
         Me.Shapes.Add(accumulatorA0)
         Me.Shapes.Add(counterSwitch)
         Me.Shapes.Add(counterA0)
         Me.Shapes.Add(counterSwitch2)
         Me.Shapes.Add(counterAdd)
         Me.Shapes.Add(counterA1)
         Me.Shapes.Add(ifNotReset)
         Me.Shapes.Add(timerExplanation)
         Me.Shapes.Add(fbContainer)

         ' timer2 sits inside ifEnabled, so it runs only when the Or of Reset and the negated
         ' timer output enables that block; its Input is the interval constant.
         Dim timer2 As New InternalTimer()
         CType(timer2, ISelfResourceManageable).ResourceManagementEnabled = False
         Me.TimerIndexProperty.AddLinkedProperty(timer2.IndexProperty)

         Dim internalConstantA3 As New InternalConstantNumeric()
         ' Kept in a field so AssignConstantValues can rewrite the interval when TimeBase or
         ' TimeInterval changes.
         Me.m_InternalConstant3 = internalConstantA3
         CreateLink(internalConstantA3.OutputPorts("Output"), timer2.InputPorts("Input"))

         timer2.Description = "Prop:Name=TimeBase;" & Environment.NewLine &
            "DefaultValue=Second;" & Environment.NewLine &
            "Description=Time base for the sampling interval;" & Environment.NewLine &
            "Browsable=True;" & Environment.NewLine &
            "DataType=Enum:TimeBase(Second:0, Minute:1, Hour:2);" & Environment.NewLine &
            "LinkType=Conditional;" & Environment.NewLine &
            "Condition=" & Environment.NewLine
         timer2.Bounds = New Rectangle(504, 132, 108, 48)

         ' Starts at 30, the TimeInterval default; AssignConstantValues overwrites it with the
         ' scaled value.
         internalConstantA3.SingleValue = 30
         ' Metadata condition describing the same scaling that AssignConstantValues applies in
         ' code.
         internalConstantA3.Description = "Prop:Name=TimeInterval;" & Environment.NewLine &
            "DefaultValue=30;" & Environment.NewLine &
            "Description=Sampling time interval;" & Environment.NewLine &
            "Browsable=True;" & Environment.NewLine &
            "DataType=Integer;" & Environment.NewLine &
            "LinkType=Conditional;" & Environment.NewLine &
            "Condition=" & Environment.NewLine &
            "If Me.TimeBase = TimeBase.Second Then" & Environment.NewLine &
            "    <varName>.Value = TimeInterval" & Environment.NewLine &
            "ElseIf Me.TimeBase = TimeBase.Minute Then" & Environment.NewLine &
            "    <varName>.Value = 60 * TimeInterval" & Environment.NewLine &
            "ElseIf Me.TimeBase = TimeBase.Hour Then" & Environment.NewLine &
            "    <varName>.Value = 3600 * TimeInterval" & Environment.NewLine &
            "End If" & Environment.NewLine
         internalConstantA3.Bounds = New Rectangle(408, 156, 48, 12)

         ifEnabled.Shapes.Add(timer2)
         ifEnabled.Shapes.Add(internalConstantA3)

         ' timer3 is a second copy inside ifNotReset, which fbContainer's Output enables, with its
         ' own interval constant kept in m_InternalConstant4.
         Dim timer3 As New InternalTimer()
         CType(timer3, ISelfResourceManageable).ResourceManagementEnabled = False
         Me.TimerIndexProperty.AddLinkedProperty(timer3.IndexProperty)

         Dim internalConstantA4 As New InternalConstantNumeric()
         Me.m_InternalConstant4 = internalConstantA4
         CreateLink(internalConstantA4.OutputPorts("Output"), timer3.InputPorts("Input"))

         timer3.Bounds = New Rectangle(504, 132, 108, 48)
         internalConstantA4.SingleValue = 30
         internalConstantA4.Description = "Prop:Name=TimeInterval;" & Environment.NewLine &
            "DefaultValue=30;" & Environment.NewLine &
            "Description=Sampling time interval;" & Environment.NewLine &
            "Browsable=True;" & Environment.NewLine &
            "DataType=Integer;" & Environment.NewLine &
            "LinkType=Conditional;" & Environment.NewLine &
            "Condition=" & Environment.NewLine &
            "If Me.TimeBase = TimeBase.Second Then" & Environment.NewLine &
            "    <varName>.Value = TimeInterval" & Environment.NewLine &
            "ElseIf Me.TimeBase = TimeBase.Minute Then" & Environment.NewLine &
            "    <varName>.Value = 60 * TimeInterval" & Environment.NewLine &
            "ElseIf Me.TimeBase = TimeBase.Hour Then" & Environment.NewLine &
            "    <varName>.Value = 3600 * TimeInterval" & Environment.NewLine &
            "End If" & Environment.NewLine
         internalConstantA4.Bounds = New Rectangle(408, 156, 48, 12)

         ifNotReset.Shapes.Add(timer3)
         ifNotReset.Shapes.Add(internalConstantA4)

         ' Inner wiring of fbContainer: fbIn, set to 1, feeds FbOut, and fbInInvert negates FbIn
         ' into Output.
         Dim fbIn As New InternalConstantNumeric()
         Dim fbInInvert As New [Not]()
         CreateLink(fbIn.OutputPorts("Output"), fbContainer.OutputPorts("FbOut"))
         CreateLink(fbInInvert.OutputPorts("Output"), fbContainer.OutputPorts("Output"))
         CreateLink(fbContainer.InputPorts("FbIn"), fbInInvert.InputPorts("Input"))
         fbIn.SingleValue = 1
         fbIn.Bounds = New Rectangle(132, 120, 48, 12)
         fbInInvert.Bounds = New Rectangle(84, 48, 96, 48)
         fbContainer.Shapes.Add(fbIn)
         fbContainer.Shapes.Add(fbInInvert)

         ' Applies the current TimeBase and TimeInterval to both interval constants now that both
         ' fields are set.
         AssignConstantValues()
      End Sub

      ''' <summary>
      ''' The new instance's constructor creates fresh inner shapes, and only the shape properties
      ''' are copied onto it; this instance's inner shapes are not copied.
      ''' </summary>
      Public Overrides Function Clone() As Shape
         Dim summationCloned As New Summation()
         Me.CopyShapeProperties(summationCloned)
         Return summationCloned
      End Function

      ''' <summary>
      ''' Recomputes the timer intervals whenever TimeBase or TimeInterval changes, before the base
      ''' class handles the change.
      ''' </summary>
      Protected Overrides Sub OnPropertyChanged(prop As ShapeProperty, oldValue As Object, newValue As Object)
         If prop Is Me.TimeBaseProperty OrElse prop Is Me.TimeIntervalProperty Then
            AssignConstantValues()
         End If
         MyBase.OnPropertyChanged(prop, oldValue, newValue)
      End Sub

      ''' <summary>
      ''' Scales TimeInterval by 1, 60 or 3600 according to TimeBase and writes the result to both
      ''' timer constants. Example: TimeInterval 30 with Minute gives 60 × 30 = 1800, and with Hour
      ''' gives 3600 × 30 = 108000. A TimeBase outside these three leaves the constants as they are,
      ''' and nothing happens before CreateBlocks has set the fields.
      ''' </summary>
      Private Sub AssignConstantValues()
         If Me.m_InternalConstant3 IsNot Nothing Then
            If Me.TimeBase = Braretix.Gpl.Model.Shapes.Blocks.TimeBase.Second Then
               Me.m_InternalConstant3.SingleValue = Me.TimeInterval
               Me.m_InternalConstant4.SingleValue = Me.TimeInterval
            ElseIf Me.TimeBase = Braretix.Gpl.Model.Shapes.Blocks.TimeBase.Minute Then
               Me.m_InternalConstant3.SingleValue = 60 * Me.TimeInterval
               Me.m_InternalConstant4.SingleValue = 60 * Me.TimeInterval
            ElseIf Me.TimeBase = Braretix.Gpl.Model.Shapes.Blocks.TimeBase.Hour Then
               Me.m_InternalConstant3.SingleValue = 3600 * Me.TimeInterval
               Me.m_InternalConstant4.SingleValue = 3600 * Me.TimeInterval
            End If
         End If
      End Sub

      ''' <summary>
      ''' Not serialized; both constructors set them again through CreateBlocks.
      ''' </summary>
      <NonSerialized>
      Private m_InternalConstant3 As InternalConstantNumeric

      <NonSerialized>
      Private m_InternalConstant4 As InternalConstantNumeric

   End Class
End Namespace
