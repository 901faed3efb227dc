' Models a BACnet Binary Output object as a set of typed property wrappers, one private
' GenericBacnetProperty field per protocol property. Attributes on each field carry its ASN.1 tag
' number, its protocol property identifier, and whether it is optional, writable or read once.
' InitializeProperties creates every wrapper, passing this object and the field's own name as a
' string. Each field is then exposed twice: an "…Property" getter hands out the wrapper itself,
' and a plain typed property reads or writes the wrapper's Value. Fields stay Nothing until
' InitializeProperties has run, so both kinds of accessor depend on that step happening first.
#Region " Imports "

Imports Braretix.Network.Data.Bacnet.Asn

Imports Braretix.Shared.Properties
#End Region

''' <summary>
''' BACnet Binary Output Object.
''' </summary>
''' <remarks>
''' <para>A Binary Output object is used to control a discrete physical output.</para>
''' </remarks>
<Asn.AsnSequence(),
System.Serializable(),
System.ComponentModel.DefaultProperty("PresentValue")>
Public Class BinaryOutput
    Inherits StandardBacnetObject

#Region " Constructors "

    ''' <summary>
    ''' Creates a new <see cref="BinaryOutput"/> object.
    ''' </summary>
    ''' <param name="owner">
    ''' Reference to the device that owns this object.
    ''' </param>
    ''' <param name="identifier">
    ''' Identifies the object within the containing device.
    ''' </param>
    Public Sub New(ByVal owner As IDevice, ByVal identifier As ObjectIdentifier)
        ' Only forwards to the base constructor and assigns no field itself. The wrappers are
        ' created only in the InitializeProperties override, so an instance is usable only once
        ' that override has run.
        MyBase.New(owner, identifier)
    End Sub

    ''' <summary>
    ''' Initializes from serialized info.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        ' Serialization constructor used by the ISerializable pattern that System.Serializable
        ' enables here. This class reads nothing from info itself, so restoring state is left
        ' entirely to the base class.
        MyBase.New(info, context)

    End Sub

#End Region

#Region " Object Properties Declaration "

#Region " Standard Object properties "

    ''' <summary>
    ''' Present value, tagged 85. It has no AsnOptional, so it is a required member of the sequence.
    ''' ReadOnlyProperty(False) marks it writable, and only this field and Description carry that
    ''' attribute with False. The fields are not declared in tag order, so identify each by its
    ''' attributes rather than its position.
    ''' </summary>
    <AsnTagNumber(85),
     PropertyIdentifier(PropertyIdentifier.PresentValue),
     ReadOnlyProperty(False)>
    Private m_PresentValue As GenericBacnetProperty(Of Bacnet.BinaryPV)

    ''' <summary>
    ''' Optional description text, tag 28. Like PresentValue, it is explicitly marked writable.
    ''' </summary>
    <AsnTagNumber(28), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.Description),
     ReadOnlyProperty(False)>
    Private m_Description As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' Optional device type text, tag 31, with no ReadOnlyProperty attribute.
    ''' </summary>
    <AsnTagNumber(31), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.DeviceType)>
    Private m_DeviceType As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' Required status flags, tag 111, held as a bit string whose bit meanings come from the
    ''' StatusFlags enumeration.
    ''' </summary>
    <AsnTagNumber(111),
     PropertyIdentifier(PropertyIdentifier.StatusFlags)>
    Private m_StatusFlags As GenericBacnetProperty(Of Bacnet.BitString(Of Bacnet.StatusFlags))

    ''' <summary>
    ''' Required event state, tag 36, typed by the EventState enumeration.
    ''' </summary>
    <AsnTagNumber(36),
     PropertyIdentifier(PropertyIdentifier.EventState)>
    Private m_EventState As GenericBacnetProperty(Of Bacnet.EventState)

    ''' <summary>
    ''' Optional reliability, tag 103.
    ''' </summary>
    <AsnTagNumber(103), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.Reliability)>
    Private m_Reliability As GenericBacnetProperty(Of Bacnet.Reliability)

    ''' <summary>
    ''' Required out-of-service flag, tag 81, stored as a plain Boolean.
    ''' </summary>
    <AsnTagNumber(81),
     PropertyIdentifier(PropertyIdentifier.OutOfService)>
    Private m_OutOfService As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' Required polarity, tag 84.
    ''' </summary>
    <AsnTagNumber(84),
     PropertyIdentifier(PropertyIdentifier.Polarity)>
    Private m_Polarity As GenericBacnetProperty(Of Bacnet.Polarity)

    ''' <summary>
    ''' Optional text for the inactive state, tag 46. It pairs with ActiveText below, and both are
    ''' plain strings.
    ''' </summary>
    <AsnTagNumber(46), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.InactiveText)>
    Private m_InactiveText As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' Optional text for the active state, tag 4.
    ''' </summary>
    <AsnTagNumber(4), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.ActiveText)>
    Private m_ActiveText As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' Optional time of the last change of state, tag 16, stored as a DateTime.
    ''' </summary>
    <AsnTagNumber(16), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.ChangeOfStateTime)>
    Private m_ChangeOfStateTime As GenericBacnetProperty(Of DateTime)

    ''' <summary>
    ''' Optional count of state changes, tag 15. As a UInteger it cannot go negative.
    ''' </summary>
    <AsnTagNumber(15), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.ChangeOfStateCount)>
    Private m_ChangeOfStateCount As GenericBacnetProperty(Of UInteger)

    ''' <summary>
    ''' Optional time the state-change count was last reset, tag 115. It pairs with
    ''' ChangeOfStateCount.
    ''' </summary>
    <AsnTagNumber(115), AsnOptional,
    PropertyIdentifier(PropertyIdentifier.TimeOfStateCountReset)>
    Private m_TimeOfStateCountReset As GenericBacnetProperty(Of DateTime)

    ''' <summary>
    ''' Optional elapsed active time, tag 33, stored as an unsigned count.
    ''' </summary>
    <AsnTagNumber(33), AsnOptional,
    PropertyIdentifier(PropertyIdentifier.ElapsedActiveTime)>
    Private m_ElapsedActiveTime As GenericBacnetProperty(Of UInteger)

    ''' <summary>
    ''' Optional time the elapsed active time was last reset, tag 114. It pairs with
    ''' ElapsedActiveTime.
    ''' </summary>
    <AsnTagNumber(114), AsnOptional,
    PropertyIdentifier(PropertyIdentifier.TimeOfActiveTimeReset)>
    Private m_TimeOfActiveTimeReset As GenericBacnetProperty(Of DateTime)

    ''' <summary>
    ''' Optional minimum off time, tag 66, an unsigned count with no unit stated here.
    ''' </summary>
    <AsnTagNumber(66), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.MinimumOffTime)>
    Private m_MinimumOffTime As GenericBacnetProperty(Of UInteger)

    ''' <summary>
    ''' Optional minimum on time, tag 67, the counterpart of MinimumOffTime.
    ''' </summary>
    <AsnTagNumber(67), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.MinimumOnTime)>
    Private m_MinimumOnTime As GenericBacnetProperty(Of UInteger)

    ''' <summary>
    ''' Required priority array, tag 87.
    ''' </summary>
    <AsnTagNumber(87),
     PropertyIdentifier(PropertyIdentifier.PriorityArray)>
    Private m_PriorityArray As GenericBacnetProperty(Of Bacnet.PriorityArray)

    ''' <summary>
    ''' Required relinquish default, tag 104. It has the same BinaryPV type as PresentValue, so the
    ''' two values can be compared or assigned directly.
    ''' </summary>
    <AsnTagNumber(104),
     PropertyIdentifier(PropertyIdentifier.RelinquishDefault)>
    Private m_RelinquishDefault As GenericBacnetProperty(Of Bacnet.BinaryPV)

    ''' <summary>
    ''' Optional time delay, tag 113.
    ''' </summary>
    <AsnTagNumber(113), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.TimeDelay)>
    Private m_TimeDelay As GenericBacnetProperty(Of UInteger)

    ''' <summary>
    ''' Optional notification class, tag 17.
    ''' </summary>
    <AsnTagNumber(17), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.NotificationClass)>
    Private m_NotificationClass As GenericBacnetProperty(Of UInteger)

    ''' <summary>
    ''' Optional feedback value, tag 40, also typed BinaryPV like PresentValue.
    ''' </summary>
    <AsnTagNumber(40), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.FeedbackValue)>
    Private m_FeedbackValue As GenericBacnetProperty(Of Bacnet.BinaryPV)

    ''' <summary>
    ''' Optional event-enable bits, tag 35. It shares its EventTransitionBits bit-string type with
    ''' AckedTransitions below.
    ''' </summary>
    <AsnTagNumber(35), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.EventEnable)>
    Private m_EventEnable As GenericBacnetProperty(Of Bacnet.BitString(Of Bacnet.EventTransitionBits))

    ''' <summary>
    ''' Optional acknowledged transitions, tag 0, the lowest tag number in the object.
    ''' </summary>
    <AsnTagNumber(0), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.AckedTransitions)>
    Private m_AckedTransitions As GenericBacnetProperty(Of Bacnet.BitString(Of Bacnet.EventTransitionBits))

    ''' <summary>
    ''' Optional notify type, tag 72.
    ''' </summary>
    <AsnTagNumber(72), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.NotifyType)>
    Private m_NotifyType As GenericBacnetProperty(Of Bacnet.NotifyType)

    ''' <summary>
    ''' Optional event-detection flag, tag 353. It is the largest tag here and the only one above
    ''' 255, so it does not fit in a single byte.
    ''' </summary>
    <AsnTagNumber(353), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.EventDetectionEnable)>
    Private m_EventDetectionEnable As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' Optional event time stamps, tag 130. This is the only field marked AsnSequenceOf, because
    ''' its value is a collection of TimeStamp items rather than a single value.
    ''' </summary>
    <AsnTagNumber(130), AsnOptional, AsnSequenceOf(),
     PropertyIdentifier(PropertyIdentifier.EventTimeStamps)>
    Private m_EventTimeStamps As GenericBacnetProperty(Of ObjectPropertyCollection(Of Bacnet.TimeStamp))


    ''' <summary>
    ''' Profile name, tag 168. It is the only field marked ReadOnce and carries no AsnOptional.
    ''' </summary>
    <AsnTagNumber(168), AsnOptional,
     PropertyIdentifier(PropertyIdentifier.ProfileName),
     ReadOnce()>
    Private m_ProfileName As GenericBacnetProperty(Of String)

