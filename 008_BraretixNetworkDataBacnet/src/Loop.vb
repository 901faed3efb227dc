' Models a loop object as a set of typed property wrappers, one private GenericBacnetProperty
' field per property, each tagged with attributes for its tag number, property identifier and
' whether it is optional, writable or read once. Every field starts as Nothing and is filled only
' by InitializeProperties, which must run before any accessor is used. Each property then has two
' views over the same wrapper: a ...Property getter that hands out the wrapper itself, and a
' simplified property that reads and writes the wrapper's Value. No accessor in this class checks
' ranges, links one property to another or computes a value; everything is stored and returned as
' given.
Option Explicit On
Option Strict On
Option Infer Off

Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Units

''' <summary>
''' 12.14 Loop Object
''' </summary>
<Serializable()> _
<AsnSequence> _
Public Class [Loop]
    Inherits StandardBacnetObject

#Region "Properties Declaration"
    ''' <summary>
    ''' Every property field below stays Nothing until InitializeProperties assigns it. Both the
    ''' ...Property getters and the simplified accessors depend on that having run first.
    ''' </summary>
    <AsnTagNumber(85)> _
    <PropertyIdentifier(PropertyIdentifier.PresentValue)> _
    Private m_PresentValue As GenericBacnetProperty(Of Single)

    ''' <summary>
    ''' Description is both AsnOptional and explicitly marked ReadOnlyProperty(False).
    ''' </summary>
    <AsnTagNumber(28)> _
    <AsnOptional()> _
    <PropertyIdentifier(PropertyIdentifier.Description)> _
    <ReadOnlyProperty(False)> _
    Private m_Description As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' Required field (no AsnOptional) whose value is a BitString parameterized by the StatusFlags
    ''' enumeration rather than a single flag, so one value carries several flags at once.
    ''' </summary>
    <AsnTagNumber(111)> _
    <PropertyIdentifier(PropertyIdentifier.StatusFlags)> _
    Private m_StatusFlags As GenericBacnetProperty(Of BitString(Of StatusFlags))

    ''' <summary>
    ''' Required and not marked ReadOnlyProperty(False); even so, the simplified EventState setter
    ''' below writes the wrapper's Value directly, with nothing in this class consulting that
    ''' marking.
    ''' </summary>
    <AsnTagNumber(36)> _
    <PropertyIdentifier(PropertyIdentifier.EventState)> _
    Private m_EventState As GenericBacnetProperty(Of EventState)

    ''' <summary>
    ''' Optional, but InitializeProperties still creates its wrapper like every other field, so the
    ''' optional marking does not leave this field Nothing after initialization.
    ''' </summary>
    <AsnTagNumber(103)> _
    <PropertyIdentifier(PropertyIdentifier.Reliability)> _
    <AsnOptional()> _
    Private m_Reliability As GenericBacnetProperty(Of Reliability)

    ''' <summary>
    ''' Required Boolean. Nothing in this class ties it to PresentValue or StatusFlags; each of the
    ''' three is read and written through its own wrapper.
    ''' </summary>
    <AsnTagNumber(81)> _
    <PropertyIdentifier(PropertyIdentifier.OutOfService)> _
    Private m_OutOfService As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' Optional UInteger, so zero is the smallest value it can hold and negative intervals cannot
    ''' be stored at all.
    ''' </summary>
    <AsnTagNumber(118)> _
    <PropertyIdentifier(PropertyIdentifier.UpdateInterval)> _
    <AsnOptional()> _
    Private m_UpdateInterval As GenericBacnetProperty(Of UInteger)

    ''' <summary>
    ''' Required units field. Nothing here associates these units with PresentValue or converts any
    ''' value between units; each is set independently.
    ''' </summary>
    <AsnTagNumber(82)> _
    <PropertyIdentifier(PropertyIdentifier.OutputUnits)> _
    Private m_OutputUnits As GenericBacnetProperty(Of EngineeringUnits)

    ''' <summary>
    ''' Required reference, stored as given. This class never resolves it or reads the property it
    ''' points at.
    ''' </summary>
    <AsnTagNumber(60)> _
    <PropertyIdentifier(PropertyIdentifier.ManipulatedVariableReference)> _
    Private m_ManipulatedVariableReference As GenericBacnetProperty(Of ObjectPropertyReference)

    ''' <summary>
    ''' Same type as ManipulatedVariableReference, so assigning the wrong one of the two compiles
    ''' without complaint; only the field names and tag numbers (19 here, 60 there) tell them apart.
    ''' </summary>
    <AsnTagNumber(19)> _
    <PropertyIdentifier(PropertyIdentifier.ControlledVariableReference)> _
    Private m_ControlledVariableReference As GenericBacnetProperty(Of ObjectPropertyReference)

    ''' <summary>
    ''' Required Single stored in its own wrapper. It is not refreshed from
    ''' ControlledVariableReference by anything in this class; it changes only when written.
    ''' </summary>
    <AsnTagNumber(21)> _
    <PropertyIdentifier(PropertyIdentifier.ControlledVariableValue)> _
    Private m_ControlledVariableValue As GenericBacnetProperty(Of Single)

    ''' <summary>
    ''' A separate units field from OutputUnits, though both share the EngineeringUnits type, so the
    ''' controlled side and the output side may hold different units.
    ''' </summary>
    <AsnTagNumber(20)> _
    <PropertyIdentifier(PropertyIdentifier.ControlledVariableUnits)> _
    Private m_ControlledVariableUnits As GenericBacnetProperty(Of EngineeringUnits)

    ''' <summary>
    ''' Has its own SetpointReference type, distinct from the ObjectPropertyReference used by the
    ''' two variable references above. Setpoint is kept in its own field and is not derived from
    ''' this reference here.
    ''' </summary>
    <AsnTagNumber(109)> _
    <PropertyIdentifier(PropertyIdentifier.SetpointReference)> _
    Private m_SetpointReference As GenericBacnetProperty(Of SetpointReference)

    ''' <summary>
    ''' Ten fields carry ReadOnlyProperty(False): Description, Setpoint, the three constants,
    ''' Bias, both output limits, PriorityForWriting and CovIncrement. Of these, only Setpoint
    ''' and PriorityForWriting are not AsnOptional.
    ''' </summary>
    <AsnTagNumber(108)> _
    <PropertyIdentifier(PropertyIdentifier.Setpoint)> _
    <ReadOnlyProperty(False)> _
    Private m_Setpoint As GenericBacnetProperty(Of Single)

    ''' <summary>
    ''' Required and not marked ReadOnlyProperty(False). The Action type and the simplified Action
    ''' property share one name, as EventState, Reliability and NotifyType do.
    ''' </summary>
    <AsnTagNumber(2)> _
    <PropertyIdentifier(PropertyIdentifier.Action)> _
    Private m_Action As GenericBacnetProperty(Of Action)

    ''' <summary>
    ''' The three constants are each AsnOptional, and each has its own units field declared
    ''' right after it. The units fields are not marked ReadOnlyProperty(False).
    ''' </summary>
    <AsnTagNumber(93)> _
    <PropertyIdentifier(PropertyIdentifier.ProportionalConstant)> _
    <AsnOptional()> _
    <ReadOnlyProperty(False)> _
    Private m_ProportionalConstant As GenericBacnetProperty(Of Single)

    ''' <summary>
    ''' Each units field takes the tag number one above its constant: 93 and 94 here, 49 and 50 for
    ''' the integral pair, 26 and 27 for the derivative pair.
    ''' </summary>
    <AsnTagNumber(94)> _
    <PropertyIdentifier(PropertyIdentifier.ProportionalConstantUnits)> _
    <AsnOptional()> _
    Private m_ProportionalConstantUnits As GenericBacnetProperty(Of EngineeringUnits)

    ''' <summary>
    ''' Optional and writable; same layout as the proportional constant above.
    ''' </summary>
    <AsnTagNumber(49)> _
    <PropertyIdentifier(PropertyIdentifier.IntegralConstant)> _
    <AsnOptional()> _
    <ReadOnlyProperty(False)> _
    Private m_IntegralConstant As GenericBacnetProperty(Of Single)

    ''' <summary>
    ''' Optional; not marked ReadOnlyProperty(False), unlike the integral constant it belongs with.
    ''' </summary>
    <AsnTagNumber(50)> _
    <PropertyIdentifier(PropertyIdentifier.IntegralConstantUnits)> _
    <AsnOptional()> _
    Private m_IntegralConstantUnits As GenericBacnetProperty(Of EngineeringUnits)

    ''' <summary>
    ''' Optional and writable; paired with DerivativeConstantUnits just below.
    ''' </summary>
    <AsnTagNumber(26)> _
    <PropertyIdentifier(PropertyIdentifier.DerivativeConstant)> _
    <AsnOptional()> _
    <ReadOnlyProperty(False)> _
    Private m_DerivativeConstant As GenericBacnetProperty(Of Single)

    ''' <summary>
    ''' Optional; last of the three units fields, none of which carries a ReadOnlyProperty marking.
    ''' </summary>
    <AsnTagNumber(27)> _
    <PropertyIdentifier(PropertyIdentifier.DerivativeConstantUnits)> _
    <AsnOptional()> _
    Private m_DerivativeConstantUnits As GenericBacnetProperty(Of EngineeringUnits)

    ''' <summary>
    ''' Optional, writable Single. Nothing here adds it to any output value; it is only stored.
    ''' </summary>
    <AsnTagNumber(14)> _
    <PropertyIdentifier(PropertyIdentifier.Bias)> _
    <AsnOptional()> _
    <ReadOnlyProperty(False)> _
    Private m_Bias As GenericBacnetProperty(Of Single)

    ''' <summary>
    ''' Optional and writable. See MaximumOutput's simplified property for how it relates, or rather
    ''' does not relate, to MinimumOutput.
    ''' </summary>
    <AsnTagNumber(61)> _
    <PropertyIdentifier(PropertyIdentifier.MaximumOutput)> _
    <AsnOptional()> _
    <ReadOnlyProperty(False)> _
    Private m_MaximumOutput As GenericBacnetProperty(Of Single)

    ''' <summary>
    ''' Optional and writable, with tag 68 against MaximumOutput's 61.
    ''' </summary>
    <AsnTagNumber(68)> _
    <PropertyIdentifier(PropertyIdentifier.MinimumOutput)> _
    <AsnOptional()> _
    <ReadOnlyProperty(False)> _
    Private m_MinimumOutput As GenericBacnetProperty(Of Single)

    ''' <summary>
    ''' Held as UInteger, so a negative priority cannot be stored, but any non-negative value,
    ''' zero included, passes through this field unchanged.
    ''' </summary>
    <AsnTagNumber(88)> _
    <PropertyIdentifier(PropertyIdentifier.PriorityForWriting)> _
    <ReadOnlyProperty(False)> _
    Private m_PriorityForWriting As GenericBacnetProperty(Of UInteger)

    ''' <summary>
    ''' CovIncrement is optional even though SupportsCovNotifications always returns True.
    ''' </summary>
    <AsnTagNumber(22)> _
    <PropertyIdentifier(PropertyIdentifier.CovIncrement)> _
    <AsnOptional()> _
    <ReadOnlyProperty(False)> _
    Private m_CovIncrement As GenericBacnetProperty(Of Single)

    ''' <summary>
    ''' Optional UInteger, so any delay from zero upward can be held, and none below zero.
    ''' </summary>
    <AsnTagNumber(113)> _
    <PropertyIdentifier(PropertyIdentifier.TimeDelay)> _
    <AsnOptional()> _
    Private m_TimeDelay As GenericBacnetProperty(Of UInteger)

    ''' <summary>
    ''' Optional UInteger; any value, zero included, is accepted without lookup in this class.
    ''' </summary>
    <AsnTagNumber(17)> _
    <PropertyIdentifier(PropertyIdentifier.NotificationClass)> _
    <AsnOptional()> _
    Private m_NotificationClass As GenericBacnetProperty(Of UInteger)

    ''' <summary>
    ''' Optional Single with no range; nothing here compares it with the gap between Setpoint and
    ''' ControlledVariableValue.
    ''' </summary>
    <AsnTagNumber(34)> _
    <PropertyIdentifier(PropertyIdentifier.ErrorLimit)> _
    <AsnOptional()> _
    Private m_ErrorLimit As GenericBacnetProperty(Of Single)

    ''' <summary>
    ''' EventEnable and AckedTransitions share the type BitString(Of EventTransitionBits).
    ''' Assigning one where the other was meant compiles without complaint.
    ''' </summary>
    <AsnTagNumber(35)> _
    <PropertyIdentifier(PropertyIdentifier.EventEnable)> _
    <AsnOptional()> _
    Private m_EventEnable As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

    ''' <summary>
    ''' Tag number 0, the lowest tag number used in this class. Optional like EventEnable.
    ''' </summary>
    <AsnTagNumber(0)> _
    <PropertyIdentifier(PropertyIdentifier.AckedTransitions)> _
    <AsnOptional()> _
    Private m_AckedTransitions As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

    ''' <summary>
    ''' Optional; the simplified property of the same name writes it without checks.
    ''' </summary>
    <AsnTagNumber(72)> _
    <PropertyIdentifier(PropertyIdentifier.NotifyType)> _
    <AsnOptional()> _
    Private m_NotifyType As GenericBacnetProperty(Of NotifyType)

    ''' <summary>
    ''' Tag number 353, the highest tag number used by any field in this class.
    ''' </summary>
    <AsnTagNumber(353)> _
    <PropertyIdentifier(PropertyIdentifier.EventDetectionEnable)> _
    <AsnOptional()> _
    Private m_EventDetectionEnable As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' EventTimeStamps is the only field marked AsnSequenceOf, because its value is a
    ''' collection of TimeStamp entries rather than a single value.
    ''' </summary>
    <AsnTagNumber(130)> _
    <PropertyIdentifier(PropertyIdentifier.EventTimeStamps)> _
    <AsnSequenceOf()> _
    <AsnOptional()> _
    Private m_EventTimeStamps As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))


    ''' <summary>
    ''' ProfileName is the only field given an AsnMemberOrder instead of an AsnTagNumber. It is
    ''' also the only one marked ReadOnce.
    ''' </summary>
    <AsnMemberOrder(36)> _
    <PropertyIdentifier(PropertyIdentifier.ProfileName)> _
    <ReadOnce()> _
    <AsnOptional()> _
    Private m_ProfileName As GenericBacnetProperty(Of String)

#End Region

#Region "Property Getters"
    ''' <summary>
    ''' Each ...Property getter returns the wrapper itself, which is the same instance the
    ''' matching simplified property reads and writes. A change made through either view is seen
    ''' by the other.
    ''' </summary>
    Public ReadOnly Property PresentValueProperty() As GenericBacnetProperty(Of Single)
        Get
            ' Before InitializeProperties has run this returns Nothing rather than throwing,
            ' whereas the simplified PresentValue throws in the same state.
            Return m_PresentValue
        End Get
    End Property

    Public ReadOnly Property DescriptionProperty() As GenericBacnetProperty(Of String)
        Get
            Return m_Description
        End Get
    End Property

    Public ReadOnly Property StatusFlagsProperty() As GenericBacnetProperty(Of BitString(Of StatusFlags))
        Get
            ' Callers holding this wrapper can change the flags without going through the
            ' simplified StatusFlags setter; both reach the same field.
            Return m_StatusFlags
        End Get
    End Property

    Public ReadOnly Property EventStateProperty() As GenericBacnetProperty(Of EventState)
        Get
            Return m_EventState
        End Get
    End Property

    Public ReadOnly Property ReliabilityProperty() As GenericBacnetProperty(Of Reliability)
        Get
            Return m_Reliability
        End Get
    End Property

    Public ReadOnly Property OutOfServiceProperty() As GenericBacnetProperty(Of Boolean)
        Get
            Return m_OutOfService
        End Get
    End Property

    Public ReadOnly Property UpdateIntervalProperty() As GenericBacnetProperty(Of UInteger)
        Get
            Return m_UpdateInterval
        End Get
    End Property

    Public ReadOnly Property OutputUnitsProperty() As GenericBacnetProperty(Of EngineeringUnits)
        Get
            Return m_OutputUnits
        End Get
    End Property

    Public ReadOnly Property ManipulatedVariableReferenceProperty() As GenericBacnetProperty(Of ObjectPropertyReference)
        Get
            Return m_ManipulatedVariableReference
        End Get
    End Property

    Public ReadOnly Property ControlledVariableReferenceProperty() As GenericBacnetProperty(Of ObjectPropertyReference)
        Get
            Return m_ControlledVariableReference
        End Get
    End Property

    Public ReadOnly Property ControlledVariableValueProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_ControlledVariableValue
        End Get
    End Property

    Public ReadOnly Property ControlledVariableUnitsProperty() As GenericBacnetProperty(Of EngineeringUnits)
        Get
            Return m_ControlledVariableUnits
        End Get
    End Property

    Public ReadOnly Property SetpointReferenceProperty() As GenericBacnetProperty(Of SetpointReference)
        Get
            ' Hands out the wrapper for the setpoint reference only; the Setpoint value wrapper is
            ' obtained separately from SetpointProperty.
            Return m_SetpointReference
        End Get
    End Property

    Public ReadOnly Property SetpointProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_Setpoint
        End Get
    End Property

    Public ReadOnly Property ActionProperty() As GenericBacnetProperty(Of Action)
        Get
            Return m_Action
        End Get
    End Property

    Public ReadOnly Property ProportionalConstantProperty() As GenericBacnetProperty(Of Single)
        Get
            ' Returns only the constant's wrapper; its units wrapper comes from
            ' ProportionalConstantUnitsProperty.
            Return m_ProportionalConstant
        End Get
    End Property

    Public ReadOnly Property ProportionalConstantUnitsProperty() As GenericBacnetProperty(Of EngineeringUnits)
        Get
            Return m_ProportionalConstantUnits
        End Get
    End Property

    Public ReadOnly Property IntegralConstantProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_IntegralConstant
        End Get
    End Property

    Public ReadOnly Property IntegralConstantUnitsProperty() As GenericBacnetProperty(Of EngineeringUnits)
        Get
            Return m_IntegralConstantUnits
        End Get
    End Property

    Public ReadOnly Property DerivativeConstantProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_DerivativeConstant
        End Get
    End Property

    Public ReadOnly Property DerivativeConstantUnitsProperty() As GenericBacnetProperty(Of EngineeringUnits)
        Get
            Return m_DerivativeConstantUnits
        End Get
    End Property

    Public ReadOnly Property BiasProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_Bias
        End Get
    End Property

    Public ReadOnly Property MaximumOutputProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_MaximumOutput
        End Get
    End Property

    Public ReadOnly Property MinimumOutputProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_MinimumOutput
        End Get
    End Property

    Public ReadOnly Property PriorityForWritingProperty() As GenericBacnetProperty(Of UInteger)
        Get
            ' Writing through this wrapper bypasses nothing, since the simplified
            ' PriorityForWriting setter applies no range either.
            Return m_PriorityForWriting
        End Get
    End Property

    Public ReadOnly Property CovIncrementProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_CovIncrement
        End Get
    End Property

    Public ReadOnly Property TimeDelayProperty() As GenericBacnetProperty(Of UInteger)
        Get
            Return m_TimeDelay
        End Get
    End Property

    Public ReadOnly Property NotificationClassProperty() As GenericBacnetProperty(Of UInteger)
        Get
            Return m_NotificationClass
        End Get
    End Property

    Public ReadOnly Property ErrorLimitProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_ErrorLimit
        End Get
    End Property

    Public ReadOnly Property EventEnableProperty() As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            ' Returns the EventEnable wrapper; AckedTransitionsProperty below returns a different
            ' wrapper of the same generic type.
            Return m_EventEnable
        End Get
    End Property

    Public ReadOnly Property AckedTransitionsProperty() As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            ' Same type as EventEnableProperty, so a caller can hold the wrong one without a
            ' compile error.
            Return m_AckedTransitions
        End Get
    End Property

    Public ReadOnly Property NotifyTypeProperty() As GenericBacnetProperty(Of NotifyType)
        Get
            Return m_NotifyType
        End Get
    End Property

    Public ReadOnly Property EventDetectionEnableProperty() As GenericBacnetProperty(Of Boolean)
        Get
            Return m_EventDetectionEnable
        End Get
    End Property

    Public ReadOnly Property EventTimeStampsProperty() As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))
        Get
            ' The wrapper returned here is the only public way to reach the collection's wrapper,
            ' since the simplified EventTimeStamps has no setter.
            Return m_EventTimeStamps
        End Get
    End Property

    Public ReadOnly Property ProfileNameProperty() As GenericBacnetProperty(Of String)
        Get
            ' Exposes the read-once field's wrapper like any other; this getter applies no
            ' read-once logic of its own.
            Return m_ProfileName
        End Get
    End Property


