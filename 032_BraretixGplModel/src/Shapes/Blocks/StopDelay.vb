' Builds a composite Stop Delay block whose Output is Input OR the inner timer's output, so the
' output can stay on after Input turns off. CreateBlocks assembles the inner blocks, wires them to
' the exported Input, Delay and Enable ports, and is called from both constructors. It then
' applies the time-base factor and a RemTime format. One factor constant, kept in
' m_InternalConstant3 and linked to a second constant, scales Delay before the conditional timer
' and divides the value sent to RemTime. OnPropertyChanged recomputes the factor whenever TimeBase
' changes.
Option Explicit On
Option Infer Off
Option Strict On

Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Configuration
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Units
Namespace Shapes.Blocks

	''' <summary>
	''' Serializable composite block that supplies one timer index, through InternalTimerIndex, to
	''' both of its inner timers.
	''' </summary>
	<Serializable()> _
	<ContextualHelp(175)> _
	Public Class StopDelay
		Inherits CompositeBlock
		Implements ISelfResourceManageable
		Implements IInternalTimerUser

		''Generated block
		<NonSerialized()> _
		Private m_InternalConstant3 As InternalConstantNumeric

#Region "Editing support routines"
		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				Return "Stop Delay"
			End Get
		End Property

		'Shape images.
		Protected Overrides Function InternalGetImage() As Image
			Return Shape.GetBlockImage("StopDelay")
		End Function

		'Shape category.
		Public Overrides ReadOnly Property Category() As BlockCategory
			Get
				Return BlockCategory.Time
			End Get
		End Property
#End Region '#Region "Editing support routines"