#End Region

#End Region

#Region " Public Properties "

#Region " Standard Protocol Object PRoperties (with enhanced access) - PropertyIdentifier > 512 "

    ''' <inheritdocs />
    Public ReadOnly Property PresentValueProperty() As GenericBacnetProperty(Of Bacnet.BinaryPV)
        Get
            ' Returns the wrapper itself rather than its Value, so callers can reach the wrapper's
            ' own members. Like every getter in this group, it returns Nothing until
            ' InitializeProperties has assigned the field.
            Return m_PresentValue
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property DescriptionProperty() As GenericBacnetProperty(Of String)
        Get
            ' Wrapper for the optional Description.
            Return m_Description
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property DeviceTypeProperty() As GenericBacnetProperty(Of String)
        Get
            ' Wrapper for DeviceType.
            Return m_DeviceType
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property StatusFlagsProperty() As GenericBacnetProperty(Of Bacnet.BitString(Of Bacnet.StatusFlags))
        Get
            ' Wrapper for the status-flag bit string.
            Return m_StatusFlags
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property EventStateProperty() As GenericBacnetProperty(Of Bacnet.EventState)
        Get
            ' Wrapper for EventState.
            Return m_EventState
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property ReliabilityProperty() As GenericBacnetProperty(Of Bacnet.Reliability)
        Get
            ' Wrapper for Reliability.
            Return m_Reliability
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property OutOfServiceProperty() As GenericBacnetProperty(Of Boolean)
        Get
            ' Wrapper for OutOfService.
            Return m_OutOfService
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property PolarityProperty() As GenericBacnetProperty(Of Bacnet.Polarity)
        Get
            ' Wrapper for Polarity.
            Return m_Polarity
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property InactiveTextProperty() As GenericBacnetProperty(Of String)
        Get
            ' Wrapper for InactiveText.
            Return m_InactiveText
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property ActiveTextProperty() As GenericBacnetProperty(Of String)
        Get
            ' Wrapper for ActiveText.
            Return m_ActiveText
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property ChangeOfStateTimeProperty() As GenericBacnetProperty(Of DateTime)
        Get
            ' Wrapper for ChangeOfStateTime.
            Return m_ChangeOfStateTime
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property ChangeOfStateCountProperty() As GenericBacnetProperty(Of UInteger)
        Get
            ' Wrapper for ChangeOfStateCount.
            Return m_ChangeOfStateCount
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property TimeOfStateCountResetProperty() As GenericBacnetProperty(Of DateTime)
        Get
            ' Wrapper for TimeOfStateCountReset.
            Return m_TimeOfStateCountReset
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property ElapsedActiveTimeProperty() As GenericBacnetProperty(Of UInteger)
        Get
            ' Wrapper for ElapsedActiveTime.
            Return m_ElapsedActiveTime
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property TimeOfActiveTimeResetProperty() As GenericBacnetProperty(Of DateTime)
        Get
            ' Wrapper for TimeOfActiveTimeReset.
            Return m_TimeOfActiveTimeReset
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property MinimumOffTimeProperty() As GenericBacnetProperty(Of UInteger)
        Get
            ' Wrapper for MinimumOffTime.
            Return m_MinimumOffTime
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property MinimumOnTimeProperty() As GenericBacnetProperty(Of UInteger)
        Get
            ' Wrapper for MinimumOnTime.
            Return m_MinimumOnTime
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property PriorityArrayProperty() As GenericBacnetProperty(Of Bacnet.PriorityArray)
        Get
            ' Wrapper for PriorityArray.
            Return m_PriorityArray
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property RelinquishDefaultProperty() As GenericBacnetProperty(Of Bacnet.BinaryPV)
        Get
            ' Wrapper for RelinquishDefault.
            Return m_RelinquishDefault
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property TimeDelayProperty() As GenericBacnetProperty(Of UInteger)
        Get
            ' Wrapper for TimeDelay.
            Return m_TimeDelay
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property NotificationClassProperty() As GenericBacnetProperty(Of UInteger)
        Get
            ' Wrapper for NotificationClass.
            Return m_NotificationClass
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property FeedbackValueProperty() As GenericBacnetProperty(Of Bacnet.BinaryPV)
        Get
            ' Wrapper for FeedbackValue.
            Return m_FeedbackValue
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property EventEnableProperty() As GenericBacnetProperty(Of Bacnet.BitString(Of Bacnet.EventTransitionBits))
        Get
            ' Wrapper for EventEnable.
            Return m_EventEnable
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property AckedTransitionsProperty() As GenericBacnetProperty(Of Bacnet.BitString(Of Bacnet.EventTransitionBits))
        Get
            ' Wrapper for AckedTransitions.
            Return m_AckedTransitions
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property NotifyTypeProperty() As GenericBacnetProperty(Of Bacnet.NotifyType)
        Get
            ' Wrapper for NotifyType.
            Return m_NotifyType
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property EventDetectionEnableProperty() As GenericBacnetProperty(Of Boolean)
        Get
            ' Wrapper for EventDetectionEnable.
            Return m_EventDetectionEnable
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property EventTimeStampsProperty() As GenericBacnetProperty(Of ObjectPropertyCollection(Of Bacnet.TimeStamp))
        Get
            ' Wrapper for EventTimeStamps. It is the only way here to replace the whole
            ' collection, because the typed EventTimeStamps property has no setter.
            Return m_EventTimeStamps
        End Get
    End Property

    ''' <inheritdocs />
    Public ReadOnly Property ProfileNameProperty() As GenericBacnetProperty(Of String)
        Get
            ' Wrapper for ProfileName.
            Return m_ProfileName
        End Get
    End Property

    ''' <inheritdocs />
    Public Overrides ReadOnly Property SupportsCovNotifications As Boolean
        Get
            ' Answers True unconditionally, with no check of any field's state.
            Return True
        End Get
    End Property

#End Region

#Region " Standard Object Properties "

    ''' <summary>
    ''' Typed view of the present value. Get and Set both pass straight through to the wrapper's
    ''' Value with no validation here, so any range or type rule must live in GenericBacnetProperty.
    ''' </summary>
    Public Property PresentValue() As Bacnet.BinaryPV
        Get
            Return m_PresentValue.Value
        End Get
        Set
            ' Writes through the wrapper, so a value set here is the same one seen through
            ' PresentValueProperty.Value.
            m_PresentValue.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for Description. Its getter yields whatever the wrapper holds, including
    ''' Nothing for this optional string.
    ''' </summary>
    Public Property Description() As String
        Get
            Return m_Description.Value
        End Get
        Set
            m_Description.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for DeviceType.
    ''' </summary>
    Public Property DeviceType() As String
        Get
            Return m_DeviceType.Value
        End Get
        Set(ByVal value As String)
            ' Unlike the other setters, this one names its parameter explicitly. The behaviour is
            ' the same plain write to the wrapper.
            m_DeviceType.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for the status-flag bit string.
    ''' </summary>
    Public Property StatusFlags() As Bacnet.BitString(Of Bacnet.StatusFlags)
        Get
            Return m_StatusFlags.Value
        End Get
        Set
            m_StatusFlags.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for EventState.
    ''' </summary>
    Public Property EventState() As Bacnet.EventState
        Get
            Return m_EventState.Value
        End Get
        Set
            m_EventState.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for Reliability.
    ''' </summary>
    Public Property Reliability() As Bacnet.Reliability
        Get
            Return m_Reliability.Value
        End Get
        Set
            m_Reliability.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for OutOfService.
    ''' </summary>
    Public Property OutOfService() As Boolean
        Get
            Return m_OutOfService.Value
        End Get
        Set
            m_OutOfService.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for Polarity.
    ''' </summary>
    Public Property Polarity() As Bacnet.Polarity
        Get
            Return m_Polarity.Value
        End Get
        Set
            m_Polarity.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for InactiveText.
    ''' </summary>
    Public Property InactiveText() As String
        Get
            Return m_InactiveText.Value
        End Get
        Set
            m_InactiveText.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for ActiveText.
    ''' </summary>
    Public Property ActiveText() As String
        Get
            Return m_ActiveText.Value
        End Get
        Set
            m_ActiveText.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for ChangeOfStateTime.
    ''' </summary>
    Public Property ChangeOfStateTime() As DateTime
        Get
            Return m_ChangeOfStateTime.Value
        End Get
        Set
            m_ChangeOfStateTime.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for ChangeOfStateCount. A UInteger setter rejects negative values at the
    ''' call site.
    ''' </summary>
    Public Property ChangeOfStateCount() As UInteger
        Get
            Return m_ChangeOfStateCount.Value
        End Get
        Set
            m_ChangeOfStateCount.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for TimeOfStateCountReset.
    ''' </summary>
    Public Property TimeOfStateCountReset() As DateTime
        Get
            Return m_TimeOfStateCountReset.Value
        End Get
        Set
            m_TimeOfStateCountReset.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for ElapsedActiveTime.
    ''' </summary>
    Public Property ElapsedActiveTime() As UInteger
        Get
            Return m_ElapsedActiveTime.Value
        End Get
        Set
            m_ElapsedActiveTime.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for TimeOfActiveTimeReset.
    ''' </summary>
    Public Property TimeOfActiveTimeReset() As DateTime
        Get
            Return m_TimeOfActiveTimeReset.Value
        End Get
        Set
            m_TimeOfActiveTimeReset.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for MinimumOffTime.
    ''' </summary>
    Public Property MinimumOffTime() As UInteger
        Get
            Return m_MinimumOffTime.Value
        End Get
        Set
            m_MinimumOffTime.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for MinimumOnTime.
    ''' </summary>
    Public Property MinimumOnTime() As UInteger
        Get
            Return m_MinimumOnTime.Value
        End Get
        Set
            m_MinimumOnTime.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for PriorityArray.
    ''' </summary>
    Public Property PriorityArray() As Bacnet.PriorityArray
        Get
            Return m_PriorityArray.Value
        End Get
        Set
            m_PriorityArray.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for RelinquishDefault.
    ''' </summary>
    Public Property RelinquishDefault() As Bacnet.BinaryPV
        Get
            Return m_RelinquishDefault.Value
        End Get
        Set
            m_RelinquishDefault.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for TimeDelay.
    ''' </summary>
    Public Property TimeDelay() As UInteger
        Get
            Return m_TimeDelay.Value
        End Get
        Set
            m_TimeDelay.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for NotificationClass.
    ''' </summary>
    Public Property NotificationClass() As UInteger
        Get
            Return m_NotificationClass.Value
        End Get
        Set
            m_NotificationClass.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for FeedbackValue.
    ''' </summary>
    Public Property FeedbackValue() As Bacnet.BinaryPV
        Get
            Return m_FeedbackValue.Value
        End Get
        Set
            m_FeedbackValue.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for EventEnable.
    ''' </summary>
    Public Property EventEnable() As Bacnet.BitString(Of Bacnet.EventTransitionBits)
        Get
            Return m_EventEnable.Value
        End Get
        Set
            m_EventEnable.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for AckedTransitions.
    ''' </summary>
    Public Property AckedTransitions() As Bacnet.BitString(Of Bacnet.EventTransitionBits)
        Get
            Return m_AckedTransitions.Value
        End Get
        Set
            m_AckedTransitions.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for NotifyType.
    ''' </summary>
    Public Property NotifyType() As Bacnet.NotifyType
        Get
            Return m_NotifyType.Value
        End Get
        Set
            m_NotifyType.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed pass-through for EventDetectionEnable.
    ''' </summary>
    Public Property EventDetectionEnable() As Boolean
        Get
            Return m_EventDetectionEnable.Value
        End Get
        Set
            m_EventDetectionEnable.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only typed view. Callers change the time stamps by editing the returned collection in
    ''' place, not by assigning a new one.
    ''' </summary>
    Public ReadOnly Property EventTimeStamps() As ObjectPropertyCollection(Of Bacnet.TimeStamp)
        Get
            Return m_EventTimeStamps.Value
        End Get
    End Property

    ''' <summary>
    ''' Typed pass-through for ProfileName. It has a public setter even though the field is marked
    ''' ReadOnce.
    ''' </summary>
    Public Property ProfileName() As String
        Get
            Return m_ProfileName.Value
        End Get
        Set
            m_ProfileName.Value = value
        End Set
    End Property

