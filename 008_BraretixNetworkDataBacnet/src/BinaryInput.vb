' Models a binary input object as one wrapper field per property, each tagged with a property
' identifier and an ASN tag number, plus an optional marker where it has one, and carried on a
' class marked as an ASN sequence. InitializeProperties creates every wrapper, passing this object
' and the field's own name. The two constructors only forward to StandardBacnetObject. Two layers
' of access sit over the same wrappers: the members ending in Property hand out the wrapper
' object, and the plainly named members read or write that wrapper's Value. The fields are
' assigned only in InitializeProperties, so every accessor relies on that method having run first.
Imports System
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties

''' <summary>
''' Bacnet BinaryInput class.
''' </summary>
<Serializable, DefaultProperty("PresentValue"), AsnSequence()> _
Public Class BinaryInput
    Inherits StandardBacnetObject


#Region "Fields"

#Region "Required"  ' DO NOT REMOVE COMMENT !
    ''' <summary>Present value of phase binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.PresentValue), AsnTagNumber(85)> _
    Private m_PresentValue As GenericBacnetProperty(Of BinaryPV)

    ''' <summary>Description of the binary input.</summary>
    <ReadOnlyProperty(False), PropertyIdentifier(PropertyIdentifier.Description), AsnTagNumber(28), AsnOptional()> _
    Private m_Description As GenericBacnetProperty(Of String)

    ''' <summary>Device type of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.DeviceType), AsnTagNumber(31), AsnOptional()> _
    Private m_DeviceType As GenericBacnetProperty(Of String)

    ''' <summary>Status flags bitfield of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.StatusFlags), AsnTagNumber(111)> _
    Private m_StatusFlags As GenericBacnetProperty(Of BitString(Of StatusFlags))

    ''' <summary>Event state of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.EventState), AsnTagNumber(36)> _
    Private m_EventState As GenericBacnetProperty(Of EventState)

    ''' <summary>Reliability of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.Reliability), AsnTagNumber(103), AsnOptional()> _
    Private m_Reliability As GenericBacnetProperty(Of Reliability)

    ''' <summary>OutOfService indicator of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.OutOfService), AsnTagNumber(81)> _
    Private m_OutOfService As GenericBacnetProperty(Of [Boolean])

    ''' <summary>Polarity of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.Polarity), AsnTagNumber(84)> _
    Private m_Polarity As GenericBacnetProperty(Of Polarity)

    ''' <summary>Inactive text of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.InactiveText), AsnTagNumber(46), AsnOptional()> _
    Private m_InactiveText As GenericBacnetProperty(Of String)

    ''' <summary>Active text of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.ActiveText), AsnTagNumber(4), AsnOptional()> _
    Private m_ActiveText As GenericBacnetProperty(Of String)

#End Region


    ''' <summary>Change of state time of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.ChangeOfStateTime), AsnTagNumber(16), AsnOptional()> _
    Private m_ChangeOfStateTime As GenericBacnetProperty(Of DateTime)

    ''' <summary>Change of state count of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.ChangeOfStateCount), AsnTagNumber(15), AsnOptional()> _
    Private m_ChangeOfStateCount As GenericBacnetProperty(Of UInt32)

    ''' <summary>Time of state count reset of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.TimeOfStateCountReset), AsnTagNumber(115), AsnOptional()> _
    Private m_TimeOfStateCountReset As GenericBacnetProperty(Of DateTime)

    ''' <summary>Elapsed active time of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.ElapsedActiveTime), AsnTagNumber(33), AsnOptional()> _
    Private m_ElapsedActiveTime As GenericBacnetProperty(Of UInt32)

    ''' <summary>Time of active time reset of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.TimeOfActiveTimeReset), AsnTagNumber(114), AsnOptional()> _
    Private m_TimeOfActiveTimeReset As GenericBacnetProperty(Of DateTime)

    ''' <summary>Time delay of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.TimeDelay), AsnTagNumber(113), AsnOptional()> _
    Private m_TimeDelay As GenericBacnetProperty(Of UInt32)

    ''' <summary>Notification class of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.NotificationClass), AsnTagNumber(17), AsnOptional()> _
    Private m_NotificationClass As GenericBacnetProperty(Of UInt32)

    ''' <summary>Alarm value of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.AlarmValue), AsnTagNumber(6), AsnOptional()> _
    Private m_AlarmValue As GenericBacnetProperty(Of BinaryPV)

    ''' <summary>Event enable of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.EventEnable), AsnTagNumber(35), AsnOptional()> _
    Private m_EventEnable As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

    ''' <summary>Acked transitions of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.AckedTransitions), AsnTagNumber(0), AsnOptional()> _
    Private m_AckedTransitions As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

    ''' <summary>Notify type of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.NotifyType), AsnTagNumber(72), AsnOptional()> _
    Private m_NotifyType As GenericBacnetProperty(Of NotifyType)

    ''' <summary>
    ''' Optional boolean wrapper for event detection, tagged 353. Unlike its neighbours it has no
    ''' summary, but it is created in InitializeProperties and exposed through both access layers
    ''' like the rest.
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.EventDetectionEnable), AsnTagNumber(353), AsnOptional()> _
    Private m_EventDetectionEnable As GenericBacnetProperty(Of [Boolean])



    ''' <summary>Event time stamps of the binary input.</summary>
    <PropertyIdentifier(PropertyIdentifier.EventTimeStamps), AsnTagNumber(130), AsnOptional(), AsnSequenceOf()> _
    Private m_EventTimeStamps As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))


#Region "PROP 2005"
    ''' <summary>Profile Name.</summary>
    <PropertyIdentifier(PropertyIdentifier.ProfileName), AsnTagNumber(168), AsnOptional(), ReadOnce()> _
    Private m_ProfileName As GenericBacnetProperty(Of String)