#End Region

#Region "Simplified Properties"
    ''' <summary>
    ''' Fixed at True for every loop, whether or not CovIncrement has been given a value.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsCovNotifications() As Boolean
        Get
            ' Overrides the base member with a constant, so no state of this object, including
            ' OutOfService or EventDetectionEnable, changes the answer.
            Return True
        End Get
    End Property
    ''' <summary>
    ''' The simplified properties below read and write the wrapper's Value with no checks of
    ''' their own. If the wrapper field is still Nothing, any access throws a
    ''' NullReferenceException.
    ''' </summary>
    Public Property PresentValue() As Single
        Get
            ' Reads the wrapper's current Value with no default; whatever was last written, or the
            ' wrapper's own initial value, is returned.
            Return m_PresentValue.Value
        End Get
        Set(ByVal value As Single)
            ' Written straight to the wrapper; nothing here compares the new value with the
            ' limits, the setpoint or the controlled value.
            m_PresentValue.Value = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_Description.Value
        End Get
        Set(ByVal value As String)
            ' A Nothing argument is passed straight on to the wrapper's Value; this setter
            ' performs no null or length check.
            m_Description.Value = value
        End Set
    End Property

    Public Property StatusFlags() As BitString(Of StatusFlags)
        Get
            Return m_StatusFlags.Value
        End Get
        Set(ByVal value As BitString(Of StatusFlags))
            ' The BitString passed in goes to the wrapper as given; no flag is set or cleared here
            ' as a side effect.
            m_StatusFlags.Value = value
        End Set
    End Property

    Public Property EventState() As EventState
        Get
            Return m_EventState.Value
        End Get
        Set(ByVal value As EventState)
            ' Writable through this setter even though the field is not marked
            ' ReadOnlyProperty(False).
            m_EventState.Value = value
        End Set
    End Property

    Public Property Reliability() As Reliability
        Get
            Return m_Reliability.Value
        End Get
        Set(ByVal value As Reliability)
            ' Writes whatever Reliability value it is given; nothing here updates StatusFlags to
            ' match.
            m_Reliability.Value = value
        End Set
    End Property

    Public Property OutOfService() As Boolean
        Get
            Return m_OutOfService.Value
        End Get
        Set(ByVal value As Boolean)
            ' Changing this setter's value leaves PresentValue and StatusFlags as they were.
            m_OutOfService.Value = value
        End Set
    End Property

    Public Property UpdateInterval() As UInteger
        Get
            Return m_UpdateInterval.Value
        End Get
        Set(ByVal value As UInteger)
            ' A value of 0 passes through unchanged, as does UInteger.MaxValue.
            m_UpdateInterval.Value = value
        End Set
    End Property

    Public Property OutputUnits() As EngineeringUnits
        Get
            Return m_OutputUnits.Value
        End Get
        Set(ByVal value As EngineeringUnits)
            ' Changing the output units here does not rescale PresentValue, MaximumOutput or
            ' MinimumOutput.
            m_OutputUnits.Value = value
        End Set
    End Property

    Public Property ManipulatedVariableReference() As ObjectPropertyReference
        Get
            Return m_ManipulatedVariableReference.Value
        End Get
        Set(ByVal value As ObjectPropertyReference)
            ' The reference is stored as passed, Nothing included; it is not checked against any
            ' existing object.
            m_ManipulatedVariableReference.Value = value
        End Set
    End Property

    Public Property ControlledVariableReference() As ObjectPropertyReference
        Get
            Return m_ControlledVariableReference.Value
        End Get
        Set(ByVal value As ObjectPropertyReference)
            ' Same behaviour as ManipulatedVariableReference's setter: stored as passed, never
            ' resolved.
            m_ControlledVariableReference.Value = value
        End Set
    End Property

    Public Property ControlledVariableValue() As Single
        Get
            Return m_ControlledVariableValue.Value
        End Get
        Set(ByVal value As Single)
            ' Writable directly, so the stored controlled value need not match the property that
            ' ControlledVariableReference names.
            m_ControlledVariableValue.Value = value
        End Set
    End Property

    Public Property ControlledVariableUnits() As EngineeringUnits
        Get
            Return m_ControlledVariableUnits.Value
        End Get
        Set(ByVal value As EngineeringUnits)
            ' Independent of OutputUnits; writing one leaves the other untouched.
            m_ControlledVariableUnits.Value = value
        End Set
    End Property

    Public Property SetpointReference() As SetpointReference
        Get
            Return m_SetpointReference.Value
        End Get
        Set(ByVal value As SetpointReference)
            ' Storing a new setpoint reference does not change the Setpoint value field.
            m_SetpointReference.Value = value
        End Set
    End Property

    ''' <summary>
    ''' The setpoint is stored exactly as given. Nothing here compares it with
    ''' ControlledVariableValue or with the output limits.
    ''' </summary>
    Public Property Setpoint() As Single
        Get
            Return m_Setpoint.Value
        End Get
        Set(ByVal value As Single)
            m_Setpoint.Value = value
        End Set
    End Property

    Public Property Action() As Action
        Get
            Return m_Action.Value
        End Get
        Set(ByVal value As Action)
            ' The new action is stored without changing any other field, including the sign of the
            ' constants or Bias.
            m_Action.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Changing a constant leaves its units field as it was; the two are set separately.
    ''' </summary>
    Public Property ProportionalConstant() As Single
        Get
            Return m_ProportionalConstant.Value
        End Get
        Set(ByVal value As Single)
            ' Any Single is accepted, zero and negative values included.
            m_ProportionalConstant.Value = value
        End Set
    End Property

    Public Property ProportionalConstantUnits() As EngineeringUnits
        Get
            Return m_ProportionalConstantUnits.Value
        End Get
        Set(ByVal value As EngineeringUnits)
            ' Changing the units leaves the constant's numeric value unchanged; no conversion
            ' takes place.
            m_ProportionalConstantUnits.Value = value
        End Set
    End Property

    Public Property IntegralConstant() As Single
        Get
            Return m_IntegralConstant.Value
        End Get
        Set(ByVal value As Single)
            ' Same pattern as ProportionalConstant: stored as given, units untouched.
            m_IntegralConstant.Value = value
        End Set
    End Property

    Public Property IntegralConstantUnits() As EngineeringUnits
        Get
            Return m_IntegralConstantUnits.Value
        End Get
        Set(ByVal value As EngineeringUnits)
            m_IntegralConstantUnits.Value = value
        End Set
    End Property

    Public Property DerivativeConstant() As Single
        Get
            Return m_DerivativeConstant.Value
        End Get
        Set(ByVal value As Single)
            ' Same pattern again; a zero derivative constant is stored like any other value.
            m_DerivativeConstant.Value = value
        End Set
    End Property

    Public Property DerivativeConstantUnits() As EngineeringUnits
        Get
            Return m_DerivativeConstantUnits.Value
        End Get
        Set(ByVal value As EngineeringUnits)
            m_DerivativeConstantUnits.Value = value
        End Set
    End Property

    Public Property Bias() As Single
        Get
            Return m_Bias.Value
        End Get
        Set(ByVal value As Single)
            ' Stored as given; nothing here applies it to PresentValue.
            m_Bias.Value = value
        End Set
    End Property

    ''' <summary>
    ''' MaximumOutput and MinimumOutput are set independently. Nothing in this class keeps
    ''' MinimumOutput at or below MaximumOutput; for example, 10 and 90 may be stored the other
    ''' way round.
    ''' </summary>
    Public Property MaximumOutput() As Single
        Get
            Return m_MaximumOutput.Value
        End Get
        Set(ByVal value As Single)
            ' Writing 10 here while MinimumOutput holds 90 succeeds; each setter only touches its
            ' own wrapper.
            m_MaximumOutput.Value = value
        End Set
    End Property

    Public Property MinimumOutput() As Single
        Get
            Return m_MinimumOutput.Value
        End Get
        Set(ByVal value As Single)
            ' Counterpart of MaximumOutput; no clamp of PresentValue follows a change here.
            m_MinimumOutput.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Any UInteger is accepted here, with no range applied.
    ''' </summary>
    Public Property PriorityForWriting() As UInteger
        Get
            Return m_PriorityForWriting.Value
        End Get
        Set(ByVal value As UInteger)
            ' For example, 0 and 4294967295 are both stored exactly as given.
            m_PriorityForWriting.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Any Single is accepted, including zero, negative values and NaN.
    ''' </summary>
    Public Property CovIncrement() As Single
        Get
            Return m_CovIncrement.Value
        End Get
        Set(ByVal value As Single)
            ' The stored increment does not affect SupportsCovNotifications, which stays True.
            m_CovIncrement.Value = value
        End Set
    End Property

    Public Property TimeDelay() As UInteger
        Get
            Return m_TimeDelay.Value
        End Get
        Set(ByVal value As UInteger)
            ' Stored unchanged; nothing in this class starts or cancels any timing when it
            ' changes.
            m_TimeDelay.Value = value
        End Set
    End Property

    Public Property NotificationClass() As UInteger
        Get
            Return m_NotificationClass.Value
        End Get
        Set(ByVal value As UInteger)
            ' Stored unchanged; no check that a matching notification class exists is made here.
            m_NotificationClass.Value = value
        End Set
    End Property

    Public Property ErrorLimit() As Single
        Get
            Return m_ErrorLimit.Value
        End Get
        Set(ByVal value As Single)
            ' A negative limit is stored like any other Single.
            m_ErrorLimit.Value = value
        End Set
    End Property

    Public Property EventEnable() As BitString(Of EventTransitionBits)
        Get
            Return m_EventEnable.Value
        End Get
        Set(ByVal value As BitString(Of EventTransitionBits))
            ' Writing EventEnable leaves AckedTransitions untouched; they are separate wrappers
            ' even though their types match.
            m_EventEnable.Value = value
        End Set
    End Property

    Public Property AckedTransitions() As BitString(Of EventTransitionBits)
        Get
            Return m_AckedTransitions.Value
        End Get
        Set(ByVal value As BitString(Of EventTransitionBits))
            ' Writable here although the field carries no ReadOnlyProperty(False) marking.
            m_AckedTransitions.Value = value
        End Set
    End Property

    Public Property NotifyType() As NotifyType
        Get
            Return m_NotifyType.Value
        End Get
        Set(ByVal value As NotifyType)
            ' Stored as given without affecting EventEnable or AckedTransitions.
            m_NotifyType.Value = value
        End Set
    End Property

    Public Property EventDetectionEnable() As Boolean
        Get
            Return m_EventDetectionEnable.Value
        End Get
        Set(ByVal value As Boolean)
            ' Turning detection off here does not reset EventState or AckedTransitions.
            m_EventDetectionEnable.Value = value
        End Set
    End Property

    ''' <summary>
    ''' This is the only simplified property without a setter. Callers change the entries of the
    ''' collection the wrapper already holds rather than replacing it.
    ''' </summary>
    Public ReadOnly Property EventTimeStamps() As ObjectPropertyCollection(Of TimeStamp)
        Get
            ' Hands back the collection held by the wrapper; changes made to its entries are seen
            ' through EventTimeStampsProperty as well, since both reach the same wrapper.
            Return m_EventTimeStamps.Value
        End Get
    End Property

    ''' <summary>
    ''' This setter writes the value whenever it is called. It does not consult the ReadOnce
    ''' marking on the field.
    ''' </summary>
    Public Property ProfileName() As String
        Get
            Return m_ProfileName.Value
        End Get
        Set(ByVal value As String)
            ' A second call overwrites the first, and Nothing is passed to the wrapper as given.
            m_ProfileName.Value = value
        End Set
    End Property
#End Region

#Region "Construction"
    ''' <summary>
    ''' This constructor assigns no property field itself; only InitializeProperties assigns
    ''' them.
    ''' </summary>
    Public Sub New(ByVal owner As IDevice, ByVal identifier As ObjectIdentifier)
        ' Owner and identifier go to the base constructor unchanged, and neither is checked here.
        MyBase.New(owner, identifier)
    End Sub
    ''' <summary>
    ''' Deserialization constructor for this Serializable type. It adds nothing beyond the base
    ''' call.
    ''' </summary>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        ' Whatever restoring of state happens on deserialization is done by the base; this class
        ' reads nothing from info or context itself.
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Property Initialization"
    ''' <summary>
    ''' The base implementation runs first, so inherited properties are in place before any of
    ''' these wrappers is created. Each wrapper receives Me as its owner.
    ''' </summary>
    Protected Overloads Overrides Sub InitializeProperties()
        ' Each call creates fresh wrappers for every field, so a second call would leave wrappers
        ' previously handed out by the ...Property getters detached from this object.
        MyBase.InitializeProperties()
        ' The string passed to each wrapper is exactly the field's own name. Renaming a field
        ' must change its string as well, or the two no longer match.
        m_PresentValue = New GenericBacnetProperty(Of Single)(Me, "m_PresentValue")
        ' All 35 property fields are assigned in this method, optional ones included, so
        ' afterwards no simplified accessor meets a Nothing wrapper.
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        m_StatusFlags = New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
        m_EventState = New GenericBacnetProperty(Of EventState)(Me, "m_EventState")
        ' Optional fields such as Reliability get a wrapper exactly like required ones; the
        ' optional marking lives only on the field's attributes.
        m_Reliability = New GenericBacnetProperty(Of Reliability)(Me, "m_Reliability")
        m_OutOfService = New GenericBacnetProperty(Of Boolean)(Me, "m_OutOfService")
        m_UpdateInterval = New GenericBacnetProperty(Of UInteger)(Me, "m_UpdateInterval")
        m_OutputUnits = New GenericBacnetProperty(Of EngineeringUnits)(Me, "m_OutputUnits")
        ' The two references below are created as separate wrappers, even though they share a
        ' type.
        m_ManipulatedVariableReference = New GenericBacnetProperty(Of ObjectPropertyReference)(Me, "m_ManipulatedVariableReference")
        m_ControlledVariableReference = New GenericBacnetProperty(Of ObjectPropertyReference)(Me, "m_ControlledVariableReference")
        m_ControlledVariableValue = New GenericBacnetProperty(Of Single)(Me, "m_ControlledVariableValue")
        m_ControlledVariableUnits = New GenericBacnetProperty(Of EngineeringUnits)(Me, "m_ControlledVariableUnits")
        m_SetpointReference = New GenericBacnetProperty(Of SetpointReference)(Me, "m_SetpointReference")
        ' Setpoint and SetpointReference receive separate wrappers, matching their separate
        ' fields.
        m_Setpoint = New GenericBacnetProperty(Of Single)(Me, "m_Setpoint")
        m_Action = New GenericBacnetProperty(Of Action)(Me, "m_Action")
        ' Each constant and its units field are created back to back, in the same order the fields
        ' are declared.
        m_ProportionalConstant = New GenericBacnetProperty(Of Single)(Me, "m_ProportionalConstant")
        m_ProportionalConstantUnits = New GenericBacnetProperty(Of EngineeringUnits)(Me, "m_ProportionalConstantUnits")
        m_IntegralConstant = New GenericBacnetProperty(Of Single)(Me, "m_IntegralConstant")
        m_IntegralConstantUnits = New GenericBacnetProperty(Of EngineeringUnits)(Me, "m_IntegralConstantUnits")
        m_DerivativeConstant = New GenericBacnetProperty(Of Single)(Me, "m_DerivativeConstant")
        m_DerivativeConstantUnits = New GenericBacnetProperty(Of EngineeringUnits)(Me, "m_DerivativeConstantUnits")
        m_Bias = New GenericBacnetProperty(Of Single)(Me, "m_Bias")
        m_MaximumOutput = New GenericBacnetProperty(Of Single)(Me, "m_MaximumOutput")
        m_MinimumOutput = New GenericBacnetProperty(Of Single)(Me, "m_MinimumOutput")
        ' The UInteger wrappers here and below start from whatever initial Value the wrapper type
        ' gives them; no starting value is passed.
        m_PriorityForWriting = New GenericBacnetProperty(Of UInteger)(Me, "m_PriorityForWriting")
        m_CovIncrement = New GenericBacnetProperty(Of Single)(Me, "m_CovIncrement")
        m_TimeDelay = New GenericBacnetProperty(Of UInteger)(Me, "m_TimeDelay")
        m_NotificationClass = New GenericBacnetProperty(Of UInteger)(Me, "m_NotificationClass")
        m_ErrorLimit = New GenericBacnetProperty(Of Single)(Me, "m_ErrorLimit")
        ' EventEnable and AckedTransitions are created as two distinct wrappers of the same type,
        ' so changes to one never show in the other.
        m_EventEnable = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_EventEnable")
        m_AckedTransitions = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_AckedTransitions")
        m_NotifyType = New GenericBacnetProperty(Of NotifyType)(Me, "m_NotifyType")
        m_EventDetectionEnable = New GenericBacnetProperty(Of Boolean)(Me, "m_EventDetectionEnable")
        ' EventTimeStamps has no setter, so this is the only place in this class that puts a
        ' wrapper behind that property.
        m_EventTimeStamps = New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))(Me, "m_EventTimeStamps")
        ' ProfileName is created last, in the same way as every other field; no read-once handling
        ' happens here.
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
    End Sub
#End Region

End Class