#End Region

#End Region

#Region " Non-Public Methods "

    ''' <inheritdocs />
    Protected Overrides Sub InitializeProperties()
        ' Runs the base initialization first so the inherited property wrappers are set up as
        ' well. Leaving this call out would leave the base class's own fields unassigned.
        MyBase.InitializeProperties()

        '--- Standard Properties
        m_PresentValue = New GenericBacnetProperty(Of Bacnet.BinaryPV)(Me, "m_PresentValue")
        ' Each wrapper is given this object as its owner and a string naming the field it is
        ' stored in. The compiler does not check that string, so keep it in step with the field
        ' name whenever a field is renamed.
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        m_DeviceType = New GenericBacnetProperty(Of String)(Me, "m_DeviceType")
        m_StatusFlags = New GenericBacnetProperty(Of Bacnet.BitString(Of Bacnet.StatusFlags))(Me, "m_StatusFlags")
        m_EventState = New GenericBacnetProperty(Of Bacnet.EventState)(Me, "m_EventState")
        m_Reliability = New GenericBacnetProperty(Of Bacnet.Reliability)(Me, "m_Reliability")
        m_OutOfService = New GenericBacnetProperty(Of Boolean)(Me, "m_OutOfService")
        m_Polarity = New GenericBacnetProperty(Of Bacnet.Polarity)(Me, "m_Polarity")
        m_InactiveText = New GenericBacnetProperty(Of String)(Me, "m_InactiveText")
        m_ActiveText = New GenericBacnetProperty(Of String)(Me, "m_ActiveText")
        m_ChangeOfStateTime = New GenericBacnetProperty(Of DateTime)(Me, "m_ChangeOfStateTime")
        m_ChangeOfStateCount = New GenericBacnetProperty(Of UInteger)(Me, "m_ChangeOfStateCount")
        m_TimeOfStateCountReset = New GenericBacnetProperty(Of DateTime)(Me, "m_TimeOfStateCountReset")
        m_ElapsedActiveTime = New GenericBacnetProperty(Of UInteger)(Me, "m_ElapsedActiveTime")
        m_TimeOfActiveTimeReset = New GenericBacnetProperty(Of DateTime)(Me, "m_TimeOfActiveTimeReset")
        m_MinimumOffTime = New GenericBacnetProperty(Of UInteger)(Me, "m_MinimumOffTime")
        m_MinimumOnTime = New GenericBacnetProperty(Of UInteger)(Me, "m_MinimumOnTime")
        ' The priority-array wrapper is created empty here, and no Value is assigned in this
        ' method.
        m_PriorityArray = New GenericBacnetProperty(Of Bacnet.PriorityArray)(Me, "m_PriorityArray")
        m_RelinquishDefault = New GenericBacnetProperty(Of Bacnet.BinaryPV)(Me, "m_RelinquishDefault")
        m_TimeDelay = New GenericBacnetProperty(Of UInteger)(Me, "m_TimeDelay")
        m_NotificationClass = New GenericBacnetProperty(Of UInteger)(Me, "m_NotificationClass")
        m_FeedbackValue = New GenericBacnetProperty(Of Bacnet.BinaryPV)(Me, "m_FeedbackValue")
        m_EventEnable = New GenericBacnetProperty(Of Bacnet.BitString(Of Bacnet.EventTransitionBits))(Me, "m_EventEnable")
        m_AckedTransitions = New GenericBacnetProperty(Of Bacnet.BitString(Of Bacnet.EventTransitionBits))(Me, "m_AckedTransitions")
        m_NotifyType = New GenericBacnetProperty(Of Bacnet.NotifyType)(Me, "m_NotifyType")
        m_EventDetectionEnable = New GenericBacnetProperty(Of Boolean)(Me, "m_EventDetectionEnable")
        ' Only the wrapper is created here. No collection is assigned to its Value in this method,
        ' so EventTimeStamps returns whatever the wrapper supplies by default.
        m_EventTimeStamps = New GenericBacnetProperty(Of ObjectPropertyCollection(Of Bacnet.TimeStamp))(Me, "m_EventTimeStamps")
        ' Last wrapper. After this line every field declared in this class is non-Nothing, and all
        ' the accessors above can be used safely.
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")

    End Sub

#End Region

End Class