#End Region

#End Region   'Fields


#Region "Properties"

#Region "Required"

    ''' <summary>
    ''' Returns the wrapper itself, not its value, so callers get the whole property object. Reading
    ''' PresentValueProperty.Value gives the same result as the PresentValue helper, because both go
    ''' through this one field.
    ''' </summary>
    Public ReadOnly Property PresentValueProperty() As GenericBacnetProperty(Of BinaryPV)
        Get
            Return Me.m_PresentValue
        End Get
    End Property


    ''' <summary>
    ''' The field is declared As GenericBacnetProperty(Of String) while this getter returns
    ''' GenericBacnetProperty(Of [String]). The bracketed form names the same System.String type, so
    ''' no conversion takes place.
    ''' </summary>
    Public ReadOnly Property DescriptionProperty() As GenericBacnetProperty(Of [String])
        Get
            Return Me.m_Description
        End Get
    End Property

    Public ReadOnly Property DeviceTypeProperty() As GenericBacnetProperty(Of [String])
        Get
            Return Me.m_DeviceType
        End Get
    End Property

    ''' <summary>
    ''' Exposes the wrapper around the status flags bit string. Replacing the bit string through the
    ''' wrapper's Value also changes what the StatusFlags helper returns, because both use
    ''' m_StatusFlags.
    ''' </summary>
    Public ReadOnly Property StatusFlagsProperty() As GenericBacnetProperty(Of BitString(Of StatusFlags))
        Get
            Return Me.m_StatusFlags
        End Get
    End Property

    ''' <summary>
    ''' As with every getter in this region, the result is Nothing until InitializeProperties has
    ''' assigned the field.
    ''' </summary>
    Public ReadOnly Property EventStateProperty() As GenericBacnetProperty(Of EventState)
        Get
            Return Me.m_EventState
        End Get
    End Property

    Public ReadOnly Property ReliabilityProperty() As GenericBacnetProperty(Of Reliability)
        Get
            Return Me.m_Reliability
        End Get
    End Property

    ''' <summary>
    ''' The [Boolean] brackets only escape the keyword. The wrapped type is System.Boolean, the same
    ''' as the field.
    ''' </summary>
    Public ReadOnly Property OutOfServiceProperty() As GenericBacnetProperty(Of [Boolean])
        Get
            Return Me.m_OutOfService
        End Get
    End Property

    Public ReadOnly Property PolarityProperty() As GenericBacnetProperty(Of Polarity)
        Get
            Return Me.m_Polarity
        End Get
    End Property

    Public ReadOnly Property InactiveTextProperty() As GenericBacnetProperty(Of [String])
        Get
            Return Me.m_InactiveText
        End Get
    End Property

    Public ReadOnly Property ActiveTextProperty() As GenericBacnetProperty(Of [String])
        Get
            Return Me.m_ActiveText
        End Get
    End Property

#End Region


    ''' <summary>
    ''' The optional properties below follow the same pattern as the required ones. Each read-only
    ''' getter returns the wrapper field that InitializeProperties assigned.
    ''' </summary>
    Public ReadOnly Property ChangeOfStateTimeProperty() As GenericBacnetProperty(Of DateTime)
        Get
            Return Me.m_ChangeOfStateTime
        End Get
    End Property

    Public ReadOnly Property ChangeOfStateCountProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return Me.m_ChangeOfStateCount
        End Get
    End Property

    Public ReadOnly Property TimeOfStateCountResetProperty() As GenericBacnetProperty(Of DateTime)
        Get
            Return Me.m_TimeOfStateCountReset
        End Get
    End Property

    Public ReadOnly Property ElapsedActiveTimeProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return Me.m_ElapsedActiveTime
        End Get
    End Property

    Public ReadOnly Property TimeOfActiveTimeResetProperty() As GenericBacnetProperty(Of DateTime)
        Get
            Return Me.m_TimeOfActiveTimeReset
        End Get
    End Property

    Public ReadOnly Property TimeDelayProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return Me.m_TimeDelay
        End Get
    End Property

    Public ReadOnly Property NotificationClassProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return Me.m_NotificationClass
        End Get
    End Property

    Public ReadOnly Property AlarmValueProperty() As GenericBacnetProperty(Of BinaryPV)
        Get
            Return Me.m_AlarmValue
        End Get
    End Property

    ''' <summary>
    ''' EventEnable and AckedTransitions share the generic type BitString(Of EventTransitionBits),
    ''' but they are separate wrapper instances built in InitializeProperties. A change to one
    ''' therefore leaves the other as it was.
    ''' </summary>
    Public ReadOnly Property EventEnableProperty() As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            Return Me.m_EventEnable
        End Get
    End Property

    Public ReadOnly Property AckedTransitionsProperty() As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            Return Me.m_AckedTransitions
        End Get
    End Property

    Public ReadOnly Property NotifyTypeProperty() As GenericBacnetProperty(Of NotifyType)
        Get
            Return Me.m_NotifyType
        End Get
    End Property

    Public ReadOnly Property EventDetectionEnableProperty() As GenericBacnetProperty(Of [Boolean])
        Get
            Return Me.m_EventDetectionEnable
        End Get
    End Property


    ''' <summary>
    ''' The field also carries AsnSequenceOf, which marks its value as a collection of TimeStamp
    ''' entries rather than a single item.
    ''' </summary>
    Public ReadOnly Property EventTimeStampsProperty() As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))
        Get
            Return Me.m_EventTimeStamps
        End Get
    End Property


