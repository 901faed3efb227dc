' Builds a composite control block that turns a measured flow, a flow setpoint and a damper
' feedback reading into a percentage damper command, which it publishes on its only output,
' DamperCmd. Both constructors call CreateBlocks, which wires three inner composites. FlowError
' derives a signed flow error, an error percentage and a step size. SetDamperCmd adds that step to
' the last command sent and then picks the stepped value, the feedback or zero. DamperPosition
' decides when the damper has reached its command and when stepping must stop or resume. Values
' cross between blocks through outgoing and incoming tags that share a TagName, and the final
' command loops back as LastDamperCmd.
Imports System.Drawing
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ArithmeticLogicUnit
Imports Braretix.Gpl.Model.Shapes.Blocks.Logic
Imports Braretix.Gpl.Model.Shapes.Blocks.InputOutput
Imports Braretix.Gpl.Model.Shapes.Blocks.ApplicationSpecific
Imports Braretix.Gpl.Model.Configuration

Namespace Shapes.Blocks.IP2
    ''' <summary>
    ''' Wrapper block for damper actuator control
    ''' </summary>
    <Serializable()> _
    <SinglePlatformRequirement("IP2")> _
    <ContextualHelp(917)> _
    Public Class IP2ActuatorControl
        Inherits CompositeBlock
        Implements ISelfResourceManageable
        Implements IInternalTimerUser

#Region "Attributes"

        ''' <summary>
        ''' Marked NonSerialized, so its value is not stored with the block. Visual Basic runs field
        ''' initializers inside every constructor that calls MyBase.New, so the deserialization
        ''' constructor also resets it to True. Only the ISelfResourceManageable property reads or
        ''' writes it.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True

#End Region


#Region "Shape implementation"

        ''' <summary>
        ''' Returns one fixed name for every instance, whatever the block's ports, constants or
        ''' control mode hold.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Actuator Control"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            ' The image is looked up by the key DamperControl, not by the class name or by
            ' ProgrammaticName, so renaming either leaves the picture unchanged.
            Return GetBlockImage("DamperControl")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                ' Returns the same category for every instance; nothing in this class changes it
                ' at run time.
                Return BlockCategory.ApplicationSpecificCategory
            End Get
        End Property
#End Region

#Region "Internal Timer"
        ''' <summary>
        ''' Hidden from the property grid. It returns the LimitedResourceProperty that
        ''' CreateProperties registers under this exact key. CreateBlocks links both inner
        ''' InternalTimer index properties to it, so it must already exist when CreateBlocks starts.
        ''' DirectCast throws InvalidCastException if the entry under that key has another type.
        ''' </summary>
        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property InternalTimerResourceIndexProperty() As LimitedResourceProperty
            Get
                Return DirectCast(MyBase.Properties("InternalTimerResourceIndex"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Implements IInternalTimerUser.InternalTimerIndex as an integer view of the same
        ''' LimitedResourceProperty. Both inner InternalTimer blocks have their IndexProperty
        ''' registered as linked properties of it, so this index is the one value the block exposes
        ''' for its timers.
        ''' </summary>
        <ComponentModel.Browsable(False)> _
        Public Property InternalTimerResourceIndex() As Integer Implements Shapes.IInternalTimerUser.InternalTimerIndex
            Get
                ' CInt rounds a fractional value to the nearest even integer on ties, for example
                ' 2.5 to 2, and throws if Value cannot be converted to a number.
                Return CInt(InternalTimerResourceIndexProperty.Value)
            End Get
            Set(value As Integer)
                ' Writes the integer straight into the property's Value. Any update of the linked
                ' timer index properties goes through AddLinkedProperty, which CreateBlocks sets
                ' up.
                InternalTimerResourceIndexProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates if the self-resource management feature (ISelfResourceManageable) is enabled or not.
        ''' </summary>
        Private Property IP2ActuatorControl_ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                ' Private to the class, but reachable through the ISelfResourceManageable
                ' interface. The two inner InternalTimer blocks have the same flag set to False in
                ' CreateBlocks, so they do not manage their own resources.
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

#End Region


#Region "Exported port"

        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property DamperCmdOutput() As IOutputPort
            Get
                ' Looks the port up by name on every call. The DamperCmd output only exists after
                ' CreateBlocks has created it, which is why the default constructor reads this
                ' property only after that call.
                Return Me.OutputPorts("DamperCmd")
            End Get
        End Property