#Region "Configuration"

		''Constructors.
		Public Sub New()
			MyBase.New()
			' The inner graph and exported ports must exist before the formats below are set,
			' because Output and RemTime are created by CreateBlocks.
			CreateBlocks()
			'Give a default value to the selected property.
			Me.Width = 120
			' These assignments override the format that AssignTimePortFormats(True) may have set
			' inside CreateBlocks: port 0 becomes boolean and RemTime shows seconds.
			Me.OutputPorts(0).Format = New BooleanFormat()
			Me.OutputPorts("RemTime").Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.Seconds)
		End Sub

		''' <summary>
		''' Restores the saved state and then rebuilds the non-serialized inner graph. Existing
		''' formats are not forced here.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
			''Generated code
			CreateBlocks()
		End Sub

		''Create properties, which can be shown in the property browser.
		Protected Overrides Sub CreateProperties()
			' The timer index is a limited resource of type InternalTimerResource and is shared by
			' the inner timers through linked properties.
			Properties.Add(New LimitedResourceProperty("InternalTimerIndex", GetType(InternalTimerResource)))
			Properties.Add(New IntegerProperty("TimeBase", 0, 0))
		End Sub

		''Generated code
		Public Sub CreateBlocks()
			Me.PageSize = New Size(1100, 850)

			Dim InternalTimer1 As InternalTimer = New InternalTimer()
			Dim InternalTimer11 As ISelfResourceManageable = InternalTimer1
			' Resource management is switched off on this inner timer, whose index comes from the
			' linked InternalTimerIndex property instead.
			InternalTimer11.ResourceManagementEnabled = False

			Me.InternalTimerIndexProperty.AddLinkedProperty(InternalTimer1.IndexProperty)
			Dim SimpleConditionalBlock1 As SimpleConditionalBlock = New SimpleConditionalBlock()
			Dim Not1 As [Not] = New [Not]()
			Dim Or1 As [Or] = New [Or]()
			Dim Switch1 As Switch = New Switch()
			Dim InternalConstantNumeric1 As InternalConstantNumeric = New InternalConstantNumeric()
			Dim And1 As [And] = New [And]()
			Dim FallingEdge1 As FallingEdge = New FallingEdge()
			Dim Or2 As [Or] = New [Or]()
			Dim InternalConstantNumeric2 As InternalConstantNumeric = New InternalConstantNumeric()
			Dim Switch2 As Switch = New Switch()
			Dim InternalConstantNumeric3 As InternalConstantNumeric = New InternalConstantNumeric()
			Dim Divide1 As Divide = New Divide()
			' The Points only position the exported ports on the 1100 x 850 page.
			Me.CreateExportedInput("Input", PortType.Numeric, New Point(24, 576))
			Me.CreateExportedInput("Delay", PortType.Numeric, New Point(24, 204))
			Me.CreateExportedInput("Enable", PortType.Numeric, New Point(24, 312))
			Me.CreateExportedOutput("Output", PortType.Numeric, New Point(924, 564))
			Me.CreateExportedOutput("RemTime", PortType.Numeric, New Point(984, 396))
			' The conditional block's own Delay input is multiplied by the factor before it
			' reaches InternalTimer2.
			SimpleConditionalBlock1.CreateExportedInput("Delay", PortType.Numeric, New Point(108, 216))
			' Output is Or2(InternalTimer1.Output, Input), so it is on while Input is on or while
			' the timer output is on.
			Block.CreateLink(InternalTimer1.OutputPorts("Output"), Or2.InputPorts("Input1"))
			Block.CreateLink(InternalTimer1.OutputPorts("Output"), Switch2.InputPorts("On"))
			' Not Enable selects Switch1 and feeds Or1. Or1 also takes Enable AND
			' FallingEdge(Input). As a result, the conditional block is enabled while Enable is
			' off, or when Enable is on and Input falls.
			Block.CreateLink(Not1.OutputPorts("Output"), Switch1.InputPorts("Select"))
			Block.CreateLink(Not1.OutputPorts("Output"), Or1.InputPorts("Input1"))
			Block.CreateLink(Or1.OutputPorts("Output"), SimpleConditionalBlock1.InputPorts("Enabled"))
			' Switch1, selected by Not Enable, picks InternalConstantNumeric1 (On) or the exported
			' Delay (Off) as the conditional block's delay.
			Block.CreateLink(Switch1.OutputPorts("Output"), SimpleConditionalBlock1.InputPorts("Delay"))
			Block.CreateLink(InternalConstantNumeric1.OutputPorts("Output"), Switch1.InputPorts("On"))
			Block.CreateLink(And1.OutputPorts("Output"), Or1.InputPorts("Input2"))
			Block.CreateLink(FallingEdge1.OutputPorts("Output"), And1.InputPorts("Input2"))
			Block.CreateLink(Or2.OutputPorts("Output"), Me.OutputPorts("Output"))
			Block.CreateLink(InternalConstantNumeric2.OutputPorts("Output"), Switch2.InputPorts("Off"))
			' RemTime is Switch2's output divided by InternalConstantNumeric3. Enable chooses
			' whether Switch2 passes the timer output or InternalConstantNumeric2. For example,
			' with Hour the divisor is 3600, so 7200 becomes 2.
			Block.CreateLink(Switch2.OutputPorts("Output"), Divide1.InputPorts("Input1"))
			Block.CreateLink(InternalConstantNumeric3.OutputPorts("Output"), Divide1.InputPorts("Input2"))
			Block.CreateLink(Divide1.OutputPorts("Output"), Me.OutputPorts("RemTime"))
			Block.CreateLink(Me.InputPorts("Input"), Or2.InputPorts("Input2"))
			Block.CreateLink(Me.InputPorts("Input"), FallingEdge1.InputPorts("Input"))
			Block.CreateLink(Me.InputPorts("Delay"), Switch1.InputPorts("Off"))
			Block.CreateLink(Me.InputPorts("Enable"), Not1.InputPorts("Input"))
			Block.CreateLink(Me.InputPorts("Enable"), And1.InputPorts("Input1"))
			Block.CreateLink(Me.InputPorts("Enable"), Switch2.InputPorts("Select"))
			InternalTimer1.Bounds = New Rectangle(492, 480, 108, 48)
			InternalTimer1.Name = "Internal Timer"
			SimpleConditionalBlock1.PageSize = New Size(1100, 850)
			SimpleConditionalBlock1.Bounds = New Rectangle(600, 168, 144, 60)
			Not1.Bounds = New Rectangle(288, 288, 96, 48)
			Or1.Bounds = New Rectangle(444, 288, 96, 60)
			Switch1.Bounds = New Rectangle(444, 168, 96, 72)
			InternalConstantNumeric1.Bounds = New Rectangle(360, 192, 48, 12)
			And1.Bounds = New Rectangle(288, 384, 96, 60)
			FallingEdge1.PageSize = New Size(1100, 850)
			FallingEdge1.Bounds = New Rectangle(132, 480, 96, 48)
			Or2.Bounds = New Rectangle(768, 540, 96, 60)
			InternalConstantNumeric2.Bounds = New Rectangle(600, 408, 48, 12)
			Switch2.Bounds = New Rectangle(672, 372, 96, 72)
			' The divisor starts at 1, which matches Second. Through the link to
			' m_InternalConstant3, AssignConstantValues changes it later.
			InternalConstantNumeric3.SingleValue = 1.0!
			InternalConstantNumeric3.Bounds = New Rectangle(756, 408, 48, 12)
			Divide1.Bounds = New Rectangle(828, 372, 96, 60)
			Me.Shapes.Add(InternalTimer1)
			Me.Shapes.Add(SimpleConditionalBlock1)
			Me.Shapes.Add(Not1)
			Me.Shapes.Add(Or1)
			Me.Shapes.Add(Switch1)
			Me.Shapes.Add(InternalConstantNumeric1)
			Me.Shapes.Add(And1)
			Me.Shapes.Add(FallingEdge1)
			Me.Shapes.Add(Or2)
			Me.Shapes.Add(InternalConstantNumeric2)
			Me.Shapes.Add(Switch2)
			Me.Shapes.Add(InternalConstantNumeric3)
			Me.Shapes.Add(Divide1)
			' The conditional block contains a second timer linked to the same index, fed by Delay
			' × factor.
			Dim InternalTimer2 As InternalTimer = New InternalTimer()
			Dim InternalTimer21 As ISelfResourceManageable = InternalTimer2
			InternalTimer21.ResourceManagementEnabled = False

			Me.InternalTimerIndexProperty.AddLinkedProperty(InternalTimer2.IndexProperty)
			Dim InternalConstantNumeric11 As InternalConstantNumeric = New InternalConstantNumeric()
			Me.m_InternalConstant3 = InternalConstantNumeric11
			' Through this link, one value serves as both the multiplier and the RemTime divisor.
			Me.m_InternalConstant3.ValueProperty.AddLinkedProperty(InternalConstantNumeric3.ValueProperty)
			Dim Multiply1 As Multiply = New Multiply()
			' Multiply1 computes Delay × factor. For example, Delay 3 with Minute gives 3 × 60 =
			' 180 at InternalTimer2's input.
			Block.CreateLink(InternalConstantNumeric11.OutputPorts("Output"), Multiply1.InputPorts("Input2"))
			Block.CreateLink(Multiply1.OutputPorts("Output"), InternalTimer2.InputPorts("Input"))
			Block.CreateLink(SimpleConditionalBlock1.InputPorts("Delay"), Multiply1.InputPorts("Input1"))
			InternalTimer2.Bounds = New Rectangle(492, 192, 108, 48)
			InternalTimer2.Name = "Internal Timer"
			InternalConstantNumeric11.SingleValue = 1.0!
			InternalConstantNumeric11.Bounds = New Rectangle(240, 228, 48, 12)
			'Link condition for InternalConstantNumeric11 ValueProperty
			InternalConstantNumeric11.Description = "Prop:Name=TimeBase;" & Environment.NewLine & "DefaultValue=Second;" & Environment.NewLine & "Description=Time base for the delay input;" & Environment.NewLine & "Browsable=True;" & Environment.NewLine & "DataType=Enum:TimeBase(Second:0, Minute:1, Hour:2);" & Environment.NewLine & "LinkType=Conditional;" & Environment.NewLine & "Condition=" & Environment.NewLine & "If Me.TimeBase = TimeBase.Second Then" & Environment.NewLine & "    <varName>.Value = 1" & Environment.NewLine & "ElseIf Me.TimeBase = TimeBase.Minute Then" & Environment.NewLine & "    <varName>.Value = 60" & Environment.NewLine & "ElseIf Me.TimeBase = TimeBase.Hour Then" & Environment.NewLine & "    <varName>.Value = 3600" & Environment.NewLine & "End If"
			Multiply1.Bounds = New Rectangle(324, 192, 96, 60)
			SimpleConditionalBlock1.Shapes.Add(InternalTimer2)
			SimpleConditionalBlock1.Shapes.Add(InternalConstantNumeric11)
			SimpleConditionalBlock1.Shapes.Add(Multiply1)

			''custom code
			AssignConstantValues()
			' Passing True keeps an existing RemTime format and fills one in only when none is
			' set.
			AssignTimePortFormats(True)
		End Sub
		''' <summary>
		''' The copy gets its own inner graph from its constructor, and CopyShapeProperties then
		''' applies this block's property values to it.
		''' </summary>
		Public Overrides Function Clone() As Shape
			Dim stopDelay As New StopDelay()
			Me.CopyShapeProperties(stopDelay)
			Return stopDelay
		End Function

		''' <summary>
		''' Maps TimeBase to the matching RemTime unit: Seconds, Minutes or Hours. An unrecognised
		''' value leaves the format untouched.
		''' </summary>
		Private Sub AssignTimePortFormats(onlyIfNotSet As Boolean)
			Dim remTimePort As ExportedOutputPort = DirectCast(Me.OutputPorts("RemTime"), ExportedOutputPort)
			If remTimePort Is Nothing Then Return
			' When onlyIfNotSet is False, the format is replaced even if one already exists.
			If onlyIfNotSet AndAlso remTimePort.Format IsNot Nothing Then Return
			Select Case Me.TimeBase
				Case TimeBase.Second
					remTimePort.Format = New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.Seconds)
				Case TimeBase.Minute
					remTimePort.Format = New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.Minutes)
				Case TimeBase.Hour
					remTimePort.Format = New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.Hours)
			End Select
		End Sub
		''' <summary>
		''' Only TimeBase changes are handled here. The factor is recomputed every time, and the
		''' port format is forced only when not deserializing, so a loaded format survives. All
		''' changes are then passed to the base handler.
		''' </summary>
		Protected Overrides Sub OnPropertyChanged(prop As ShapeProperty, oldValue As Object, newValue As Object)
			If prop Is Me.TimeBaseProperty Then
				Me.AssignConstantValues()
				If Not Me.Deserializing Then AssignTimePortFormats(False)
			End If
			MyBase.OnPropertyChanged(prop, oldValue, newValue)
		End Sub

		Private Sub AssignConstantValues()
			' The field is still Nothing before CreateBlocks runs, so such calls do nothing.
			' CreateBlocks applies the factor itself afterwards.
			If Me.m_InternalConstant3 Is Nothing Then Return
			' Factors are Second 1, Minute 60 and Hour 3600. Other values leave the last factor.
			Select Case Me.TimeBase
				Case TimeBase.Second
					Me.m_InternalConstant3.SingleValue = 1
				Case TimeBase.Minute
					Me.m_InternalConstant3.SingleValue = 60
				Case TimeBase.Hour
					Me.m_InternalConstant3.SingleValue = 3600
			End Select
		End Sub