#Region "PROP 2005"
    ''' <summary>
    ''' The wrapper for the profile name. Its field is the only one in this class that also carries
    ''' the ReadOnce attribute.
    ''' </summary>
    Public ReadOnly Property ProfileNameProperty() As GenericBacnetProperty(Of String)
        Get
            Return Me.m_ProfileName
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Always returns True, with no check of the current property values or state, so every
    ''' BinaryInput instance reports support for change-of-value notifications.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsCovNotifications() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region


#Region "Properties (CLR helpers)"

#Region "Required"

    ''' <summary>
    ''' Unwraps the value on get and writes straight into the wrapper on set. For example, after
    ''' PresentValue = x, both PresentValue and PresentValueProperty.Value return x, because only
    ''' one field stores it.
    ''' </summary>
    Public Property PresentValue() As BinaryPV
        Get
            Return Me.m_PresentValue.Value
        End Get
        Set(value As BinaryPV)
            Me.m_PresentValue.Value = value
        End Set
    End Property

    ''' <summary>
    ''' The setter assigns to the wrapper's Value without checking its input here. Any handling of
    ''' Nothing or of the ReadOnlyProperty(False) attribute on the field is left to
    ''' GenericBacnetProperty.
    ''' </summary>
    Public Property Description() As [String]
        Get
            Return Me.m_Description.Value
        End Get
        Set(value As [String])
            Me.m_Description.Value = value
        End Set
    End Property


    Public Property DeviceType() As [String]
        Get
            Return Me.m_DeviceType.Value
        End Get
        Set(value As [String])
            Me.m_DeviceType.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same bit string object that the wrapper holds. Get and set pass the value
    ''' straight through without copying anything in this class.
    ''' </summary>
    Public Property StatusFlags() As BitString(Of StatusFlags)
        Get
            Return Me.m_StatusFlags.Value
        End Get
        Set(value As BitString(Of StatusFlags))
            Me.m_StatusFlags.Value = value
        End Set
    End Property

    Public Property EventState() As EventState
        Get
            Return Me.m_EventState.Value
        End Get
        Set(value As EventState)
            Me.m_EventState.Value = value
        End Set
    End Property

    Public Property Reliability() As Reliability
        Get
            Return Me.m_Reliability.Value
        End Get
        Set(value As Reliability)
            Me.m_Reliability.Value = value
        End Set
    End Property

    ''' <summary>
    ''' The same pass-through pattern applies to every remaining helper. The getter returns the
    ''' wrapper's Value and the setter assigns it, and neither adds any logic of its own.
    ''' </summary>
    Public Property OutOfService() As [Boolean]
        Get
            Return Me.m_OutOfService.Value
        End Get
        Set(value As [Boolean])
            Me.m_OutOfService.Value = value
        End Set
    End Property

    Public Property Polarity() As Polarity
        Get
            Return Me.m_Polarity.Value
        End Get
        Set(value As Polarity)
            Me.m_Polarity.Value = value
        End Set
    End Property

    Public Property InactiveText() As [String]
        Get
            Return Me.m_InactiveText.Value
        End Get
        Set(value As [String])
            Me.m_InactiveText.Value = value
        End Set
    End Property

    Public Property ActiveText() As [String]
        Get
            Return Me.m_ActiveText.Value
        End Get
        Set(value As [String])
            Me.m_ActiveText.Value = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' From here on the helpers cover the optional fields. This class applies no range or
    ''' consistency rules between them, for example between ChangeOfStateCount and
    ''' TimeOfStateCountReset.
    ''' </summary>
    Public Property ChangeOfStateTime() As DateTime
        Get
            Return Me.m_ChangeOfStateTime.Value
        End Get
        Set(value As DateTime)
            Me.m_ChangeOfStateTime.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Stores an unsigned 32-bit count. Any rule for what happens past UInt32.MaxValue lies with
    ''' the caller or the wrapper, because this setter only assigns.
    ''' </summary>
    Public Property ChangeOfStateCount() As UInt32
        Get
            Return Me.m_ChangeOfStateCount.Value
        End Get
        Set(value As UInt32)
            Me.m_ChangeOfStateCount.Value = value
        End Set
    End Property

    Public Property TimeOfStateCountReset() As DateTime
        Get
            Return Me.m_TimeOfStateCountReset.Value
        End Get
        Set(value As DateTime)
            Me.m_TimeOfStateCountReset.Value = value
        End Set
    End Property

    Public Property ElapsedActiveTime() As UInt32
        Get
            Return Me.m_ElapsedActiveTime.Value
        End Get
        Set(value As UInt32)
            Me.m_ElapsedActiveTime.Value = value
        End Set
    End Property

    Public Property TimeOfActiveTimeReset() As DateTime
        Get
            Return Me.m_TimeOfActiveTimeReset.Value
        End Get
        Set(value As DateTime)
            Me.m_TimeOfActiveTimeReset.Value = value
        End Set
    End Property

    Public Property TimeDelay() As UInt32
        Get
            Return Me.m_TimeDelay.Value
        End Get
        Set(value As UInt32)
            Me.m_TimeDelay.Value = value
        End Set
    End Property

    Public Property NotificationClass() As UInt32
        Get
            Return Me.m_NotificationClass.Value
        End Get
        Set(value As UInt32)
            Me.m_NotificationClass.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same BinaryPV type as PresentValue, but it is kept in a separate wrapper, so
    ''' setting one never changes the other.
    ''' </summary>
    Public Property AlarmValue() As BinaryPV
        Get
            Return Me.m_AlarmValue.Value
        End Get
        Set(value As BinaryPV)
            Me.m_AlarmValue.Value = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the wrapper's current bit string. The setter swaps in a new one rather
    ''' than changing individual bits.
    ''' </summary>
    Public Property EventEnable() As BitString(Of EventTransitionBits)
        Get
            Return Me.m_EventEnable.Value
        End Get
        Set(value As BitString(Of EventTransitionBits))
            Me.m_EventEnable.Value = value
        End Set
    End Property

    Public Property AckedTransitions() As BitString(Of EventTransitionBits)
        Get
            Return Me.m_AckedTransitions.Value
        End Get
        Set(value As BitString(Of EventTransitionBits))
            Me.m_AckedTransitions.Value = value
        End Set
    End Property

    Public Property NotifyType() As NotifyType
        Get
            Return Me.m_NotifyType.Value
        End Get
        Set(value As NotifyType)
            Me.m_NotifyType.Value = value
        End Set
    End Property


    ''' <summary>
    ''' Exposes the untitled m_EventDetectionEnable field through the same get and set pattern as
    ''' the documented fields.
    ''' </summary>
    Public Property EventDetectionEnable() As [Boolean]
        Get
            Return Me.m_EventDetectionEnable.Value
        End Get
        Set(value As [Boolean])
            Me.m_EventDetectionEnable.Value = value
        End Set
    End Property


    ''' <summary>
    ''' This helper has no setter, unlike the others. To replace the whole collection, callers must
    ''' set Value on EventTimeStampsProperty.
    ''' </summary>
    Public ReadOnly Property EventTimeStamps() As ObjectPropertyCollection(Of TimeStamp)
        Get
            Return Me.m_EventTimeStamps.Value
        End Get
    End Property