#End Region


        ''' <summary>
        ''' Default constructor
        ''' </summary>
        Public Sub New()
            ' The base constructor must run first, because CreateBlocks reads
            ' InternalTimerResourceIndexProperty. CreateProperties adds that property, so it has
            ' to be in Properties before the inner timers are linked to it.
            MyBase.New()
            ' Creates every port, inner block and link. The DamperCmdOutput line below depends on
            ' the DamperCmd output this call creates.
            CreateBlocks()

            ' Width and the output format are set only for new instances. The deserialization
            ' constructor does not set either one.
            Width = 168
            ' Labels the DamperCmd output with a constant % format. The command it carries comes
            ' from Switch2, and both paths into Switch2 pass through a 0 to 100 bound: Limit2 on
            ' one side and LimitCmd inside SetDamperCmd on the other.
            DamperCmdOutput.Format = New ConstantTextFormat("%")
        End Sub


        ''' <summary>
        ''' Deserialization constructor. The base restores the stored state from info. CreateBlocks
        ''' then rebuilds the inner network with the same constants and links as a new instance, so
        ''' any change made in CreateBlocks also applies to blocks loaded from saved data.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreateBlocks()
        End Sub


        Protected Overrides Sub CreateProperties()
            ' Registers the property under the key InternalTimerResourceIndex, the same key
            ' InternalTimerResourceIndexProperty looks up, so changing either string alone makes
            ' that lookup fail. The type argument ties the property to the InternalTimerResource
            ' configuration type.
            Properties.Add(New LimitedResourceProperty("InternalTimerResourceIndex", GetType(Configuration.InternalTimerResource)))
        End Sub


        ''' <summary>
        ''' Builds the network level by level. At each level it declares the blocks, creates the
        ''' exported ports, links the ports, sets tag names, bounds and constants, and finally adds
        ''' the shapes to their container. The top level comes first, then the SetDamperCmd,
        ''' FlowError, DamperPosition and SetTimerDelay composites. An IncomingTag reads what the
        ''' OutgoingTag with the same TagName in the same container publishes, and every such pair
        ''' here sits in one container.
        ''' </summary>
        Public Sub CreateBlocks()
            ' Page size of the inner editor view. Each nested composite below gets the same 1100
            ' by 850 page.
            PageSize = New Size(1100, 850)

            'Create Blocks
            Dim _DamperFeedbackTag As New OutgoingTag()
            ' SetDamperCmd is a SimpleConditionalBlock. Its Enabled input is fed by the
            ' EnableDamperCmd tag, and it computes the next command value and the TimerDelay
            ' value.
            Dim SetDamperCmd As New SimpleConditionalBlock()
            Dim DamperCmdTag As New OutgoingTag()
            ' Limit1 bounds the raw DamperFeedback input between ConstantMinDamperPos and
            ' ConstantMaxDamperPos before the value is published as the DamperFeedback tag.
            Dim Limit1 As New Limit()
            Dim ConstantMaxDamperPos As New InternalConstantNumeric()
            Dim ConstantMinDamperPos As New InternalConstantNumeric()
            Dim _Position5Tag As New OutgoingTag()
            ' Or2 has four inputs; it ORs StopMovement, FlowSP_0, Position&Delay and Position5%
            ' before And2 gates the result with InitComplete.
            Dim Or2 As New [Or]()
            Dim FlowSP_0Tag As New IncomingTag()
            Dim _Position_DelayTag As New IncomingTag()
            Dim FlowSP_0_Tag As New IncomingTag()
            Dim _StopMovementTag As New IncomingTag()
            Dim NextMovementTag As New IncomingTag()
            Dim DamperCmdTag_Tag As New IncomingTag()
            Dim DamperFeedbackTag As New IncomingTag()
            Dim ErrorTag As New IncomingTag()
            Dim _Position5Tag_Tag As New IncomingTag()
            Dim StopMovementOrTag As New IncomingTag()
            ' NotEqual1 compares the raw DamperFeedback input, not the clamped tag, with
            ' ConstantMinus1 to produce InitComplete.
            Dim NotEqual1 As New NotEqual()
            Dim ConstantMinus1 As New InternalConstantNumeric()
            Dim _InitCompleteTag As New OutgoingTag()
            Dim And2 As New [And]()
            Dim _InitCompleteTag_Tag As New IncomingTag()
            Dim EnableDamperCmdTag As New OutgoingTag()
            Dim EnableDamperCmdTag_Tag As New IncomingTag()
            ' FlowError is a SimpleCompositeBlock that derives FlowSP_0, Error% and NextMovement
            ' from Flow, FlowSP, MaxFlowSP and DamperResp.
            Dim FlowError As New SimpleCompositeBlock()
            Dim FlowSP_0OutputTag As New OutgoingTag()
            Dim ErrorOutputTag As New OutgoingTag()
            Dim NextMovementTag_new As New OutgoingTag()
            Dim _DamperCmdTag_In As New IncomingTag()
            Dim _DamperFeedbackTag_In As New IncomingTag()
            Dim Init_Pos_DelayTag As New OutgoingTag()
            Dim Init_StopMovementTag As New OutgoingTag()
            Dim ErrorInputTag As New IncomingTag()
            Dim Init_SetpointDelayTag As New OutgoingTag()
            Dim LastPosReachedTag As New IncomingTag()
            ' Rising takes the InitComplete tag, so its output is one input of Or1, which drives
            ' StopMovement.
            Dim Rising As New RisingEdge()
            Dim _InitCompleteTag1 As New IncomingTag()
            Dim Or1 As New [Or]()
            Dim _Init_StopMovementTag As New IncomingTag()
            Dim StopMovement_Tag As New OutgoingTag()
            ' DamperPosition compares the command with the clamped feedback and outputs the
            ' Position5%, Position&Delay and StopMovement booleans.
            Dim DamperPosition As New SimpleCompositeBlock()
            ' Add1, Switch3, Const1, Const10 and IsLessOrEqual2 together form a counter that keeps
            ' StopMovement asserted through Or1 while the count is below 10.
            Dim Add1 As New Add()
            Dim Const1 As New InternalConstantNumeric()
            Dim IsLessOrEqual2 As New LessThan()
            Dim Const10 As New InternalConstantNumeric()
            Dim Switch3 As New Switch()
            Dim ConstPushForce As New InternalConstantNumeric()
            Dim Switch2 As New Switch()
            Dim ConstantMaxOpen As New InternalConstantNumeric()
            Dim ConstantMin As New InternalConstantNumeric()
            Dim Limit2 As New Limit()
            ' Subtract8 computes Flow minus FlowSP for the FlowDiff tag. This difference is never
            ' clamped, unlike the error inside FlowError.
            Dim Subtract8 As New Subtract()
            Dim DamperPosTag As New OutgoingTag()
            Dim DamperCmdOutputTag_2 As New IncomingTag()
            Dim DamperFeedbackOutputTag_2 As New OutgoingTag()
            Dim Init_Pos_DelayTag_1 As New IncomingTag()
            Dim ErrorInputTag_2 As New IncomingTag()

            'Choose PLC exported Input/Output
            CreateExportedInput("Flow", PortType.Numeric, New Point(60, 120))
            ' Flow, FlowSP and MaxFlowSP are required numeric inputs. All three feed FlowError,
            ' and Flow and FlowSP also feed Subtract8.
            CreateExportedInput("FlowSP", PortType.Numeric, New Point(60, 132))
            CreateExportedInput("MaxFlowSP", PortType.Numeric, New Point(60, 144))
            CreateExportedInput("DamperResp", PortType.Numeric, New Point(60, 156))
            ' DamperResp is marked optional with an OptionalValue of 15. Inside FlowError,
            ' RespBetween checks it against LowLimit 1 and HighLimit 100. A value in that range
            ' passes through and any other value is replaced by 10, so 15 passes unchanged while 0
            ' or 150 becomes 10.
            DirectCast(InputPorts("DamperResp"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
            DirectCast(InputPorts("DamperResp"), ExportedInputPort).OptionalValue = 15 '15 seconds
            ' DamperFeedback is required. Its raw value drives InitComplete through NotEqual1, and
            ' its value clamped by Limit1 becomes the DamperFeedback tag.
            CreateExportedInput("DamperFeedback", PortType.Numeric, New Point(648, 120))
            CreateExportedInput("ControlMode", PortType.Numeric, New Point(576, 708))
            ' ControlMode is optional and drives only Switch2's Select input. On passes the
            ' clamped DamperPos and Off passes the command computed by SetDamperCmd.
            DirectCast(InputPorts("ControlMode"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
            CreateExportedInput("DamperPos", PortType.Numeric, New Point(336, 600))
            ' DamperPos is optional. Limit2 bounds it between 0 and 100 before it reaches
            ' Switch2's On input.
            DirectCast(InputPorts("DamperPos"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
            ' DamperCmd is driven by Switch2. The same value is published as the DamperCmd tag,
            ' which feeds LastDamperCmd and DamperPosition's DamperCmd input.
            CreateExportedOutput("DamperCmd", PortType.Numeric, New Point(912, 684))

            'Composite exported Input/Output
            SetDamperCmd.CreateExportedInput("FlowSP_0", PortType.Numeric, New Point(12, 12))
            ' Each Point places the port on the composite's inner page. LastDamperCmd receives the
            ' block's own previous output through the DamperCmd tag. The Enabled input linked
            ' later is not created in this list; SetDamperCmd has it as a SimpleConditionalBlock.
            SetDamperCmd.CreateExportedInput("StopMovement", PortType.Numeric, New Point(12, 36))
            SetDamperCmd.CreateExportedInput("NextMovement", PortType.Numeric, New Point(12, 24))
            SetDamperCmd.CreateExportedInput("LastDamperCmd", PortType.Numeric, New Point(12, 84))
            SetDamperCmd.CreateExportedInput("DamperFeedback", PortType.Numeric, New Point(12, 180))
            SetDamperCmd.CreateExportedInput("Error%", PortType.Numeric, New Point(12, 288))
            SetDamperCmd.CreateExportedInput("FlowDiff", PortType.Numeric, New Point(12, 456))
            ' Inside the composite, DamperCmd comes from ModeSelector, TimerDelay from
            ' TimerDelayLimit, and LastFlowDiff straight from the FlowDiff input.
            SetDamperCmd.CreateExportedOutput("DamperCmd", PortType.Numeric, New Point(648, 168))
            SetDamperCmd.CreateExportedOutput("TimerDelay", PortType.Numeric, New Point(948, 372))
            SetDamperCmd.CreateExportedOutput("LastFlowDiff", PortType.Numeric, New Point(180, 456))
            ' FlowError takes the three flow inputs and DamperResp. Its outputs FlowSP_0, Error%
            ' and NextMovement are republished as top-level tags of the same names.
            FlowError.CreateExportedInput("Flow", PortType.Numeric, New Point(24, 192))
            FlowError.CreateExportedInput("FlowSP", PortType.Numeric, New Point(24, 120))
            FlowError.CreateExportedInput("MaxFlowSP", PortType.Numeric, New Point(24, 36))
            FlowError.CreateExportedInput("DamperResp", PortType.Numeric, New Point(432, 72))
            FlowError.CreateExportedOutput("FlowSP_0", PortType.Numeric, New Point(384, 468))
            FlowError.CreateExportedOutput("Error%", PortType.Numeric, New Point(912, 396))
            FlowError.CreateExportedOutput("NextMovement", PortType.Numeric, New Point(912, 540))
            ' DamperPosition reads the command, the feedback, Error%, TimerDelay and both flow
            ' differences. Its three boolean outputs gate SetDamperCmd and feed StopMovement.
            DamperPosition.CreateExportedInput("DamperCmd", PortType.Numeric, New Point(24, 72))
            DamperPosition.CreateExportedInput("DamperFeedback", PortType.Numeric, New Point(24, 84))
            DamperPosition.CreateExportedInput("Error%", PortType.Numeric, New Point(24, 516))
            DamperPosition.CreateExportedInput("TimerDelay", PortType.Numeric, New Point(624, 144))
            DamperPosition.CreateExportedInput("FlowDiff", PortType.Numeric, New Point(24, 588))
            DamperPosition.CreateExportedInput("LastFlowDiff", PortType.Numeric, New Point(24, 660))
            DamperPosition.CreateExportedOutput("Position5%", PortType.Numeric, New Point(696, 432))
            DamperPosition.CreateExportedOutput("Position&Delay", PortType.Numeric, New Point(672, 264))
            DamperPosition.CreateExportedOutput("StopMovement", PortType.Numeric, New Point(984, 516))

            'Create Links
            CreateLink(SetDamperCmd.OutputPorts("TimerDelay"), Init_SetpointDelayTag.InputPorts("Input"))
            ' SetDamperCmd's command is Switch2's Off input, so it reaches the DamperCmd output
            ' only while ControlMode selects Off.
            CreateLink(SetDamperCmd.OutputPorts("DamperCmd"), Switch2.InputPorts("Off"))
            ' The LastFlowDiff value that SetDamperCmd passes through from its FlowDiff input is
            ' published as the LastFlowDiff tag. DamperPosition uses it for its sign comparison.
            CreateLink(SetDamperCmd.OutputPorts("LastFlowDiff"), DamperFeedbackOutputTag_2.InputPorts("Input"))
            CreateLink(Limit1.OutputPorts("Output"), _DamperFeedbackTag.InputPorts("Input"))
            ' Limit1's lower bound of -1 equals ConstantMinus1. A raw feedback of -1 therefore
            ' passes through unchanged while NotEqual1 holds InitComplete false, and anything
            ' below -1 is raised to -1.
            CreateLink(ConstantMaxDamperPos.OutputPorts("Output"), Limit1.InputPorts("High"))
            CreateLink(ConstantMinDamperPos.OutputPorts("Output"), Limit1.InputPorts("Low"))
            ' EnableDamperCmd works out as (StopMovement or FlowSP_0 or Position&Delay or
            ' Position5%) and InitComplete. While InitComplete is false, SetDamperCmd's Enabled
            ' input stays false whatever Or2 yields.
            CreateLink(Or2.OutputPorts("Output"), And2.InputPorts("Input1"))
            CreateLink(FlowSP_0Tag.OutputPorts("Output"), Or2.InputPorts("Input2"))
            CreateLink(_Position_DelayTag.OutputPorts("Output"), Or2.InputPorts("Input3"))
            CreateLink(FlowSP_0_Tag.OutputPorts("Output"), SetDamperCmd.InputPorts("FlowSP_0"))
            CreateLink(_StopMovementTag.OutputPorts("Output"), SetDamperCmd.InputPorts("StopMovement"))
            CreateLink(NextMovementTag.OutputPorts("Output"), SetDamperCmd.InputPorts("NextMovement"))
            ' Closes the command loop. The DamperCmd tag carries Switch2's output, so SetDamperCmd
            ' adds NextMovement to the command actually sent, even when that command came from
            ' DamperPos in the other control mode.
            CreateLink(DamperCmdTag_Tag.OutputPorts("Output"), SetDamperCmd.InputPorts("LastDamperCmd"))
            ' The DamperFeedback seen here is the Limit1 output, bounded between -1 and 100, not
            ' the raw input.
            CreateLink(DamperFeedbackTag.OutputPorts("Output"), SetDamperCmd.InputPorts("DamperFeedback"))
            CreateLink(ErrorTag.OutputPorts("Output"), SetDamperCmd.InputPorts("Error%"))
            CreateLink(_Position5Tag_Tag.OutputPorts("Output"), Or2.InputPorts("Input4"))
            CreateLink(StopMovementOrTag.OutputPorts("Output"), Or2.InputPorts("Input1"))
            ' InitComplete is true whenever the raw DamperFeedback differs from -1. For example, a
            ' reading of 0 gives true and a reading of -1 gives false.
            CreateLink(NotEqual1.OutputPorts("Output"), _InitCompleteTag.InputPorts("Input"))
            CreateLink(ConstantMinus1.OutputPorts("Output"), NotEqual1.InputPorts("Input2"))
            CreateLink(And2.OutputPorts("Output"), EnableDamperCmdTag.InputPorts("Input"))
            CreateLink(_InitCompleteTag_Tag.OutputPorts("Output"), And2.InputPorts("Input2"))
            ' Only the combined EnableDamperCmd tag reaches the Enabled input. No single condition
            ' enables the composite unless And2 passes it.
            CreateLink(EnableDamperCmdTag_Tag.OutputPorts("Output"), SetDamperCmd.InputPorts("Enabled"))
            CreateLink(FlowError.OutputPorts("FlowSP_0"), FlowSP_0OutputTag.InputPorts("Input"))
            CreateLink(FlowError.OutputPorts("Error%"), ErrorOutputTag.InputPorts("Input"))
            ' NextMovement is the signed step that SetDamperCmd adds to the last command. It is 0
            ' whenever Error% is below 3.
            CreateLink(FlowError.OutputPorts("NextMovement"), NextMovementTag_new.InputPorts("Input"))
            CreateLink(_DamperCmdTag_In.OutputPorts("Output"), DamperPosition.InputPorts("DamperCmd"))
            CreateLink(_DamperFeedbackTag_In.OutputPorts("Output"), DamperPosition.InputPorts("DamperFeedback"))
            CreateLink(ErrorInputTag.OutputPorts("Output"), DamperPosition.InputPorts("Error%"))
            ' The TimerDelay tag, read here through the variable LastPosReachedTag, carries
            ' SetDamperCmd's TimerDelay output into DamperPosition.
            CreateLink(LastPosReachedTag.OutputPorts("Output"), DamperPosition.InputPorts("TimerDelay"))
            CreateLink(Rising.OutputPorts("Output"), Or1.InputPorts("Input3"))
            ' Rising sees InitComplete, so Or1 asserts StopMovement when InitComplete switches
            ' from false to true.
            CreateLink(_InitCompleteTag1.OutputPorts("Output"), Rising.InputPorts("Input"))
            ' StopMovement works out as (counter below 10) or InitStopMovement or (rising edge of
            ' InitComplete). It feeds both SetDamperCmd's StopMovement input and Or2.
            CreateLink(Or1.OutputPorts("Output"), StopMovement_Tag.InputPorts("Input"))
            CreateLink(_Init_StopMovementTag.OutputPorts("Output"), Or1.InputPorts("Input2"))
            ' DamperPosition's StopMovement output is published as InitStopMovement, a different
            ' TagName, so it reaches the StopMovement tag only through Or1.
            CreateLink(DamperPosition.OutputPorts("StopMovement"), Init_StopMovementTag.InputPorts("Input"))
            CreateLink(DamperPosition.OutputPorts("Position&Delay"), Init_Pos_DelayTag.InputPorts("Input"))
            CreateLink(DamperPosition.OutputPorts("Position5%"), _Position5Tag.InputPorts("Input"))
            ' Add1 feeds its own output back into Input2, so each evaluation adds Switch3's output
            ' to the previous sum. Switch3 gives 1 while the sum is below 10 and 0 after that.
            ' Starting from 0, the sum climbs 1, 2 and so on up to 10, then holds at 10.
            CreateLink(Add1.OutputPorts("Output"), Add1.InputPorts("Input2"))
            ' IsLessOrEqual2 is a LessThan block despite its name, so it compares Add1 < 10
            ' strictly. At exactly 10 it turns false and the counter stops.
            CreateLink(Add1.OutputPorts("Output"), IsLessOrEqual2.InputPorts("Input1"))
            CreateLink(Const1.OutputPorts("Output"), Switch3.InputPorts("On"))
            ' While the counter is below 10, this input keeps StopMovement true, which selects
            ' DamperFeedback inside SetDamperCmd and also enables that composite through Or2.
            CreateLink(IsLessOrEqual2.OutputPorts("Output"), Or1.InputPorts("Input1"))
            CreateLink(IsLessOrEqual2.OutputPorts("Output"), Switch3.InputPorts("Select"))
            CreateLink(Const10.OutputPorts("Output"), IsLessOrEqual2.InputPorts("Input2"))
            CreateLink(Switch3.OutputPorts("Output"), Add1.InputPorts("Input1"))
            CreateLink(ConstPushForce.OutputPorts("Output"), Switch3.InputPorts("Off"))
            ' The same Switch2 output drives the exported port and the DamperCmd tag, so the value
            ' sent out and the value fed back always match.
            CreateLink(Switch2.OutputPorts("Output"), OutputPorts("DamperCmd"))
            CreateLink(Switch2.OutputPorts("Output"), DamperCmdTag.InputPorts("Input"))
            CreateLink(ConstantMaxOpen.OutputPorts("Output"), Limit2.InputPorts("High"))
            CreateLink(ConstantMin.OutputPorts("Output"), Limit2.InputPorts("Low"))
            ' In the ControlMode On case, DamperCmd is DamperPos clamped to 0 to 100. For example,
            ' 120 becomes 100 and -5 becomes 0.
            CreateLink(Limit2.OutputPorts("Output"), Switch2.InputPorts("On"))
            ' FlowDiff is Flow minus FlowSP. With Flow 400 and FlowSP 500 it is -100, the opposite
            ' sign of FlowError's FlowSP minus Flow.
            CreateLink(Subtract8.OutputPorts("Output"), DamperPosTag.InputPorts("Input"))
            ' FlowDiff enters SetDamperCmd only to come back out unchanged as LastFlowDiff.
            CreateLink(DamperCmdOutputTag_2.OutputPorts("Output"), SetDamperCmd.InputPorts("FlowDiff"))
            CreateLink(Init_Pos_DelayTag_1.OutputPorts("Output"), DamperPosition.InputPorts("FlowDiff"))
            CreateLink(ErrorInputTag_2.OutputPorts("Output"), DamperPosition.InputPorts("LastFlowDiff"))
            CreateLink(InputPorts("Flow"), FlowError.InputPorts("Flow"))
            CreateLink(InputPorts("Flow"), Subtract8.InputPorts("Input1"))
            CreateLink(InputPorts("FlowSP"), FlowError.InputPorts("FlowSP"))
            CreateLink(InputPorts("FlowSP"), Subtract8.InputPorts("Input2"))
            CreateLink(InputPorts("MaxFlowSP"), FlowError.InputPorts("MaxFlowSP"))
            CreateLink(InputPorts("DamperResp"), FlowError.InputPorts("DamperResp"))
            CreateLink(InputPorts("DamperFeedback"), Limit1.InputPorts("Input"))
            ' NotEqual1 reads the raw input so that the comparison with -1 does not depend on
            ' Limit1's bounds.
            CreateLink(InputPorts("DamperFeedback"), NotEqual1.InputPorts("Input1"))
            ' ControlMode is a numeric input used directly as Switch2's Select signal.
            CreateLink(InputPorts("ControlMode"), Switch2.InputPorts("Select"))
            CreateLink(InputPorts("DamperPos"), Limit2.InputPorts("Input"))

            'Set Blocks Properties
            _DamperFeedbackTag.TagName = "DamperFeedback"
            _DamperFeedbackTag.Bounds = New Rectangle(984, 120, 96, 12)
            ' Every nested composite and the RisingEdge blocks get the same 1100 by 850 inner
            ' page.
            SetDamperCmd.PageSize = New Size(1100, 850)
            SetDamperCmd.Bounds = New Rectangle(228, 672, 168, 132)
            SetDamperCmd.Name = "Set DamperCmd"
            DamperCmdTag.TagName = "DamperCmd"
            DamperCmdTag.Bounds = New Rectangle(912, 672, 96, 12)
            Limit1.Bounds = New Rectangle(816, 96, 96, 72)
            ' Upper bound of the clamped DamperFeedback tag.
            ConstantMaxDamperPos.SingleValue = 100.0F
            ConstantMaxDamperPos.Bounds = New Rectangle(648, 132, 96, 12)
            ' Lower bound of the clamped DamperFeedback tag; it has the same value as
            ' ConstantMinus1.
            ConstantMinDamperPos.SingleValue = -1.0F
            ConstantMinDamperPos.Bounds = New Rectangle(648, 144, 96, 12)
            _Position5Tag.TagName = "Position5%"
            _Position5Tag.Bounds = New Rectangle(456, 216, 96, 12)
            Or2.Bounds = New Rectangle(228, 504, 96, 84)
            FlowSP_0Tag.TagName = "FlowSP_0"
            FlowSP_0Tag.Bounds = New Rectangle(60, 540, 96, 12)
            _Position_DelayTag.TagName = "Position&Delay"
            _Position_DelayTag.Bounds = New Rectangle(60, 552, 96, 12)
            FlowSP_0_Tag.TagName = "FlowSP_0"
            FlowSP_0_Tag.Bounds = New Rectangle(60, 696, 96, 12)
            _StopMovementTag.TagName = "StopMovement"
            _StopMovementTag.Bounds = New Rectangle(60, 708, 96, 12)
            NextMovementTag.TagName = "NextMovement"
            NextMovementTag.Bounds = New Rectangle(60, 720, 96, 12)
            DamperCmdTag_Tag.TagName = "DamperCmd"
            DamperCmdTag_Tag.Bounds = New Rectangle(60, 732, 96, 12)
            DamperFeedbackTag.TagName = "DamperFeedback"
            DamperFeedbackTag.Bounds = New Rectangle(60, 744, 96, 12)
            ErrorTag.TagName = "Error%"
            ErrorTag.Bounds = New Rectangle(60, 756, 96, 12)
            _Position5Tag_Tag.TagName = "Position5%"
            _Position5Tag_Tag.Bounds = New Rectangle(60, 564, 96, 12)
            StopMovementOrTag.TagName = "StopMovement"
            StopMovementOrTag.Bounds = New Rectangle(60, 528, 96, 12)
            NotEqual1.Bounds = New Rectangle(816, 180, 96, 60)
            ' Comparison value for NotEqual1; InitComplete is false only while the raw feedback
            ' equals this.
            ConstantMinus1.SingleValue = -1.0F
            ConstantMinus1.Bounds = New Rectangle(648, 216, 96, 12)
            _InitCompleteTag.TagName = "InitComplete"
            _InitCompleteTag.Bounds = New Rectangle(984, 204, 96, 12)
            And2.Bounds = New Rectangle(504, 504, 96, 60)
            _InitCompleteTag_Tag.TagName = "InitComplete"
            _InitCompleteTag_Tag.Bounds = New Rectangle(336, 540, 96, 12)
            EnableDamperCmdTag.TagName = "EnableDamperCmd"
            EnableDamperCmdTag.Bounds = New Rectangle(672, 528, 96, 12)
            EnableDamperCmdTag_Tag.TagName = "EnableDamperCmd"
            EnableDamperCmdTag_Tag.Bounds = New Rectangle(60, 780, 96, 12)
            FlowError.PageSize = New Size(1100, 850)
            FlowError.Bounds = New Rectangle(228, 96, 156, 84)
            FlowError.Name = "FlowError"
            FlowSP_0OutputTag.TagName = "FlowSP_0"
            FlowSP_0OutputTag.Bounds = New Rectangle(456, 120, 96, 12)
            ErrorOutputTag.TagName = "Error%"
            ErrorOutputTag.Bounds = New Rectangle(456, 132, 96, 12)
            NextMovementTag_new.TagName = "NextMovement"
            NextMovementTag_new.Bounds = New Rectangle(456, 144, 96, 12)
            _DamperCmdTag_In.TagName = "DamperCmd"
            _DamperCmdTag_In.Bounds = New Rectangle(60, 216, 96, 12)
            _DamperFeedbackTag_In.TagName = "DamperFeedback"
            _DamperFeedbackTag_In.Bounds = New Rectangle(60, 228, 96, 12)
            Init_Pos_DelayTag.TagName = "Position&Delay"
            Init_Pos_DelayTag.Bounds = New Rectangle(456, 228, 96, 12)
            ' Named InitStopMovement rather than StopMovement so that DamperPosition's request is
            ' ORed with the counter and the InitComplete edge instead of publishing StopMovement
            ' directly.
            Init_StopMovementTag.TagName = "InitStopMovement"
            Init_StopMovementTag.Bounds = New Rectangle(456, 240, 96, 12)
            ErrorInputTag.TagName = "Error%"
            ErrorInputTag.Bounds = New Rectangle(60, 240, 96, 12)
            ' This TimerDelay tag is read back by LastPosReachedTag and passed to DamperPosition.
            Init_SetpointDelayTag.TagName = "TimerDelay"
            Init_SetpointDelayTag.Bounds = New Rectangle(468, 708, 96, 12)
            LastPosReachedTag.TagName = "TimerDelay"
            LastPosReachedTag.Bounds = New Rectangle(60, 252, 96, 12)
            Rising.PageSize = New Size(1100, 850)
            Rising.Bounds = New Rectangle(228, 432, 96, 48)
            _InitCompleteTag1.TagName = "InitComplete"
            _InitCompleteTag1.Bounds = New Rectangle(60, 456, 96, 12)
            Or1.Bounds = New Rectangle(504, 408, 96, 72)
            _Init_StopMovementTag.TagName = "InitStopMovement"
            _Init_StopMovementTag.Bounds = New Rectangle(336, 444, 96, 12)
            StopMovement_Tag.TagName = "StopMovement"
            StopMovement_Tag.Bounds = New Rectangle(672, 432, 96, 12)
            DamperPosition.PageSize = New Size(1100, 850)
            DamperPosition.Bounds = New Rectangle(228, 192, 156, 108)
            DamperPosition.Name = "DamperPosition"
            Add1.Bounds = New Rectangle(396, 312, 96, 60)
            ' Counter step. Switch3 selects it through On while Add1 is below Const10.
            Const1.SingleValue = 1.0F
            Const1.Bounds = New Rectangle(60, 336, 96, 12)
            IsLessOrEqual2.Bounds = New Rectangle(684, 312, 120, 60)
            ' Counter limit. Add1 stops growing once it reaches this value.
            Const10.SingleValue = 10.0F
            Const10.Bounds = New Rectangle(516, 348, 96, 12)
            Switch3.Bounds = New Rectangle(228, 312, 96, 72)
            ' Zero step used once the counter reaches 10, which freezes Add1.
            ConstPushForce.SingleValue = 0.0F
            ConstPushForce.Bounds = New Rectangle(60, 348, 96, 12)
            Switch2.Bounds = New Rectangle(744, 660, 96, 72)
            ' Upper bound applied to DamperPos in the ControlMode On path.
            ConstantMaxOpen.SingleValue = 100.0F
            ConstantMaxOpen.Bounds = New Rectangle(336, 612, 96, 12)
            ' Lower bound applied to DamperPos in the ControlMode On path.
            ConstantMin.SingleValue = 0.0F
            ConstantMin.Bounds = New Rectangle(336, 624, 96, 12)
            Limit2.Bounds = New Rectangle(504, 576, 96, 72)
            Subtract8.Bounds = New Rectangle(240, 12, 96, 60)
            ' The variable is named DamperPosTag, but it publishes Subtract8's Flow minus FlowSP
            ' under the FlowDiff tag.
            DamperPosTag.TagName = "FlowDiff"
            DamperPosTag.Bounds = New Rectangle(408, 36, 96, 12)
            DamperCmdOutputTag_2.TagName = "FlowDiff"
            DamperCmdOutputTag_2.Bounds = New Rectangle(60, 768, 96, 12)
            ' Publishes the copy of FlowDiff returned by SetDamperCmd as LastFlowDiff.
            DamperFeedbackOutputTag_2.TagName = "LastFlowDiff"
            DamperFeedbackOutputTag_2.Bounds = New Rectangle(468, 720, 96, 12)
            Init_Pos_DelayTag_1.TagName = "FlowDiff"
            Init_Pos_DelayTag_1.Bounds = New Rectangle(60, 264, 96, 12)
            ErrorInputTag_2.TagName = "LastFlowDiff"
            ErrorInputTag_2.Bounds = New Rectangle(60, 276, 96, 12)

            'Add Blocks to Shape collection
            Shapes.Add(_DamperFeedbackTag)
            ' Each block goes into the Shapes collection of the container whose ports it is linked
            ' with; these are the top-level ones.
            Shapes.Add(SetDamperCmd)
            Shapes.Add(DamperCmdTag)
            Shapes.Add(Limit1)
            Shapes.Add(ConstantMaxDamperPos)
            Shapes.Add(ConstantMinDamperPos)
            Shapes.Add(_Position5Tag)
            Shapes.Add(Or2)
            Shapes.Add(FlowSP_0Tag)
            Shapes.Add(_Position_DelayTag)
            Shapes.Add(FlowSP_0_Tag)
            Shapes.Add(_StopMovementTag)
            Shapes.Add(NextMovementTag)
            Shapes.Add(DamperCmdTag_Tag)
            Shapes.Add(DamperFeedbackTag)
            Shapes.Add(ErrorTag)
            Shapes.Add(_Position5Tag_Tag)
            Shapes.Add(StopMovementOrTag)
            Shapes.Add(NotEqual1)
            Shapes.Add(ConstantMinus1)
            Shapes.Add(_InitCompleteTag)
            Shapes.Add(And2)
            Shapes.Add(_InitCompleteTag_Tag)
            Shapes.Add(EnableDamperCmdTag)
            Shapes.Add(EnableDamperCmdTag_Tag)
            Shapes.Add(FlowError)
            Shapes.Add(FlowSP_0OutputTag)
            Shapes.Add(ErrorOutputTag)
            Shapes.Add(NextMovementTag_new)
            Shapes.Add(_DamperCmdTag_In)
            Shapes.Add(_DamperFeedbackTag_In)
            Shapes.Add(Init_Pos_DelayTag)
            Shapes.Add(Init_StopMovementTag)
            Shapes.Add(ErrorInputTag)
            Shapes.Add(Init_SetpointDelayTag)
            Shapes.Add(LastPosReachedTag)
            Shapes.Add(Rising)
            Shapes.Add(_InitCompleteTag1)
            Shapes.Add(Or1)
            Shapes.Add(_Init_StopMovementTag)
            Shapes.Add(StopMovement_Tag)
            Shapes.Add(DamperPosition)
            Shapes.Add(Add1)
            Shapes.Add(Const1)
            Shapes.Add(IsLessOrEqual2)
            Shapes.Add(Const10)
            Shapes.Add(Switch3)
            Shapes.Add(ConstPushForce)
            Shapes.Add(Switch2)
            Shapes.Add(ConstantMaxOpen)
            Shapes.Add(ConstantMin)
            Shapes.Add(Limit2)
            Shapes.Add(Subtract8)
            Shapes.Add(DamperPosTag)
            Shapes.Add(DamperCmdOutputTag_2)
            Shapes.Add(DamperFeedbackOutputTag_2)
            Shapes.Add(Init_Pos_DelayTag_1)
            Shapes.Add(ErrorInputTag_2)

            'Add blocks To Set DamperCmd composite
            Dim ModeSelect As New IncomingTag()
            ' FlowSP_0Output, StopMovementOutput and NextCommandOutput republish the composite's
            ' inputs as tags inside it. NextCommandOutput publishes under the TagName
            ' NextMovement, which NextCmd reads, while NextCommandOutTag and NextCommandInTag use
            ' the different name NextCommand.
            Dim FlowSP_0Output As New OutgoingTag()
            Dim NextCommandOutput As New OutgoingTag()
            ' ModeSelector is selected by the FlowSP_0 tag and chooses between the constant
            ' DamperOFF and DamperCont.
            Dim ModeSelector As New Switch()
            Dim DamperOFF As New InternalConstantNumeric()
            ' DamperCont is selected by StopMovement and chooses between the clamped feedback and
            ' the stepped NextCommand.
            Dim DamperCont As New Switch()
            Dim Add2 As New Add()
            Dim NextCmd As New IncomingTag()
            ' LimitCmd bounds LastDamperCmd plus NextMovement between Threshold_Low and
            ' Threshold_High.
            Dim LimitCmd As New Limit()
            Dim Threshold_High As New InternalConstantNumeric()
            Dim Threshold_Low As New InternalConstantNumeric()
            Dim NextCommandOutTag As New OutgoingTag()
            Dim NextCommandInTag As New IncomingTag()
            Dim StopMovementInTag As New IncomingTag()
            Dim StopMovementOutput As New OutgoingTag()
            Dim DecreaseTimerTag As New OutgoingTag()
            Dim ErrorGreaterThan As New GreaterThan()
            ' DecreaseSwitch picks the signed step applied to TimerDelay, selected by the
            ' DecreaseTimer tag.
            Dim DecreaseSwitch As New Switch()
            Dim DecreaseT_2 As New IncomingTag()
            Dim Add4 As New Add()
            Dim LimitHigh As New InternalConstantNumeric()
            Dim LimitLow As New InternalConstantNumeric()
            Dim ConstantFlowSP As New InternalConstantNumeric()
            Dim Or3 As New [Or]()
            Dim StopMovementInTag2 As New IncomingTag()
            Dim FlowSP_0InTag As New IncomingTag()
            Dim ConstantDamperPos As New InternalConstantNumeric()
            Dim ConstantFlowSP_2 As New InternalConstantNumeric()
            ' TimerDelayLimit bounds the TimerDelay accumulator between ConstantFlowSP_2 and
            ' LimitHigh.
            Dim TimerDelayLimit As New Limit()

            'Link Blocks in Set DamperCmd composite
            CreateLink(ModeSelect.OutputPorts("Output"), ModeSelector.InputPorts("Select"))
            ' The composite's DamperCmd is 0 when FlowSP_0 is true and DamperCont's output
            ' otherwise, so a non-positive setpoint overrides both stepping and feedback.
            CreateLink(ModeSelector.OutputPorts("Output"), SetDamperCmd.OutputPorts("DamperCmd"))
            CreateLink(DamperOFF.OutputPorts("Output"), ModeSelector.InputPorts("On"))
            CreateLink(DamperCont.OutputPorts("Output"), ModeSelector.InputPorts("Off"))
            ' The next command is LastDamperCmd plus NextMovement, clamped to 0 to 100. For
            ' example, 40 plus 1.5 gives 41.5, while 99.5 plus 1.5 gives 101, which is cut to 100.
            CreateLink(Add2.OutputPorts("Output"), LimitCmd.InputPorts("Input"))
            CreateLink(NextCmd.OutputPorts("Output"), Add2.InputPorts("Input2"))
            CreateLink(LimitCmd.OutputPorts("Output"), NextCommandOutTag.InputPorts("Input"))
            CreateLink(Threshold_High.OutputPorts("Output"), LimitCmd.InputPorts("High"))
            CreateLink(Threshold_Low.OutputPorts("Output"), LimitCmd.InputPorts("Low"))
            ' With StopMovement false, the clamped NextCommand is used. With StopMovement true,
            ' the command is set to the current DamperFeedback instead.
            CreateLink(NextCommandInTag.OutputPorts("Output"), DamperCont.InputPorts("Off"))
            CreateLink(StopMovementInTag.OutputPorts("Output"), DamperCont.InputPorts("Select"))
            ' DecreaseTimer is StopMovement or (Error% > 5) or FlowSP_0.
            CreateLink(ErrorGreaterThan.OutputPorts("Output"), Or3.InputPorts("Input2"))
            ' Add4 adds the selected step to TimerDelayLimit's own previous output, so TimerDelay
            ' moves by 15 on each evaluation. Starting at 5 with DecreaseTimer false, it goes 20,
            ' 35 and up to 300. With DecreaseTimer true, 300 goes to 285, and 5 would drop to -10
            ' but is raised back to 5.
            CreateLink(DecreaseSwitch.OutputPorts("Output"), Add4.InputPorts("Input1"))
            CreateLink(DecreaseT_2.OutputPorts("Output"), DecreaseSwitch.InputPorts("Select"))
            CreateLink(Add4.OutputPorts("Output"), TimerDelayLimit.InputPorts("Input"))
            CreateLink(LimitHigh.OutputPorts("Output"), TimerDelayLimit.InputPorts("High"))
            CreateLink(LimitLow.OutputPorts("Output"), DecreaseSwitch.InputPorts("On"))
            ' The Error% threshold here is a strict greater-than 5. FlowError's NextMovement uses
            ' a separate greater-or-equal 3 test.
            CreateLink(ConstantFlowSP.OutputPorts("Output"), ErrorGreaterThan.InputPorts("Input2"))
            CreateLink(Or3.OutputPorts("Output"), DecreaseTimerTag.InputPorts("Input"))
            CreateLink(StopMovementInTag2.OutputPorts("Output"), Or3.InputPorts("Input1"))
            CreateLink(FlowSP_0InTag.OutputPorts("Output"), Or3.InputPorts("Input3"))
            CreateLink(ConstantDamperPos.OutputPorts("Output"), DecreaseSwitch.InputPorts("Off"))
            CreateLink(ConstantFlowSP_2.OutputPorts("Output"), TimerDelayLimit.InputPorts("Low"))
            CreateLink(TimerDelayLimit.OutputPorts("Output"), SetDamperCmd.OutputPorts("TimerDelay"))
            ' Feedback link that makes TimerDelayLimit hold its value between evaluations as an
            ' accumulator.
            CreateLink(TimerDelayLimit.OutputPorts("Output"), Add4.InputPorts("Input2"))
            CreateLink(SetDamperCmd.InputPorts("FlowSP_0"), FlowSP_0Output.InputPorts("Input"))
            CreateLink(SetDamperCmd.InputPorts("StopMovement"), StopMovementOutput.InputPorts("Input"))
            CreateLink(SetDamperCmd.InputPorts("NextMovement"), NextCommandOutput.InputPorts("Input"))
            ' LastDamperCmd, the block's previous output, is the base that each step adds to.
            CreateLink(SetDamperCmd.InputPorts("LastDamperCmd"), Add2.InputPorts("Input1"))
            ' The feedback used while StopMovement is true is the Limit1-clamped value, between -1
            ' and 100.
            CreateLink(SetDamperCmd.InputPorts("DamperFeedback"), DamperCont.InputPorts("On"))
            CreateLink(SetDamperCmd.InputPorts("Error%"), ErrorGreaterThan.InputPorts("Input1"))
            ' FlowDiff is copied straight to LastFlowDiff without any computation inside this
            ' composite.
            CreateLink(SetDamperCmd.InputPorts("FlowDiff"), SetDamperCmd.OutputPorts("LastFlowDiff"))

            'Set Blocks Properties in Set DamperCmd composite
            ModeSelect.TagName = "FlowSP_0"
            ModeSelect.Bounds = New Rectangle(312, 192, 96, 12)
            FlowSP_0Output.TagName = "FlowSP_0"
            FlowSP_0Output.Bounds = New Rectangle(180, 12, 96, 12)
            NextCommandOutput.TagName = "NextMovement"
            NextCommandOutput.Bounds = New Rectangle(180, 24, 96, 12)
            ModeSelector.Bounds = New Rectangle(480, 144, 96, 72)
            ' Command forced when FlowSP_0 is true.
            DamperOFF.SingleValue = 0.0F
            DamperOFF.Bounds = New Rectangle(312, 168, 96, 12)
            DamperCont.Bounds = New Rectangle(180, 156, 96, 72)
            Add2.Bounds = New Rectangle(180, 60, 96, 60)
            NextCmd.TagName = "NextMovement"
            NextCmd.Bounds = New Rectangle(12, 96, 96, 12)
            LimitCmd.Bounds = New Rectangle(480, 60, 96, 72)
            ' Upper and lower bounds of the stepped command.
            Threshold_High.SingleValue = 100.0F
            Threshold_High.Bounds = New Rectangle(312, 96, 96, 12)
            Threshold_Low.SingleValue = 0.0F
            Threshold_Low.Bounds = New Rectangle(312, 108, 96, 12)
            NextCommandOutTag.TagName = "NextCommand"
            NextCommandOutTag.Bounds = New Rectangle(648, 84, 96, 12)
            NextCommandInTag.TagName = "NextCommand"
            NextCommandInTag.Bounds = New Rectangle(12, 192, 96, 12)
            StopMovementInTag.TagName = "StopMovement"
            StopMovementInTag.Bounds = New Rectangle(12, 204, 96, 12)
            StopMovementOutput.TagName = "StopMovement"
            StopMovementOutput.Bounds = New Rectangle(180, 36, 96, 12)
            DecreaseTimerTag.TagName = "DecreaseTimer"
            DecreaseTimerTag.Bounds = New Rectangle(648, 276, 96, 12)
            ErrorGreaterThan.Bounds = New Rectangle(180, 264, 120, 60)
            DecreaseSwitch.Bounds = New Rectangle(180, 348, 96, 72)
            DecreaseT_2.TagName = "DecreaseTimer"
            DecreaseT_2.Bounds = New Rectangle(12, 396, 96, 12)
            Add4.Bounds = New Rectangle(480, 348, 96, 60)
            ' Upper bound of TimerDelay; despite the name it feeds TimerDelayLimit's High input.
            LimitHigh.SingleValue = 300.0F
            LimitHigh.Bounds = New Rectangle(588, 384, 96, 12)
            ' Despite the name, this is not a bound. It is the -15 step on DecreaseSwitch's On
            ' input, applied while DecreaseTimer is true.
            LimitLow.SingleValue = -15.0F
            LimitLow.Bounds = New Rectangle(12, 372, 96, 12)
            ' Error% threshold for ErrorGreaterThan; an Error% of exactly 5 does not count.
            ConstantFlowSP.SingleValue = 5.0F
            ConstantFlowSP.Bounds = New Rectangle(12, 300, 96, 12)
            Or3.Bounds = New Rectangle(480, 252, 96, 72)
            StopMovementInTag2.TagName = "StopMovement"
            StopMovementInTag2.Bounds = New Rectangle(312, 276, 96, 12)
            FlowSP_0InTag.TagName = "FlowSP_0"
            FlowSP_0InTag.Bounds = New Rectangle(312, 300, 96, 12)
            ' Positive step on DecreaseSwitch's Off input, applied while DecreaseTimer is false.
            ConstantDamperPos.SingleValue = 15.0F
            ConstantDamperPos.Bounds = New Rectangle(12, 384, 96, 12)
            ' Lower bound of TimerDelay via TimerDelayLimit's Low input.
            ConstantFlowSP_2.SingleValue = 5.0F
            ConstantFlowSP_2.Bounds = New Rectangle(588, 396, 96, 12)
            TimerDelayLimit.Bounds = New Rectangle(756, 348, 96, 72)

            ' The SetDamperCmd blocks go into that composite's own Shapes collection.
            SetDamperCmd.Shapes.Add(ModeSelect)
            SetDamperCmd.Shapes.Add(FlowSP_0Output)
            SetDamperCmd.Shapes.Add(NextCommandOutput)
            SetDamperCmd.Shapes.Add(ModeSelector)
            SetDamperCmd.Shapes.Add(DamperOFF)
            SetDamperCmd.Shapes.Add(DamperCont)
            SetDamperCmd.Shapes.Add(Add2)
            SetDamperCmd.Shapes.Add(NextCmd)
            SetDamperCmd.Shapes.Add(LimitCmd)
            SetDamperCmd.Shapes.Add(Threshold_High)
            SetDamperCmd.Shapes.Add(Threshold_Low)
            SetDamperCmd.Shapes.Add(NextCommandOutTag)
            SetDamperCmd.Shapes.Add(NextCommandInTag)
            SetDamperCmd.Shapes.Add(StopMovementInTag)
            SetDamperCmd.Shapes.Add(StopMovementOutput)
            SetDamperCmd.Shapes.Add(DecreaseTimerTag)
            SetDamperCmd.Shapes.Add(ErrorGreaterThan)
            SetDamperCmd.Shapes.Add(DecreaseSwitch)
            SetDamperCmd.Shapes.Add(DecreaseT_2)
            SetDamperCmd.Shapes.Add(Add4)
            SetDamperCmd.Shapes.Add(LimitHigh)
            SetDamperCmd.Shapes.Add(LimitLow)
            SetDamperCmd.Shapes.Add(ConstantFlowSP)
            SetDamperCmd.Shapes.Add(Or3)
            SetDamperCmd.Shapes.Add(StopMovementInTag2)
            SetDamperCmd.Shapes.Add(FlowSP_0InTag)
            SetDamperCmd.Shapes.Add(ConstantDamperPos)
            SetDamperCmd.Shapes.Add(ConstantFlowSP_2)
            SetDamperCmd.Shapes.Add(TimerDelayLimit)

            'Add blocks to FlowError composite
            Dim Subtract9 As New Subtract()
            ' The three incoming MaxFlowSP tags read the output of MaximumMaxFlowSP, not the raw
            ' input, so every use of MaxFlowSP below is at least 100.
            Dim MaxFlowSPHighTag As New IncomingTag()
            Dim MaxFlowSPTag As New IncomingTag()
            Dim MultiplyNeg As New Multiply()
            Dim ConstantNeg As New InternalConstantNumeric()
            Dim FlowSPTag As New IncomingTag()
            Dim Limit_Composite As New Limit()
            Dim ConstantPercent As New InternalConstantNumeric()
            Dim Multiply1_2 As New Multiply()
            Dim MaxFlowSPNomTag As New IncomingTag()
            Dim DivideMaxFlow As New Divide()
            Dim Absolute5 As New Absolute()
            Dim ConstantFlow As New InternalConstantNumeric()
            Dim FlowSPNomTag As New IncomingTag()
            Dim MaxFlowSP5NomTag As New IncomingTag()
            Dim MaxFlowSP5NomOutTag As New OutgoingTag()
            Dim MaximumNom As New Maximum()
            Dim DivideMaxFlow_2 As New Divide()
            Dim ConstantZeroFlow As New InternalConstantNumeric()
            Dim ConstantZeroFlowSP As New InternalConstantNumeric()
            Dim FlowSPOutTag As New OutgoingTag()
            Dim MaximumFlow As New Maximum()
            Dim MaximumFlowSP As New Maximum()
            Dim FlowSPIsZero As New LessOrEqual()
            Dim FlowSPZeroTag As New IncomingTag()
            Dim ConstantZero As New InternalConstantNumeric()
            Dim DivideError As New Divide()
            Dim MultiplyResp As New Multiply()
            Dim DamperRespTag As New IncomingTag()
            Dim NextMovementSwitch As New Switch()
            Dim ConstantNoMovement As New InternalConstantNumeric()
            Dim FlowErrorTag As New IncomingTag()
            Dim ErrorGreaterOrEqual As New GreaterOrEqual()
            Dim ErrorPercentTag As New IncomingTag()
            Dim ConstantErrorThreshold As New InternalConstantNumeric()
            Dim MaxFlowSPErrorTag As New IncomingTag()
            Dim MaximumMaxFlowSP As New Maximum()
            Dim ConstantMinMaxFlowSP As New InternalConstantNumeric()
            Dim MaxFlowSPOutTag As New OutgoingTag()
            Dim ConstantRespHigh As New InternalConstantNumeric()
            Dim ConstantRespLow As New InternalConstantNumeric()
            Dim DamperRespOutTag As New OutgoingTag()
            Dim FlowErrorOutTag As New OutgoingTag()
            Dim FlowErrorTag2 As New IncomingTag()
            Dim ErrorPercentOutTag As New OutgoingTag()
            Dim RespBetween As New Between()
            Dim RespSwitch As New Switch()
            Dim ConstantDefaultResp As New InternalConstantNumeric()

            'Create links in FlowError composite
            CreateLink(Subtract9.OutputPorts("Output"), Limit_Composite.InputPorts("Input"))
            ' FlowError is FlowSP minus Flow, clamped to plus or minus MaxFlowSP. Negative flow
            ' counts as 0 through MaximumFlow.
            CreateLink(MaxFlowSPHighTag.OutputPorts("Output"), Limit_Composite.InputPorts("High"))
            CreateLink(MaxFlowSPTag.OutputPorts("Output"), MultiplyNeg.InputPorts("Input1"))
            ' The low bound is MaxFlowSP times -1, so the clamp is symmetric about zero.
            CreateLink(MultiplyNeg.OutputPorts("Output"), Limit_Composite.InputPorts("Low"))
            CreateLink(ConstantNeg.OutputPorts("Output"), MultiplyNeg.InputPorts("Input2"))
            ' The FlowSP tag here is max(FlowSP, 0) from MaximumFlowSP, not the raw input.
            CreateLink(FlowSPTag.OutputPorts("Output"), Subtract9.InputPorts("Input1"))
            CreateLink(Limit_Composite.OutputPorts("Output"), FlowErrorOutTag.InputPorts("Input"))
            CreateLink(ConstantPercent.OutputPorts("Output"), Multiply1_2.InputPorts("Input2"))
            ' Error% = |FlowError| / MaxFlowSP5%Nom * 100. For example, with Flow 400, FlowSP 500
            ' and MaxFlowSP 1000, FlowError is 100, MaxFlowSP5%Nom is max(1000 / 20, 500) = 500,
            ' and Error% is 100 / 500 * 100 = 20. Error% is never negative.
            CreateLink(Multiply1_2.OutputPorts("Output"), FlowError.OutputPorts("Error%"))
            CreateLink(Multiply1_2.OutputPorts("Output"), ErrorPercentOutTag.InputPorts("Input"))
            CreateLink(MaxFlowSPNomTag.OutputPorts("Output"), DivideMaxFlow.InputPorts("Input1"))
            ' MaxFlowSP5%Nom is the larger of MaxFlowSP / 20 and FlowSP. Because the MaxFlowSP tag
            ' is at least 100, this divisor is at least 5 and never zero.
            CreateLink(DivideMaxFlow.OutputPorts("Output"), MaximumNom.InputPorts("Input1"))
            ' Only the absolute error is used for the percentage, so its sign is lost here;
            ' NextMovement keeps the sign.
            CreateLink(Absolute5.OutputPorts("Output"), DivideMaxFlow_2.InputPorts("Input1"))
            CreateLink(ConstantFlow.OutputPorts("Output"), DivideMaxFlow.InputPorts("Input2"))
            CreateLink(FlowSPNomTag.OutputPorts("Output"), MaximumNom.InputPorts("Input2"))
            CreateLink(MaxFlowSP5NomTag.OutputPorts("Output"), DivideMaxFlow_2.InputPorts("Input2"))
            CreateLink(MaximumNom.OutputPorts("Output"), MaxFlowSP5NomOutTag.InputPorts("Input"))
            CreateLink(DivideMaxFlow_2.OutputPorts("Output"), Multiply1_2.InputPorts("Input1"))
            CreateLink(ConstantZeroFlow.OutputPorts("Output"), MaximumFlow.InputPorts("Input2"))
            CreateLink(ConstantZeroFlowSP.OutputPorts("Output"), MaximumFlowSP.InputPorts("Input2"))
            ' Flow below 0 is treated as 0 before the subtraction.
            CreateLink(MaximumFlow.OutputPorts("Output"), Subtract9.InputPorts("Input2"))
            ' Publishes max(FlowSP, 0) as the FlowSP tag inside the composite.
            CreateLink(MaximumFlowSP.OutputPorts("Output"), FlowSPOutTag.InputPorts("Input"))
            ' FlowSP_0 is true when the clamped FlowSP is at most 0, so a raw FlowSP of -20 or 0
            ' gives true and 0.1 gives false.
            CreateLink(FlowSPIsZero.OutputPorts("Output"), FlowError.OutputPorts("FlowSP_0"))
            CreateLink(FlowSPZeroTag.OutputPorts("Output"), FlowSPIsZero.InputPorts("Input1"))
            CreateLink(ConstantZero.OutputPorts("Output"), FlowSPIsZero.InputPorts("Input2"))
            CreateLink(DivideError.OutputPorts("Output"), MultiplyResp.InputPorts("Input1"))
            ' When Error% >= 3, NextMovement = FlowError / MaxFlowSP * DamperResp; otherwise it is
            ' 0. With FlowError 100, MaxFlowSP 1000 and DamperResp 15 it is 1.5. With FlowError
            ' -100 it is -1.5.
            CreateLink(MultiplyResp.OutputPorts("Output"), NextMovementSwitch.InputPorts("On"))
            CreateLink(DamperRespTag.OutputPorts("Output"), MultiplyResp.InputPorts("Input2"))
            CreateLink(NextMovementSwitch.OutputPorts("Output"), FlowError.OutputPorts("NextMovement"))
            CreateLink(ConstantNoMovement.OutputPorts("Output"), NextMovementSwitch.InputPorts("Off"))
            CreateLink(FlowErrorTag.OutputPorts("Output"), DivideError.InputPorts("Input1"))
            CreateLink(ErrorGreaterOrEqual.OutputPorts("Output"), NextMovementSwitch.InputPorts("Select"))
            CreateLink(ErrorPercentTag.OutputPorts("Output"), ErrorGreaterOrEqual.InputPorts("Input1"))
            CreateLink(ConstantErrorThreshold.OutputPorts("Output"), ErrorGreaterOrEqual.InputPorts("Input2"))
            ' The divisor is the MaxFlowSP tag, which is at least 100, so DivideError never
            ' divides by zero.
            CreateLink(MaxFlowSPErrorTag.OutputPorts("Output"), DivideError.InputPorts("Input2"))
            ' The MaxFlowSP tag is the largest of the MaxFlowSP input, 100 and FlowSP. For
            ' example, inputs 50 and 80 give 100, and FlowSP 1200 with MaxFlowSP 1000 gives 1200.
            CreateLink(MaximumMaxFlowSP.OutputPorts("Output"), MaxFlowSPOutTag.InputPorts("Input"))
            CreateLink(ConstantMinMaxFlowSP.OutputPorts("Output"), MaximumMaxFlowSP.InputPorts("Input2"))
            CreateLink(ConstantRespHigh.OutputPorts("Output"), RespBetween.InputPorts("HighLimit"))
            CreateLink(ConstantRespLow.OutputPorts("Output"), RespBetween.InputPorts("LowLimit"))
            CreateLink(FlowErrorTag2.OutputPorts("Output"), Absolute5.InputPorts("Input"))
            ' RespSwitch passes DamperResp when RespBetween says it lies between 1 and 100.
            ' Otherwise it passes ConstantDefaultResp, 10.
            CreateLink(RespBetween.OutputPorts("Output"), RespSwitch.InputPorts("Select"))
            CreateLink(RespSwitch.OutputPorts("Output"), DamperRespOutTag.InputPorts("Input"))
            CreateLink(ConstantDefaultResp.OutputPorts("Output"), RespSwitch.InputPorts("Off"))
            CreateLink(FlowError.InputPorts("Flow"), MaximumFlow.InputPorts("Input1"))
            CreateLink(FlowError.InputPorts("FlowSP"), MaximumFlowSP.InputPorts("Input1"))
            CreateLink(FlowError.InputPorts("FlowSP"), MaximumMaxFlowSP.InputPorts("Input3"))
            CreateLink(FlowError.InputPorts("MaxFlowSP"), MaximumMaxFlowSP.InputPorts("Input1"))
            CreateLink(FlowError.InputPorts("DamperResp"), RespBetween.InputPorts("Input"))
            ' The same DamperResp input is both tested by RespBetween and used as the On value, so
            ' an accepted value passes unchanged.
            CreateLink(FlowError.InputPorts("DamperResp"), RespSwitch.InputPorts("On"))

            'Set Blocks Properties in FlowError composite
            Subtract9.Bounds = New Rectangle(468, 156, 96, 60)
            MaxFlowSPHighTag.TagName = "MaxFlowSP"
            MaxFlowSPHighTag.Bounds = New Rectangle(576, 192, 96, 12)
            MaxFlowSPTag.TagName = "MaxFlowSP"
            MaxFlowSPTag.Bounds = New Rectangle(300, 252, 96, 12)
            MultiplyNeg.Bounds = New Rectangle(468, 228, 96, 60)
            ' Multiplier that turns MaxFlowSP into the negative clamp bound.
            ConstantNeg.SingleValue = -1.0F
            ConstantNeg.Bounds = New Rectangle(300, 264, 96, 12)
            FlowSPTag.TagName = "FlowSP"
            FlowSPTag.Bounds = New Rectangle(300, 180, 96, 12)
            Limit_Composite.Bounds = New Rectangle(744, 156, 96, 72)
            ' Scales the error ratio to a percentage.
            ConstantPercent.SingleValue = 100.0F
            ConstantPercent.Bounds = New Rectangle(576, 408, 96, 12)
            Multiply1_2.Bounds = New Rectangle(744, 372, 96, 60)
            MaxFlowSPNomTag.TagName = "MaxFlowSP"
            MaxFlowSPNomTag.Bounds = New Rectangle(24, 324, 96, 12)
            DivideMaxFlow.Bounds = New Rectangle(192, 300, 96, 60)
            Absolute5.Bounds = New Rectangle(192, 372, 96, 48)
            ' Divisor applied to MaxFlowSP in the MaxFlowSP5%Nom computation.
            ConstantFlow.SingleValue = 20.0F
            ConstantFlow.Bounds = New Rectangle(24, 336, 96, 12)
            FlowSPNomTag.TagName = "FlowSP"
            FlowSPNomTag.Bounds = New Rectangle(300, 336, 96, 12)
            ' MaxFlowSP5%Nom is published and read only inside FlowError, as the Error% divisor.
            MaxFlowSP5NomTag.TagName = "MaxFlowSP5%Nom"
            MaxFlowSP5NomTag.Bounds = New Rectangle(300, 408, 96, 12)
            MaxFlowSP5NomOutTag.TagName = "MaxFlowSP5%Nom"
            MaxFlowSP5NomOutTag.Bounds = New Rectangle(636, 324, 96, 12)
            MaximumNom.Bounds = New Rectangle(468, 300, 96, 60)
            DivideMaxFlow_2.Bounds = New Rectangle(468, 372, 96, 60)
            ConstantZeroFlow.SingleValue = 0.0F
            ConstantZeroFlow.Bounds = New Rectangle(24, 204, 96, 12)
            ConstantZeroFlowSP.SingleValue = 0.0F
            ConstantZeroFlowSP.Bounds = New Rectangle(24, 132, 96, 12)
            FlowSPOutTag.TagName = "FlowSP"
            FlowSPOutTag.Bounds = New Rectangle(360, 120, 96, 12)
            MaximumFlow.Bounds = New Rectangle(192, 168, 96, 60)
            MaximumFlowSP.Bounds = New Rectangle(192, 96, 96, 60)
            FlowSPIsZero.Bounds = New Rectangle(192, 444, 120, 60)
            FlowSPZeroTag.TagName = "FlowSP"
            FlowSPZeroTag.Bounds = New Rectangle(24, 468, 96, 12)
            ConstantZero.SingleValue = 0.0F
            ConstantZero.Bounds = New Rectangle(24, 480, 96, 12)
            DivideError.Bounds = New Rectangle(192, 516, 96, 60)
            MultiplyResp.Bounds = New Rectangle(468, 516, 96, 60)
            DamperRespTag.TagName = "DamperResp"
            DamperRespTag.Bounds = New Rectangle(300, 552, 96, 12)
            NextMovementSwitch.Bounds = New Rectangle(744, 516, 96, 72)
            ConstantNoMovement.SingleValue = 0.0F
            ConstantNoMovement.Bounds = New Rectangle(576, 552, 96, 12)
            FlowErrorTag.TagName = "FlowError"
            FlowErrorTag.Bounds = New Rectangle(24, 540, 96, 12)
            ErrorGreaterOrEqual.Bounds = New Rectangle(468, 588, 120, 60)
            ErrorPercentTag.TagName = "Error%"
            ErrorPercentTag.Bounds = New Rectangle(300, 612, 96, 12)
            ' Minimum Error% for a nonzero NextMovement; the comparison is greater-or-equal.
            ConstantErrorThreshold.SingleValue = 3.0F
            ConstantErrorThreshold.Bounds = New Rectangle(300, 624, 96, 12)
            MaxFlowSPErrorTag.TagName = "MaxFlowSP"
            MaxFlowSPErrorTag.Bounds = New Rectangle(24, 552, 96, 12)
            MaximumMaxFlowSP.Bounds = New Rectangle(192, 12, 96, 72)
            ' Floor of the MaxFlowSP tag, which keeps both divisors positive.
            ConstantMinMaxFlowSP.SingleValue = 100.0F
            ConstantMinMaxFlowSP.Bounds = New Rectangle(24, 48, 96, 12)
            MaxFlowSPOutTag.TagName = "MaxFlowSP"
            MaxFlowSPOutTag.Bounds = New Rectangle(360, 36, 96, 12)
            ' Accepted range for DamperResp; values outside it are replaced by
            ' ConstantDefaultResp.
            ConstantRespHigh.SingleValue = 100.0F
            ConstantRespHigh.Bounds = New Rectangle(432, 96, 96, 12)
            ConstantRespLow.SingleValue = 1.0F
            ConstantRespLow.Bounds = New Rectangle(432, 84, 96, 12)
            DamperRespOutTag.TagName = "DamperResp"
            DamperRespOutTag.Bounds = New Rectangle(996, 48, 96, 12)
            FlowErrorOutTag.TagName = "FlowError"
            FlowErrorOutTag.Bounds = New Rectangle(912, 180, 96, 12)
            FlowErrorTag2.TagName = "FlowError"
            FlowErrorTag2.Bounds = New Rectangle(24, 396, 96, 12)
            ErrorPercentOutTag.TagName = "Error%"
            ErrorPercentOutTag.Bounds = New Rectangle(912, 408, 96, 12)
            RespBetween.PageSize = New Size(1100, 850)
            RespBetween.Bounds = New Rectangle(588, 48, 120, 72)
            RespSwitch.Bounds = New Rectangle(864, 24, 96, 72)
            ' DamperResp used when the input falls outside 1 to 100.
            ConstantDefaultResp.SingleValue = 10.0F
            ConstantDefaultResp.Bounds = New Rectangle(720, 60, 96, 12)

            ' The FlowError blocks go into that composite's own Shapes collection.
            FlowError.Shapes.Add(Subtract9)
            FlowError.Shapes.Add(MaxFlowSPHighTag)
            FlowError.Shapes.Add(MaxFlowSPTag)
            FlowError.Shapes.Add(MultiplyNeg)
            FlowError.Shapes.Add(ConstantNeg)
            FlowError.Shapes.Add(FlowSPTag)
            FlowError.Shapes.Add(Limit_Composite)
            FlowError.Shapes.Add(ConstantPercent)
            FlowError.Shapes.Add(Multiply1_2)
            FlowError.Shapes.Add(MaxFlowSPNomTag)
            FlowError.Shapes.Add(DivideMaxFlow)
            FlowError.Shapes.Add(Absolute5)
            FlowError.Shapes.Add(ConstantFlow)
            FlowError.Shapes.Add(FlowSPNomTag)
            FlowError.Shapes.Add(MaxFlowSP5NomTag)
            FlowError.Shapes.Add(MaxFlowSP5NomOutTag)
            FlowError.Shapes.Add(MaximumNom)
            FlowError.Shapes.Add(DivideMaxFlow_2)
            FlowError.Shapes.Add(ConstantZeroFlow)
            FlowError.Shapes.Add(ConstantZeroFlowSP)
            FlowError.Shapes.Add(FlowSPOutTag)
            FlowError.Shapes.Add(MaximumFlow)
            FlowError.Shapes.Add(MaximumFlowSP)
            FlowError.Shapes.Add(FlowSPIsZero)
            FlowError.Shapes.Add(FlowSPZeroTag)
            FlowError.Shapes.Add(ConstantZero)
            FlowError.Shapes.Add(DivideError)
            FlowError.Shapes.Add(MultiplyResp)
            FlowError.Shapes.Add(DamperRespTag)
            FlowError.Shapes.Add(NextMovementSwitch)
            FlowError.Shapes.Add(ConstantNoMovement)
            FlowError.Shapes.Add(FlowErrorTag)
            FlowError.Shapes.Add(ErrorGreaterOrEqual)
            FlowError.Shapes.Add(ErrorPercentTag)
            FlowError.Shapes.Add(ConstantErrorThreshold)
            FlowError.Shapes.Add(MaxFlowSPErrorTag)
            FlowError.Shapes.Add(MaximumMaxFlowSP)
            FlowError.Shapes.Add(ConstantMinMaxFlowSP)
            FlowError.Shapes.Add(MaxFlowSPOutTag)
            FlowError.Shapes.Add(ConstantRespHigh)
            FlowError.Shapes.Add(ConstantRespLow)
            FlowError.Shapes.Add(DamperRespOutTag)
            FlowError.Shapes.Add(FlowErrorOutTag)
            FlowError.Shapes.Add(FlowErrorTag2)
            FlowError.Shapes.Add(ErrorPercentOutTag)
            FlowError.Shapes.Add(RespBetween)
            FlowError.Shapes.Add(RespSwitch)
            FlowError.Shapes.Add(ConstantDefaultResp)

            'Add blocks to DamperPosition composite
            Dim Const1_25 As New InternalConstantNumeric()
            ' PosReachedOutTag publishes PositionReached, which is read by four incoming tags and
            ' used in Position5%, Position&Delay, StopMovement and the timer enable.
            Dim PosReachedOutTag As New OutgoingTag()
            Dim SubtractPos As New Subtract()
            Dim AbsolutePos As New Absolute()
            Dim PosLessOrEqual As New LessOrEqual()
            Dim AndPosition5 As New [And]()
            Dim PosReachedTag1 As New IncomingTag()
            Dim ErrorLessOrEqual As New LessOrEqual()
            Dim Const2 As New InternalConstantNumeric()
            Dim RisingStop As New RisingEdge()
            Dim Const5 As New InternalConstantNumeric()
            Dim ErrorGreaterOrEqual5 As New GreaterOrEqual()
            Dim AndPosDelay As New [And]()
            Dim ConstTimerZero As New InternalConstantNumeric()
            Dim PosReachedTag2 As New IncomingTag()
            Dim AndStop As New [And]()
            Dim NotPosReached As New [Not]()
            Dim PosReachedTag3 As New IncomingTag()
            Dim SetTimerDelay As New SimpleConditionalBlock()
            Dim NotPosReached2 As New [Not]()
            Dim TimerLessOrEqual As New LessOrEqual()
            Dim PosReachedTag4 As New IncomingTag()
            Dim InternalTimer1 As New InternalTimer()
            ' Both inner timers have self-resource management disabled, and their IndexProperty is
            ' linked to this block's InternalTimerResourceIndex. The timer index is therefore set
            ' only through the outer block. InternalTimer1 has only its output used here.
            DirectCast(InternalTimer1, ISelfResourceManageable).ResourceManagementEnabled = False
            InternalTimerResourceIndexProperty.AddLinkedProperty(InternalTimer1.IndexProperty)
            Dim OrTimerEnable As New [Or]()
            Dim FlowDiffPositive As New GreaterOrEqual()
            Dim ConstFlowDiffZero As New InternalConstantNumeric()
            Dim ConstLastFlowDiffZero As New InternalConstantNumeric()
            Dim LastFlowDiffPositive As New GreaterOrEqual()
            Dim Xor1 As New [Xor]()
            Dim OrDirectionChange As New [Or]()
            Dim SubtractTimer As New Subtract()
            Dim ActTimerDelay As New OutgoingTag()
            Dim ActTimerDelayTag As New IncomingTag()
            Dim ElapsedGreaterOrEqual As New GreaterOrEqual()
            Dim ConstElapsed5 As New InternalConstantNumeric()

            ' SetTimerDelay is a SimpleConditionalBlock gated by OrTimerEnable. It passes
            ' TimerDelay to InternalTimer2 and to ActTimerDelay.
            SetTimerDelay.CreateExportedInput("TimerDelay", PortType.Numeric, New Point(12, 36))
            SetTimerDelay.CreateExportedOutput("ActTimerDelay", PortType.Numeric, New Point(348, 60))

            'Create links in DamperPosition composite
            CreateLink(Const1_25.OutputPorts("Output"), PosLessOrEqual.InputPorts("Input2"))
            CreateLink(SubtractPos.OutputPorts("Output"), AbsolutePos.InputPorts("Input"))
            CreateLink(AbsolutePos.OutputPorts("Output"), PosLessOrEqual.InputPorts("Input1"))
            CreateLink(PosLessOrEqual.OutputPorts("Output"), PosReachedOutTag.InputPorts("Input"))
            ' Position5% is (ActTimerDelay - timer >= 5) and (Error% >= 5) and PositionReached. It
            ' is exported and also re-enables SetTimerDelay.
            CreateLink(AndPosition5.OutputPorts("Output"), DamperPosition.OutputPorts("Position5%"))
            CreateLink(AndPosition5.OutputPorts("Output"), OrTimerEnable.InputPorts("Input3"))
            CreateLink(PosReachedTag1.OutputPorts("Output"), AndPosition5.InputPorts("Input3"))
            ' Error% <= 2 counts as a condition to stop, alongside a sign change of the flow
            ' difference.
            CreateLink(ErrorLessOrEqual.OutputPorts("Output"), OrDirectionChange.InputPorts("Input1"))
            CreateLink(Const2.OutputPorts("Output"), ErrorLessOrEqual.InputPorts("Input2"))
            ' StopMovement is the rising edge of AndStop, so it signals only when the stop
            ' condition turns true, not while it stays true.
            CreateLink(RisingStop.OutputPorts("Output"), DamperPosition.OutputPorts("StopMovement"))
            CreateLink(Const5.OutputPorts("Output"), ErrorGreaterOrEqual5.InputPorts("Input2"))
            CreateLink(ErrorGreaterOrEqual5.OutputPorts("Output"), AndPosition5.InputPorts("Input2"))
            ' Position&Delay is (InternalTimer1 output <= 0) and PositionReached.
            CreateLink(AndPosDelay.OutputPorts("Output"), DamperPosition.OutputPorts("Position&Delay"))
            CreateLink(AndPosDelay.OutputPorts("Output"), OrTimerEnable.InputPorts("Input2"))
            CreateLink(ConstTimerZero.OutputPorts("Output"), TimerLessOrEqual.InputPorts("Input2"))
            CreateLink(PosReachedTag2.OutputPorts("Output"), AndPosDelay.InputPorts("Input2"))
            CreateLink(AndStop.OutputPorts("Output"), RisingStop.InputPorts("Input"))
            ' A stop is requested only while the position is not reached, and only when either
            ' Error% is small or the flow difference has changed sign.
            CreateLink(NotPosReached.OutputPorts("Output"), AndStop.InputPorts("Input2"))
            CreateLink(PosReachedTag3.OutputPorts("Output"), NotPosReached.InputPorts("Input"))
            CreateLink(SetTimerDelay.OutputPorts("ActTimerDelay"), ActTimerDelay.InputPorts("Input"))
            ' SetTimerDelay is enabled while the position is not reached, or when Position&Delay
            ' or Position5% holds.
            CreateLink(NotPosReached2.OutputPorts("Output"), OrTimerEnable.InputPorts("Input1"))
            CreateLink(TimerLessOrEqual.OutputPorts("Output"), AndPosDelay.InputPorts("Input1"))
            CreateLink(PosReachedTag4.OutputPorts("Output"), NotPosReached2.InputPorts("Input"))
            CreateLink(InternalTimer1.OutputPorts("Output"), TimerLessOrEqual.InputPorts("Input1"))
            CreateLink(InternalTimer1.OutputPorts("Output"), SubtractTimer.InputPorts("Input2"))
            CreateLink(OrTimerEnable.OutputPorts("Output"), SetTimerDelay.InputPorts("Enabled"))
            ' FlowDiffPositive and LastFlowDiffPositive test >= 0, so Xor1 is true when the two
            ' values fall on different sides of zero. For example, FlowDiff -100 and LastFlowDiff
            ' 20 differ, and FlowDiff 0 and LastFlowDiff -3 also differ, because 0 counts as
            ' nonnegative.
            CreateLink(FlowDiffPositive.OutputPorts("Output"), Xor1.InputPorts("Input1"))
            CreateLink(ConstFlowDiffZero.OutputPorts("Output"), FlowDiffPositive.InputPorts("Input2"))
            CreateLink(ConstLastFlowDiffZero.OutputPorts("Output"), LastFlowDiffPositive.InputPorts("Input2"))
            CreateLink(LastFlowDiffPositive.OutputPorts("Output"), Xor1.InputPorts("Input2"))
            CreateLink(Xor1.OutputPorts("Output"), OrDirectionChange.InputPorts("Input2"))
            CreateLink(OrDirectionChange.OutputPorts("Output"), AndStop.InputPorts("Input1"))
            ' The elapsed value is ActTimerDelay minus InternalTimer1's output. With ActTimerDelay
            ' 20 and a timer output of 14 it is 6, which passes the >= 5 test.
            CreateLink(SubtractTimer.OutputPorts("Output"), ElapsedGreaterOrEqual.InputPorts("Input1"))
            CreateLink(ActTimerDelayTag.OutputPorts("Output"), SubtractTimer.InputPorts("Input1"))
            CreateLink(ElapsedGreaterOrEqual.OutputPorts("Output"), AndPosition5.InputPorts("Input1"))
            CreateLink(ConstElapsed5.OutputPorts("Output"), ElapsedGreaterOrEqual.InputPorts("Input2"))
            ' Subtraction order does not matter for PositionReached because AbsolutePos removes
            ' the sign.
            CreateLink(DamperPosition.InputPorts("DamperCmd"), SubtractPos.InputPorts("Input1"))
            CreateLink(DamperPosition.InputPorts("DamperFeedback"), SubtractPos.InputPorts("Input2"))
            ' Error% feeds two tests, <= 2 for stopping and >= 5 for Position5%. Values between
            ' them, such as 3, satisfy neither.
            CreateLink(DamperPosition.InputPorts("Error%"), ErrorLessOrEqual.InputPorts("Input1"))
            CreateLink(DamperPosition.InputPorts("Error%"), ErrorGreaterOrEqual5.InputPorts("Input1"))
            CreateLink(DamperPosition.InputPorts("TimerDelay"), SetTimerDelay.InputPorts("TimerDelay"))
            CreateLink(DamperPosition.InputPorts("FlowDiff"), FlowDiffPositive.InputPorts("Input1"))
            CreateLink(DamperPosition.InputPorts("LastFlowDiff"), LastFlowDiffPositive.InputPorts("Input1"))

            'Set Blocks Properties in DamperPosition composite
            Const1_25.SingleValue = 1.25F
            Const1_25.Bounds = New Rectangle(456, 84, 96, 12)
            ' All five PositionReached tags in this composite share this name; renaming one
            ' disconnects it from PosLessOrEqual.
            PosReachedOutTag.TagName = "PositionReached"
            PosReachedOutTag.Bounds = New Rectangle(816, 72, 96, 12)
            SubtractPos.Bounds = New Rectangle(180, 48, 96, 60)
            AbsolutePos.Bounds = New Rectangle(348, 48, 96, 48)
            PosLessOrEqual.Bounds = New Rectangle(624, 48, 120, 60)
            AndPosition5.Bounds = New Rectangle(516, 408, 96, 72)
            PosReachedTag1.TagName = "PositionReached"
            PosReachedTag1.Bounds = New Rectangle(348, 456, 96, 12)
            ErrorLessOrEqual.Bounds = New Rectangle(192, 492, 120, 60)
            ' Error% at or below this value makes OrDirectionChange true.
            Const2.SingleValue = 2.0F
            Const2.Bounds = New Rectangle(24, 528, 96, 12)
            RisingStop.PageSize = New Size(1100, 850)
            RisingStop.Bounds = New Rectangle(828, 492, 96, 48)
            ' Minimum Error% for Position5%.
            Const5.SingleValue = 5.0F
            Const5.Bounds = New Rectangle(24, 456, 96, 12)
            ErrorGreaterOrEqual5.Bounds = New Rectangle(192, 420, 120, 60)
            AndPosDelay.Bounds = New Rectangle(492, 240, 96, 60)
            ' InternalTimer1's output must be at most this value for Position&Delay.
            ConstTimerZero.SingleValue = 0.0F
            ConstTimerZero.Bounds = New Rectangle(24, 276, 96, 12)
            PosReachedTag2.TagName = "PositionReached"
            PosReachedTag2.Bounds = New Rectangle(336, 276, 96, 12)
            AndStop.Bounds = New Rectangle(672, 492, 96, 60)
            NotPosReached.Bounds = New Rectangle(192, 708, 96, 48)
            PosReachedTag3.TagName = "PositionReached"
            PosReachedTag3.Bounds = New Rectangle(24, 732, 96, 12)
            SetTimerDelay.PageSize = New Size(1100, 850)
            SetTimerDelay.Bounds = New Rectangle(792, 120, 156, 60)
            SetTimerDelay.Name = "SetTimerDelay"
            NotPosReached2.Bounds = New Rectangle(492, 168, 96, 48)
            TimerLessOrEqual.Bounds = New Rectangle(192, 240, 120, 60)
            PosReachedTag4.TagName = "PositionReached"
            PosReachedTag4.Bounds = New Rectangle(336, 192, 96, 12)
            InternalTimer1.Bounds = New Rectangle(12, 228, 108, 48)
            InternalTimer1.Name = "Internal Timer"
            OrTimerEnable.Bounds = New Rectangle(660, 168, 96, 72)
            FlowDiffPositive.Bounds = New Rectangle(192, 564, 120, 60)
            ConstFlowDiffZero.SingleValue = 0.0F
            ConstFlowDiffZero.Bounds = New Rectangle(24, 600, 96, 12)
            ConstLastFlowDiffZero.SingleValue = 0.0F
            ConstLastFlowDiffZero.Bounds = New Rectangle(24, 672, 96, 12)
            LastFlowDiffPositive.Bounds = New Rectangle(192, 636, 120, 60)
            Xor1.Bounds = New Rectangle(372, 564, 96, 60)
            OrDirectionChange.Bounds = New Rectangle(516, 492, 96, 60)
            SubtractTimer.Bounds = New Rectangle(192, 312, 96, 60)
            ActTimerDelay.TagName = "ActTimerDelay"
            ActTimerDelay.Bounds = New Rectangle(996, 144, 96, 12)
            ActTimerDelayTag.TagName = "ActTimerDelay"
            ActTimerDelayTag.Bounds = New Rectangle(24, 336, 96, 12)
            ElapsedGreaterOrEqual.Bounds = New Rectangle(348, 312, 120, 60)
            ' Minimum elapsed value, ActTimerDelay minus timer output, for Position5%.
            ConstElapsed5.SingleValue = 5.0F
            ConstElapsed5.Bounds = New Rectangle(192, 372, 96, 12)

            ' The DamperPosition blocks go into that composite's own Shapes collection.
            DamperPosition.Shapes.Add(Const1_25)
            DamperPosition.Shapes.Add(PosReachedOutTag)
            DamperPosition.Shapes.Add(SubtractPos)
            DamperPosition.Shapes.Add(AbsolutePos)
            DamperPosition.Shapes.Add(PosLessOrEqual)
            DamperPosition.Shapes.Add(AndPosition5)
            DamperPosition.Shapes.Add(PosReachedTag1)
            DamperPosition.Shapes.Add(ErrorLessOrEqual)
            DamperPosition.Shapes.Add(Const2)
            DamperPosition.Shapes.Add(RisingStop)
            DamperPosition.Shapes.Add(Const5)
            DamperPosition.Shapes.Add(ErrorGreaterOrEqual5)
            DamperPosition.Shapes.Add(AndPosDelay)
            DamperPosition.Shapes.Add(ConstTimerZero)
            DamperPosition.Shapes.Add(PosReachedTag2)
            DamperPosition.Shapes.Add(AndStop)
            DamperPosition.Shapes.Add(NotPosReached)
            DamperPosition.Shapes.Add(PosReachedTag3)
            DamperPosition.Shapes.Add(SetTimerDelay)
            DamperPosition.Shapes.Add(NotPosReached2)
            DamperPosition.Shapes.Add(TimerLessOrEqual)
            DamperPosition.Shapes.Add(PosReachedTag4)
            DamperPosition.Shapes.Add(InternalTimer1)
            DamperPosition.Shapes.Add(OrTimerEnable)
            DamperPosition.Shapes.Add(FlowDiffPositive)
            DamperPosition.Shapes.Add(ConstFlowDiffZero)
            DamperPosition.Shapes.Add(ConstLastFlowDiffZero)
            DamperPosition.Shapes.Add(LastFlowDiffPositive)
            DamperPosition.Shapes.Add(Xor1)
            DamperPosition.Shapes.Add(OrDirectionChange)
            DamperPosition.Shapes.Add(SubtractTimer)
            DamperPosition.Shapes.Add(ActTimerDelay)
            DamperPosition.Shapes.Add(ActTimerDelayTag)
            DamperPosition.Shapes.Add(ElapsedGreaterOrEqual)
            DamperPosition.Shapes.Add(ConstElapsed5)

            'Add blocks to SetTimerDelay composite
            Dim InternalTimer2 As New InternalTimer()
            ' Like InternalTimer1, this timer has resource management disabled and its index
            ' linked to the outer property.
            DirectCast(InternalTimer2, ISelfResourceManageable).ResourceManagementEnabled = False
            InternalTimerResourceIndexProperty.AddLinkedProperty(InternalTimer2.IndexProperty)
            ' TimerDelay from SetDamperCmd is the Input of InternalTimer2, inside the conditional
            ' SetTimerDelay composite.
            CreateLink(SetTimerDelay.InputPorts("TimerDelay"), InternalTimer2.InputPorts("Input"))
            ' The same TimerDelay value is passed out as ActTimerDelay, which DamperPosition
            ' subtracts the timer output from.
            CreateLink(SetTimerDelay.InputPorts("TimerDelay"), SetTimerDelay.OutputPorts("ActTimerDelay"))
            InternalTimer2.Bounds = New Rectangle(168, 12, 108, 48)
            InternalTimer2.Name = "Internal Timer"
            ' InternalTimer2 goes into SetTimerDelay's own Shapes collection.
            SetTimerDelay.Shapes.Add(InternalTimer2)

        End Sub


        Public Overrides Function Clone() As Shape
            ' The default constructor gives the clone its own freshly built inner network, with
            ' the default Width and output format.
            Dim shape As IP2ActuatorControl = New IP2ActuatorControl()
            ' CopyShapeProperties then copies the shape properties from this instance onto the new
            ' one. The inner blocks are not taken from this instance; the constructor has already
            ' built them.
            CopyShapeProperties(shape)

            Return shape
        End Function

    End Class
End Namespace