#End Region '#Region "Configuration"

#Region "Properties"

		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property InternalTimerIndexProperty() As LimitedResourceProperty
			Get
				Return DirectCast(Me.Properties("InternalTimerIndex"), LimitedResourceProperty)
			End Get
		End Property

		<System.ComponentModel.Browsable(False)> _
		Public Property InternalTimerIndex() As Integer Implements IInternalTimerUser.InternalTimerIndex
			Get
				' Reads the linked index property's value and converts it with CInt.
				Return CInt(Me.InternalTimerIndexProperty.Value)
			End Get
			Set(value As Integer)
				Me.InternalTimerIndexProperty.Value = value
			End Set
		End Property

		<NonSerialized()> _
		Private m_ResourceManagementEnabled As Boolean = True
		''' <summary>
		''' The property is Private, so only callers that use the ISelfResourceManageable interface
		''' can reach it.
		''' </summary>
		Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
			Get
				Return Me.m_ResourceManagementEnabled
			End Get
			Set(value As Boolean)
				Me.m_ResourceManagementEnabled = value
			End Set
		End Property

		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property TimeBaseProperty() As IntegerProperty
			Get
				Return DirectCast(Me.Properties("TimeBase"), IntegerProperty)
			End Get
		End Property

		<DCDescriptionAttribute("StopDelay_TimeBase_DescriptionAttribute")> _
		<DCCategoryAttribute("General_CategoryAttribute_Design")> _
		<System.ComponentModel.DefaultValue(GetType(TimeBase), "Second")> _
		Public Property TimeBase() As TimeBase
			Get
				' Reads the stored integer and casts it to the enum. The setter writes into the
				' same property that OnPropertyChanged compares against.
				Return CType(Me.TimeBaseProperty.Value, TimeBase)
			End Get
			Set(ByVal value As TimeBase)
				Me.TimeBaseProperty.Value = value
			End Set
		End Property

		Public Overrides ReadOnly Property ExtraInformation As String
			Get
				' Returns "TimeBase: " followed by the description of the current TimeBase member.
				Return "TimeBase: " & EnumTools.GetEnumMemberDescription(GetType(TimeBase), Me.TimeBase)
			End Get
		End Property

#End Region '#Region "Properties"

	End Class
End Namespace