#Region "PROP 2005"

    ''' <summary>
    ''' Reads and writes the wrapper just as the other helpers do. Any ReadOnce behaviour comes from
    ''' the field's attribute, not from this accessor.
    ''' </summary>
    Public Property ProfileName() As String
        Get
            Return Me.m_ProfileName.Value
        End Get
        Set(value As String)
            Me.m_ProfileName.Value = value
        End Set
    End Property


#End Region

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BinaryInput"/> class.
    ''' </summary>
    ''' <param name="owner">The owner device.</param>
    ''' <param name="identifier">The object identifier.</param>
    Public Sub New(ByVal owner As IDevice, ByVal identifier As ObjectIdentifier)
        ' Does no work of its own. Owner and identifier go straight to StandardBacnetObject, and
        ' nothing here calls InitializeProperties directly.
        MyBase.New(owner, identifier)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of the <see cref="BinaryInput"/> class by deserializing from a stream.
    ''' </summary>
    ''' <param name="info">The serialization info.</param>
    ''' <param name="context">The streaming context.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Protected constructor for deserialization, which pairs with the Serializable attribute
        ' on the class. It hands the serialization info and context to the base class unchanged.
        MyBase.New(info, context)
    End Sub

#End Region


    ''' <summary>
    ''' Initializes the properties.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        ' The base call comes first, so properties inherited from StandardBacnetObject are set up
        ' before this class adds its own wrappers.
        MyBase.InitializeProperties()

        ' Initialize required properties
        Me.m_PresentValue = New GenericBacnetProperty(Of BinaryPV)(Me, "m_PresentValue")
        ' Each wrapper receives Me as its first argument, which ties it to this object. The second
        ' argument repeats the field's exact name, so renaming a field means changing its string
        ' here to keep the two matching.
        Me.m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        Me.m_DeviceType = New GenericBacnetProperty(Of String)(Me, "m_DeviceType")
        Me.m_StatusFlags = New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
        ' The wrappers are built before any value is assigned to them. Values come later through
        ' the helpers or the Property getters, or from whatever else fills the wrappers.
        Me.m_EventState = New GenericBacnetProperty(Of EventState)(Me, "m_EventState")
        Me.m_Reliability = New GenericBacnetProperty(Of Reliability)(Me, "m_Reliability")
        Me.m_OutOfService = New GenericBacnetProperty(Of [Boolean])(Me, "m_OutOfService")
        Me.m_Polarity = New GenericBacnetProperty(Of Polarity)(Me, "m_Polarity")
        Me.m_InactiveText = New GenericBacnetProperty(Of String)(Me, "m_InactiveText")
        Me.m_ActiveText = New GenericBacnetProperty(Of String)(Me, "m_ActiveText")

        ' Initialize optional properties
        Me.m_ChangeOfStateTime = New GenericBacnetProperty(Of DateTime)(Me, "m_ChangeOfStateTime")
        ' The optional fields are created here just like the required ones. Their optionality is
        ' expressed only through the AsnOptional attribute on each field, not by skipping them
        ' during construction.
        Me.m_ChangeOfStateCount = New GenericBacnetProperty(Of UInt32)(Me, "m_ChangeOfStateCount")
        Me.m_TimeOfStateCountReset = New GenericBacnetProperty(Of DateTime)(Me, "m_TimeOfStateCountReset")
        Me.m_ElapsedActiveTime = New GenericBacnetProperty(Of UInt32)(Me, "m_ElapsedActiveTime")
        Me.m_TimeOfActiveTimeReset = New GenericBacnetProperty(Of DateTime)(Me, "m_TimeOfActiveTimeReset")
        Me.m_TimeDelay = New GenericBacnetProperty(Of UInt32)(Me, "m_TimeDelay")
        Me.m_NotificationClass = New GenericBacnetProperty(Of UInt32)(Me, "m_NotificationClass")
        Me.m_AlarmValue = New GenericBacnetProperty(Of BinaryPV)(Me, "m_AlarmValue")
        Me.m_EventEnable = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_EventEnable")
        Me.m_AckedTransitions = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_AckedTransitions")
        Me.m_NotifyType = New GenericBacnetProperty(Of NotifyType)(Me, "m_NotifyType")
        ' This is the only place m_EventDetectionEnable is assigned, so without this line both of
        ' its accessors would meet Nothing.
        Me.m_EventDetectionEnable = New GenericBacnetProperty(Of [Boolean])(Me, "m_EventDetectionEnable")
        ' This line creates only the wrapper for the TimeStamp collection. Nothing in this class
        ' fills the collection.
        Me.m_EventTimeStamps = New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))(Me, "m_EventTimeStamps")

#Region "PROP 2005"
        ' Last of the wrappers, built the same way as the others even though its field is the only
        ' one marked ReadOnce.
        Me.m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")

#End Region
    End Sub

End Class
