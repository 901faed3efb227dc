' Builds a composite Start Delay block from an inner graph of logic, switch, timer and arithmetic
' blocks, and keeps its time scaling in step with the TimeBase property. CreateBlocks wires the
' exported Input, Delay and Enable ports to the inner blocks. It runs in both constructors and
' ends by applying the time-base factor and the RemTime format. Both inner timers take their index
' from this block's InternalTimerIndex property. The factor lives in m_InternalConstant3: it
' multiplies Delay before the timer inside the conditional block, and through a linked value
' property it also divides the value sent to RemTime. OnPropertyChanged reapplies the factor
' whenever TimeBase changes.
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
	''' Serializable composite block that manages its own timer resource through InternalTimerIndex
	''' instead of letting each inner timer manage its own.
	''' </summary>
	<Serializable()> _
	<ContextualHelp(173)> _
	Public Class StartDelay
		Inherits CompositeBlock
		Implements ISelfResourceManageable
		Implements IInternalTimerUser

		''Generated block
		<NonSerialized()> _
		Private m_InternalConstant3 As InternalConstantNumeric

#Region "Editing support routines"
		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				Return "Start Delay"
			End Get
		End Property

		'Shape images.
		Protected Overrides Function InternalGetImage() As Image
			Return Shape.GetBlockImage("StartDelay")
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
			' CreateBlocks must run before the format lines below, because the exported Output and
			' RemTime ports exist only after CreateBlocks has created them.
			MyBase.New()
			CreateBlocks()
			'Give a default value to the selected property.
			Me.Width = 120
			' These assignments replace any format that AssignTimePortFormats(True) chose inside
			' CreateBlocks: port 0 becomes boolean and RemTime shows seconds.
			Me.OutputPorts(0).Format = New BooleanFormat()
			Me.OutputPorts("RemTime").Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.Seconds)
		End Sub

		''' <summary>
		''' The base restores the saved state first, then CreateBlocks rebuilds the non-serialized
		''' inner graph and field. No format is forced here, so a restored RemTime format is kept.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
			''Generated code
			CreateBlocks()
		End Sub

		''Create properties, which can be shown in the property browser.
		Protected Overrides Sub CreateProperties()
			' The timer index is a limited resource of type InternalTimerResource. The inner
			' timers link to this property rather than keeping their own index.
			Properties.Add(New LimitedResourceProperty("InternalTimerIndex", GetType(InternalTimerResource)))
			Properties.Add(New IntegerProperty("TimeBase", 0, 0))
		End Sub

		''Generated code
		Public Sub CreateBlocks()
			Me.PageSize = New Size(1100, 850)

			Dim InternalTimer1 As InternalTimer = New InternalTimer()
			Dim InternalTimer11 As ISelfResourceManageable = InternalTimer1
			' Resource management is switched off on the inner timer, whose index is supplied
			' instead by the linked InternalTimerIndex property on the next line.
			InternalTimer11.ResourceManagementEnabled = False

			Me.InternalTimerIndexProperty.AddLinkedProperty(InternalTimer1.IndexProperty)
			Dim RisingEdge1 As RisingEdge = New RisingEdge()
			Dim SimpleConditionalBlock1 As SimpleConditionalBlock = New SimpleConditionalBlock()
			Dim Not1 As [Not] = New [Not]()
			Dim Or1 As [Or] = New [Or]()
			Dim Switch1 As Switch = New Switch()
			Dim InternalConstantNumeric1 As InternalConstantNumeric = New InternalConstantNumeric()
			Dim And1 As [And] = New [And]()
			Dim And2 As [And] = New [And]()
			Dim Not2 As [Not] = New [Not]()
			Dim Switch2 As Switch = New Switch()
			Dim InternalConstantNumeric2 As InternalConstantNumeric = New InternalConstantNumeric()
			Dim Divide1 As Divide = New Divide()
			Dim InternalConstantNumeric3 As InternalConstantNumeric = New InternalConstantNumeric()
			' The Points only place the exported ports on the 1100 x 850 page.
			Me.CreateExportedInput("Input", PortType.Numeric, New Point(24, 540))
			Me.CreateExportedInput("Delay", PortType.Numeric, New Point(24, 156))
			Me.CreateExportedInput("Enable", PortType.Numeric, New Point(24, 264))
			Me.CreateExportedOutput("Output", PortType.Numeric, New Point(924, 528))
			Me.CreateExportedOutput("RemTime", PortType.Numeric, New Point(1020, 336))
			' The conditional block gets its own Delay input. Inside the block, that value is
			' multiplied by the time-base factor before it reaches InternalTimer2.
			SimpleConditionalBlock1.CreateExportedInput("Delay", PortType.Numeric, New Point(108, 216))
			Block.CreateLink(InternalTimer1.OutputPorts("Output"), Not2.InputPorts("Input"))
			Block.CreateLink(InternalTimer1.OutputPorts("Output"), Switch2.InputPorts("On"))
			Block.CreateLink(RisingEdge1.OutputPorts("Output"), And1.InputPorts("Input2"))
			' Not Enable selects Switch1 and feeds Or1. Or1 also takes Enable AND
			' RisingEdge(Input). As a result, the conditional block is enabled while Enable is
			' off, or when Enable is on and Input rises.
			Block.CreateLink(Not1.OutputPorts("Output"), Switch1.InputPorts("Select"))
			Block.CreateLink(Not1.OutputPorts("Output"), Or1.InputPorts("Input1"))
			Block.CreateLink(Or1.OutputPorts("Output"), SimpleConditionalBlock1.InputPorts("Enabled"))
			' The conditional block's delay comes from Switch1, which chooses between
			' InternalConstantNumeric1 (On) and the exported Delay input (Off) according to Not
			' Enable.
			Block.CreateLink(Switch1.OutputPorts("Output"), SimpleConditionalBlock1.InputPorts("Delay"))
			Block.CreateLink(InternalConstantNumeric1.OutputPorts("Output"), Switch1.InputPorts("On"))
			Block.CreateLink(And1.OutputPorts("Output"), Or1.InputPorts("Input2"))
			' Output equals Input AND NOT InternalTimer1.Output.
			Block.CreateLink(And2.OutputPorts("Output"), Me.OutputPorts("Output"))
			Block.CreateLink(Not2.OutputPorts("Output"), And2.InputPorts("Input1"))
			' RemTime is Switch2's output divided by InternalConstantNumeric3. Enable selects
			' whether Switch2 passes the timer output or InternalConstantNumeric2. For example,
			' with TimeBase Minute the divisor is 60, so a value of 120 becomes 2.
			Block.CreateLink(Switch2.OutputPorts("Output"), Divide1.InputPorts("Input1"))
			Block.CreateLink(InternalConstantNumeric2.OutputPorts("Output"), Switch2.InputPorts("Off"))
			Block.CreateLink(Divide1.OutputPorts("Output"), Me.OutputPorts("RemTime"))
			Block.CreateLink(InternalConstantNumeric3.OutputPorts("Output"), Divide1.InputPorts("Input2"))
			Block.CreateLink(Me.InputPorts("Input"), And2.InputPorts("Input2"))
			Block.CreateLink(Me.InputPorts("Input"), RisingEdge1.InputPorts("Input"))
			Block.CreateLink(Me.InputPorts("Delay"), Switch1.InputPorts("Off"))
			Block.CreateLink(Me.InputPorts("Enable"), Not1.InputPorts("Input"))
			Block.CreateLink(Me.InputPorts("Enable"), And1.InputPorts("Input1"))
			Block.CreateLink(Me.InputPorts("Enable"), Switch2.InputPorts("Select"))
			InternalTimer1.Bounds = New Rectangle(444, 456, 108, 48)
			InternalTimer1.Name = "Internal Timer"
			RisingEdge1.PageSize = New Size(1100, 850)
			RisingEdge1.Bounds = New Rectangle(132, 456, 96, 48)
			SimpleConditionalBlock1.PageSize = New Size(1100, 850)
			SimpleConditionalBlock1.Bounds = New Rectangle(600, 120, 144, 60)
			Not1.Bounds = New Rectangle(288, 240, 96, 48)
			Or1.Bounds = New Rectangle(444, 336, 96, 60)
			Switch1.Bounds = New Rectangle(444, 120, 96, 72)
			InternalConstantNumeric1.Bounds = New Rectangle(360, 144, 48, 12)
			And1.Bounds = New Rectangle(288, 348, 96, 60)
			And2.Bounds = New Rectangle(768, 504, 96, 60)
			Not2.Bounds = New Rectangle(612, 456, 96, 48)
			Switch2.Bounds = New Rectangle(708, 312, 96, 72)
			InternalConstantNumeric2.Bounds = New Rectangle(636, 348, 48, 12)
			Divide1.Bounds = New Rectangle(864, 312, 96, 60)
			' The divisor starts at 1, which matches Second. Because its value property is linked
			' to m_InternalConstant3, AssignConstantValues later changes it together with the
			' multiplier.
			InternalConstantNumeric3.SingleValue = 1.0!
			InternalConstantNumeric3.Bounds = New Rectangle(792, 348, 48, 12)
			Me.Shapes.Add(InternalTimer1)
			Me.Shapes.Add(RisingEdge1)
			Me.Shapes.Add(SimpleConditionalBlock1)
			Me.Shapes.Add(Not1)
			Me.Shapes.Add(Or1)
			Me.Shapes.Add(Switch1)
			Me.Shapes.Add(InternalConstantNumeric1)
			Me.Shapes.Add(And1)
			Me.Shapes.Add(And2)
			Me.Shapes.Add(Not2)
			Me.Shapes.Add(Switch2)
			Me.Shapes.Add(InternalConstantNumeric2)
			Me.Shapes.Add(Divide1)
			Me.Shapes.Add(InternalConstantNumeric3)
			' A second timer, the factor constant and a multiplier form the graph inside the
			' conditional block. This timer is also linked to the block's timer index.
			Dim InternalTimer2 As InternalTimer = New InternalTimer()
			Dim InternalTimer21 As ISelfResourceManageable = InternalTimer2
			InternalTimer21.ResourceManagementEnabled = False

			Me.InternalTimerIndexProperty.AddLinkedProperty(InternalTimer2.IndexProperty)
			Dim InternalConstantNumeric11 As InternalConstantNumeric = New InternalConstantNumeric()
			Me.m_InternalConstant3 = InternalConstantNumeric11
			' The multiplier and the RemTime divisor share one value through this link, so a
			' single assignment keeps the two consistent.
			Me.m_InternalConstant3.ValueProperty.AddLinkedProperty(InternalConstantNumeric3.ValueProperty)
			Dim Multiply1 As Multiply = New Multiply()
			' The timer's input is Delay × factor. For example, Delay 5 with TimeBase Hour gives 5
			' × 3600 = 18000.
			Block.CreateLink(InternalConstantNumeric11.OutputPorts("Output"), Multiply1.InputPorts("Input2"))
			Block.CreateLink(Multiply1.OutputPorts("Output"), InternalTimer2.InputPorts("Input"))
			Block.CreateLink(SimpleConditionalBlock1.InputPorts("Delay"), Multiply1.InputPorts("Input1"))
			InternalTimer2.Bounds = New Rectangle(516, 192, 108, 48)
			InternalTimer2.Name = "Internal Timer"
			InternalConstantNumeric11.SingleValue = 1.0!
			InternalConstantNumeric11.Bounds = New Rectangle(240, 228, 48, 12)
			'Link condition for InternalConstantNumeric11 ValueProperty
			InternalConstantNumeric11.Description = "Prop:Name=TimeBase;" & Environment.NewLine & "DefaultValue=Second;" & Environment.NewLine & "Description=Time base for the delay input;" & Environment.NewLine & "Browsable=True;" & Environment.NewLine & "DataType=Enum:TimeBase(Second:0, Minute:1, Hour:2);" & Environment.NewLine & "LinkType=Conditional;" & Environment.NewLine & "Condition=" & Environment.NewLine & "If Me.TimeBase = TimeBase.Second Then" & Environment.NewLine & "    <varName>.Value = 1" & Environment.NewLine & "ElseIf Me.TimeBase = TimeBase.Minute Then" & Environment.NewLine & "    <varName>.Value = 60" & Environment.NewLine & "ElseIf Me.TimeBase = TimeBase.Hour Then" & Environment.NewLine & "    <varName>.Value = 3600" & Environment.NewLine & "End If" & Environment.NewLine & ""
			Multiply1.Bounds = New Rectangle(336, 192, 96, 60)
			SimpleConditionalBlock1.Shapes.Add(InternalTimer2)
			SimpleConditionalBlock1.Shapes.Add(InternalConstantNumeric11)
			SimpleConditionalBlock1.Shapes.Add(Multiply1)

			''custom code
			AssignConstantValues()
			' With True, this call sets the RemTime format only when the port has none yet, so a
			' format that is already present is left unchanged.
			AssignTimePortFormats(True)
		End Sub
		''' <summary>
		''' The new instance builds its own inner graph in its constructor. CopyShapeProperties then
		''' transfers this block's property values onto it.
		''' </summary>
		Public Overrides Function Clone() As Shape
			Dim startDelay As New StartDelay()
			Me.CopyShapeProperties(startDelay)
			Return startDelay
		End Function


		''' <summary>
		''' Sets RemTime's unit from TimeBase (Second to Seconds, Minute to Minutes, Hour to Hours)
		''' to match the divisor. Any other TimeBase value leaves the format as it was.
		''' </summary>
		Private Sub AssignTimePortFormats(onlyIfNotSet As Boolean)
			Dim remTimePort As ExportedOutputPort = DirectCast(Me.OutputPorts("RemTime"), ExportedOutputPort)
			' Returns without change if the RemTime lookup yields Nothing.
			If remTimePort Is Nothing Then Return
			' When onlyIfNotSet is True, an existing format is kept. When it is False, the format
			' is always replaced.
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
		''' A TimeBase change recomputes the factor. The port format is forced only outside
		''' deserialization, so a saved format is not overwritten while loading. The base handler
		''' still runs for every property.
		''' </summary>
		Protected Overrides Sub OnPropertyChanged(prop As ShapeProperty, oldValue As Object, newValue As Object)
			If prop Is Me.TimeBaseProperty Then
				Me.AssignConstantValues()
				If Not Me.Deserializing Then AssignTimePortFormats(False)
			End If
			MyBase.OnPropertyChanged(prop, oldValue, newValue)
		End Sub

		Private Sub AssignConstantValues()
				' The field is Nothing until CreateBlocks has run, so an earlier TimeBase change
				' is skipped here. CreateBlocks calls this method itself at its end.
				If Me.m_InternalConstant3 Is Nothing Then Return
				' Factors are Second 1, Minute 60 and Hour 3600. Any other value leaves the
				' previous factor in place.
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
				' The stored index value is converted with CInt.
				Return CInt(Me.InternalTimerIndexProperty.Value)
			End Get
			Set(value As Integer)
				Me.InternalTimerIndexProperty.Value = value
			End Set
		End Property

		<NonSerialized()> _
		Private m_ResourceManagementEnabled As Boolean = True
		''' <summary>
		''' The property is Private, so it can be reached only through the ISelfResourceManageable
		''' interface.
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

		<DCDescriptionAttribute("StartDelay_TimeBase_DescriptionAttribute")> _
		<DCCategoryAttribute("General_CategoryAttribute_Design")> _
		<System.ComponentModel.DefaultValue(GetType(TimeBase), "Second")> _
		Public Property TimeBase() As TimeBase
			Get
				' TimeBase is held in an IntegerProperty and cast to the enum when read. Setting
				' it stores the enum in that same property, which OnPropertyChanged checks for.
				Return CType(Me.TimeBaseProperty.Value, TimeBase)
			End Get
			Set(ByVal value As TimeBase)
				Me.TimeBaseProperty.Value = value
			End Set
		End Property

		Public Overrides ReadOnly Property ExtraInformation As String
			Get
				' Shows the enum member's description text after the "TimeBase: " prefix.
				Return "TimeBase: " & EnumTools.GetEnumMemberDescription(GetType(TimeBase), Me.TimeBase)
			End Get
		End Property

#End Region '#Region "Properties"

	End Class
End Namespace
