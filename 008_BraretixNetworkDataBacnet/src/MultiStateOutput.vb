' Models a multi-state output object using the same wrapper scheme as MultiStateInput, with a
' priority array, a relinquish default and a feedback value added. Each private field is a
' GenericBacnetProperty tagged with its property identifier, its ASN context tag, and any optional
' or sequence markers. InitializeProperties builds all 20 wrappers after the base class's own
' setup. Public ...Property members hand out those wrappers, while the plain-named properties read
' and write each wrapper's Value. PresentValue, PriorityArray and RelinquishDefault are three
' separate wrappers, and no code here links them, so writing one never changes another.
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet.Asn
Imports System.Runtime.Serialization
Imports System.ComponentModel

''' <summary>
''' Serializable ASN sequence whose DefaultProperty is PresentValue, the member that
''' System.ComponentModel designers select first. Compared with MultiStateInput it drops AlarmValues
''' and FaultValues and adds PriorityArray, RelinquishDefault and FeedbackValue.
''' </summary>
<Serializable()> _
<AsnSequence()> <DefaultProperty("PresentValue")> Public Class MultiStateOutput
    Inherits StandardBacnetObject

#Region "Property Definition"

#Region "Mandatory readonly Properties"

    ''' <summary>
    ''' PresentValue and Description are the two fields in this class marked
    ''' ReadOnlyProperty(False); in MultiStateInput only Description is.
    ''' </summary>
    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag85)> _
    <ReadOnlyProperty(False)> _
    <PropertyIdentifier(PropertyIdentifier.PresentValue)> _
    Private m_PresentValue As GenericBacnetProperty(Of System.UInt32)

    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag28)> _
    <ReadOnlyProperty(False)> _
    <PropertyIdentifier(PropertyIdentifier.Description)> _
    <AsnOptional()> _
    Private m_Description As GenericBacnetProperty(Of String)

    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag31)> _
    <PropertyIdentifier(PropertyIdentifier.DeviceType)> _
    <AsnOptional()> _
    Private m_DeviceType As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' StatusFlags, EventState and OutOfService lack AsnOptional, while Description, DeviceType and
    ''' Reliability in the same region have it.
    ''' </summary>
    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag111)> _
    <PropertyIdentifier(PropertyIdentifier.StatusFlags)> _
    Private m_StatusFlags As GenericBacnetProperty(Of BitString(Of StatusFlags))

    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag36)> _
    <PropertyIdentifier(PropertyIdentifier.EventState)> _
    Private m_EventState As GenericBacnetProperty(Of EventState)

    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag103)> _
    <PropertyIdentifier(PropertyIdentifier.Reliability)> _
    <AsnOptional()> _
    Private m_Reliability As GenericBacnetProperty(Of Reliability)

    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag81)> _
    <PropertyIdentifier(PropertyIdentifier.OutOfService)> _
    Private m_OutOfService As GenericBacnetProperty(Of Boolean)

#End Region

#Region "Mandatory read/write Properties"

    ''' <summary>
    ''' NumberOfStates is a bare UInt32. Nothing in this class compares it with PresentValue,
    ''' RelinquishDefault, FeedbackValue or the length of StateText, so the code that sets them has
    ''' to keep them consistent.
    ''' </summary>
    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag74)> _
    <PropertyIdentifier(PropertyIdentifier.NumberOfStates)> _
    Private m_NumberOfStates As GenericBacnetProperty(Of System.UInt32)

    ''' <summary>
    ''' StateText and EventTimeStamps are the two fields marked AsnSequenceOf, each wrapping an
    ''' ObjectPropertyCollection. StateText is also AsnOptional although it sits among the mandatory
    ''' fields.
    ''' </summary>
    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag110)> _
    <PropertyIdentifier(PropertyIdentifier.StateText)> _
    <AsnOptional()> _
    <AsnSequenceOf()> _
    Private m_StateText As GenericBacnetProperty(Of ObjectPropertyCollection(Of String))

    ''' <summary>
    ''' Held in its own PriorityArray type. Like RelinquishDefault below, it carries no AsnOptional
    ''' marker.
    ''' </summary>
    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag87)> _
    <PropertyIdentifier(PropertyIdentifier.PriorityArray)> _
    Private m_PriorityArray As GenericBacnetProperty(Of PriorityArray)

    ''' <summary>
    ''' Stored as a UInt32 like PresentValue and FeedbackValue, so a value copied between them needs
    ''' no conversion.
    ''' </summary>
    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag104)> _
    <PropertyIdentifier(PropertyIdentifier.RelinquishDefault)> _
    Private m_RelinquishDefault As GenericBacnetProperty(Of System.UInt32)

#End Region

#Region "Optional read/write properties"

    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag113)> _
    <PropertyIdentifier(PropertyIdentifier.TimeDelay)> _
    <AsnOptional()> _
    Private m_TimeDelay As GenericBacnetProperty(Of System.UInt32)

    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag17)> _
    <PropertyIdentifier(PropertyIdentifier.NotificationClass)> _
    <AsnOptional()> _
    Private m_NotificationClass As GenericBacnetProperty(Of System.UInt32)

    ''' <summary>
    ''' An optional UInt32 kept in a wrapper separate from PresentValue; nothing in this class
    ''' compares the two or copies one into the other.
    ''' </summary>
    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag40)> _
    <PropertyIdentifier(PropertyIdentifier.FeedbackValue)> _
    <AsnOptional()> _
    Private m_FeedbackValue As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' EventEnable and AckedTransitions share the type BitString(Of EventTransitionBits), so a
    ''' value built for one has the shape the other expects.
    ''' </summary>
    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag35)> _
    <PropertyIdentifier(PropertyIdentifier.EventEnable)> _
    <AsnOptional()> _
    Private m_EventEnable As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag0)> _
    <PropertyIdentifier(PropertyIdentifier.AckedTransitions)> _
    <AsnOptional()> _
    Private m_AckedTransitions As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag72)> _
    <PropertyIdentifier(PropertyIdentifier.NotifyType)> _
    <AsnOptional()> _
    Private m_NotifyType As GenericBacnetProperty(Of NotifyType)

    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag353)> _
    <PropertyIdentifier(PropertyIdentifier.EventDetectionEnable)> _
    <AsnOptional()> _
    Private m_EventDetectionEnable As GenericBacnetProperty(Of Boolean)

    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag130)> _
    <PropertyIdentifier(PropertyIdentifier.EventTimeStamps)> _
    <AsnOptional()> _
    <AsnSequenceOf()> _
    Private m_EventTimeStamps As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))

    ''' <summary>
    ''' ProfileName is the only field in this class marked ReadOnce, in addition to AsnOptional.
    ''' </summary>
    <AsnTagNumber(Asn.Encoding.BacnetTag.ContextTag168)> _
    <PropertyIdentifier(PropertyIdentifier.ProfileName)> _
    <ReadOnce()> _
    <AsnOptional()> _
    Private m_ProfileName As GenericBacnetProperty(Of String)

#End Region

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Passes the owning device and object identifier straight to StandardBacnetObject. The
    ''' wrappers are created later, in InitializeProperties, not here.
    ''' </summary>
    Public Sub New(ByVal owner As IDevice, ByVal identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)
    End Sub

    ''' <summary>
    ''' Deserialization constructor with the signature the .NET formatter calls when rebuilding an
    ''' ISerializable object. It forwards info and context unchanged to the base class and adds
    ''' nothing of its own.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

#Region "Protected methods"

    ''' <summary>
    ''' Creates one new wrapper for each of the 20 declared fields, replacing any that already
    ''' exist. The base call comes first so the base class's own initialisation still runs. A field
    ''' added to this class needs a matching line here, or its plain property throws
    ''' NullReferenceException on first use.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' Mandatory readonly Properties
        Me.m_PresentValue = New GenericBacnetProperty(Of UInt32)(Me, "m_PresentValue")
        ' As with every call in this method, the string argument repeats the field's own name. The
        ' compiler does not check that match, so renaming a field means editing its string by
        ' hand.
        Me.m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        Me.m_DeviceType = New GenericBacnetProperty(Of String)(Me, "m_DeviceType")
        Me.m_StatusFlags = New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
        Me.m_EventState = New GenericBacnetProperty(Of EventState)(Me, "m_EventState")
        Me.m_Reliability = New GenericBacnetProperty(Of Reliability)(Me, "m_Reliability")
        Me.m_OutOfService = New GenericBacnetProperty(Of Boolean)(Me, "m_OutOfService")

        ' Mandatory read/write Properties
        Me.m_NumberOfStates = New GenericBacnetProperty(Of UInt32)(Me, "m_NumberOfStates")
        Me.m_StateText = New GenericBacnetProperty(Of ObjectPropertyCollection(Of String))(Me, "m_StateText")
        ' These two wrappers are created alongside the other mandatory ones. Without them, the
        ' PriorityArray and RelinquishDefault properties would dereference Nothing.
        Me.m_PriorityArray = New GenericBacnetProperty(Of PriorityArray)(Me, "m_PriorityArray")
        Me.m_RelinquishDefault = New GenericBacnetProperty(Of UInt32)(Me, "m_RelinquishDefault")

        ' Optional read/write Properties
        Me.m_TimeDelay = New GenericBacnetProperty(Of UInt32)(Me, "m_TimeDelay")
        Me.m_NotificationClass = New GenericBacnetProperty(Of UInt32)(Me, "m_NotificationClass")
        Me.m_FeedbackValue = New GenericBacnetProperty(Of UInt32)(Me, "m_FeedbackValue")
        Me.m_EventEnable = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_EventEnable")
        Me.m_AckedTransitions = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_AckedTransitions")
        Me.m_NotifyType = New GenericBacnetProperty(Of NotifyType)(Me, "m_NotifyType")
        Me.m_EventDetectionEnable = New GenericBacnetProperty(Of Boolean)(Me, "m_EventDetectionEnable")
        Me.m_EventTimeStamps = New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))(Me, "m_EventTimeStamps")
        Me.m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")

    End Sub

#End Region

#Region "Properties (Accessors)"

#Region "Access to Generic Property"

    ''' <summary>
    ''' Returns the wrapper object rather than its value, so callers can use members of
    ''' GenericBacnetProperty beyond Value. Every accessor in this region follows that pattern and
    ''' returns Nothing before InitializeProperties has run.
    ''' </summary>
    Public ReadOnly Property PresentValueProperty As GenericBacnetProperty(Of System.UInt32)
        Get
            Return m_PresentValue
        End Get
    End Property

    Public ReadOnly Property DescriptionProperty As GenericBacnetProperty(Of String)
        Get
            Return m_Description
        End Get
    End Property

    Public ReadOnly Property DeviceTypeProperty As GenericBacnetProperty(Of String)
        Get
            Return m_DeviceType
        End Get
    End Property

    Public ReadOnly Property StatusFlagsProperty As GenericBacnetProperty(Of BitString(Of StatusFlags))
        Get
            Return m_StatusFlags
        End Get
    End Property

    Public ReadOnly Property EventStateProperty As GenericBacnetProperty(Of EventState)
        Get
            Return m_EventState
        End Get
    End Property

    Public ReadOnly Property ReliabilityProperty As GenericBacnetProperty(Of Reliability)
        Get
            Return m_Reliability
        End Get
    End Property

    Public ReadOnly Property OutOfServiceProperty As GenericBacnetProperty(Of Boolean)
        Get
            Return m_OutOfService
        End Get
    End Property

    Public ReadOnly Property NumberOfStatesProperty As GenericBacnetProperty(Of System.UInt32)
        Get
            Return m_NumberOfStates
        End Get
    End Property

    Public ReadOnly Property StateTextProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of String))
        Get
            Return m_StateText
        End Get
    End Property

    Public ReadOnly Property PriorityArrayProperty As GenericBacnetProperty(Of PriorityArray)
        Get
            Return m_PriorityArray
        End Get
    End Property

    Public ReadOnly Property RelinquishDefaultProperty As GenericBacnetProperty(Of System.UInt32)
        Get
            Return m_RelinquishDefault
        End Get
    End Property

    Public ReadOnly Property TimeDelayProperty As GenericBacnetProperty(Of System.UInt32)
        Get
            Return m_TimeDelay
        End Get
    End Property

    Public ReadOnly Property NotificationClassProperty As GenericBacnetProperty(Of System.UInt32)
        Get
            Return m_NotificationClass
        End Get
    End Property

    Public ReadOnly Property FeedbackValueProperty As GenericBacnetProperty(Of System.UInt32)
        Get
            Return m_FeedbackValue
        End Get
    End Property

    Public ReadOnly Property EventEnableProperty As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            Return m_EventEnable
        End Get
    End Property

    Public ReadOnly Property AckedTransitionsProperty As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            Return m_AckedTransitions
        End Get
    End Property

    Public ReadOnly Property NotifyTypeProperty As GenericBacnetProperty(Of NotifyType)
        Get
            Return m_NotifyType
        End Get
    End Property

    Public ReadOnly Property EventDetectionEnableProperty As GenericBacnetProperty(Of Boolean)
        Get
            Return m_EventDetectionEnable
        End Get
    End Property

    Public ReadOnly Property EventTimeStampsProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))
        Get
            Return m_EventTimeStamps
        End Get
    End Property

    Public ReadOnly Property ProfileNameProperty As GenericBacnetProperty(Of String)
        Get
            Return m_ProfileName
        End Get
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' Always True for this class, regardless of OutOfService, EventDetectionEnable or any other
    ''' property value.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsCovNotifications As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Reads and writes only m_PresentValue.Value. For example, setting it to 2 leaves
    ''' PriorityArray, RelinquishDefault and FeedbackValue exactly as they were. Every typed
    ''' property below is the same kind of pass-through and adds no checks of its own.
    ''' </summary>
    Public Overloads Property PresentValue As System.UInt32
        Get
            Return Me.m_PresentValue.Value
        End Get
        Set(ByVal value As System.UInt32)
            Me.m_PresentValue.Value = value
        End Set
    End Property

    Public Overloads Property Description As String
        Get
            Return Me.m_Description.Value
        End Get
        Set(ByVal value As String)
            Me.m_Description.Value = value
        End Set
    End Property

    Public Overloads Property DeviceType As String
        Get
            Return Me.m_DeviceType.Value
        End Get
        Set(ByVal value As String)
            Me.m_DeviceType.Value = value
        End Set
    End Property

    Public Overloads Property StatusFlags As BitString(Of StatusFlags)
        Get
            Return Me.m_StatusFlags.Value
        End Get
        Set(ByVal value As BitString(Of StatusFlags))
            Me.m_StatusFlags.Value = value
        End Set
    End Property

    Public Overloads Property EventState As EventState
        Get
            Return Me.m_EventState.Value
        End Get
        Set(ByVal value As EventState)
            Me.m_EventState.Value = value
        End Set
    End Property

    Public Overloads Property Reliability As Reliability
        Get
            Return Me.m_Reliability.Value
        End Get
        Set(ByVal value As Reliability)
            Me.m_Reliability.Value = value
        End Set
    End Property

    Public Overloads Property OutOfService As Boolean
        Get
            Return Me.m_OutOfService.Value
        End Get
        Set(ByVal value As Boolean)
            Me.m_OutOfService.Value = value
        End Set
    End Property

    Public Overloads Property NumberOfStates As System.UInt32
        Get
            Return Me.m_NumberOfStates.Value
        End Get
        Set(ByVal value As System.UInt32)
            Me.m_NumberOfStates.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Getter only, so the collection instance held by the wrapper is handed out as is, and this
    ''' class offers no way to swap it except through StateTextProperty. EventTimeStamps follows the
    ''' same pattern.
    ''' </summary>
    Public Overloads ReadOnly Property StateText As ObjectPropertyCollection(Of String)
        Get
            Return Me.m_StateText.Value
        End Get
    End Property


    ''' <summary>
    ''' The setter replaces the whole PriorityArray object held by the wrapper rather than changing
    ''' one of its entries.
    ''' </summary>
    Public Overloads Property PriorityArray As PriorityArray
        Get
            Return Me.m_PriorityArray.Value
        End Get
        Set(ByVal value As PriorityArray)
            Me.m_PriorityArray.Value = value
        End Set
    End Property


    ''' <summary>
    ''' Written independently of PresentValue; for example, changing it from 1 to 4 does not alter
    ''' PresentValue in this class.
    ''' </summary>
    Public Overloads Property RelinquishDefault As System.UInt32
        Get
            Return Me.m_RelinquishDefault.Value
        End Get
        Set(ByVal value As System.UInt32)
            Me.m_RelinquishDefault.Value = value
        End Set
    End Property

    Public Overloads Property TimeDelay As System.UInt32
        Get
            Return Me.m_TimeDelay.Value
        End Get
        Set(ByVal value As System.UInt32)
            Me.m_TimeDelay.Value = value
        End Set
    End Property

    Public Overloads Property NotificationClass As System.UInt32
        Get
            Return Me.m_NotificationClass.Value
        End Get
        Set(ByVal value As System.UInt32)
            Me.m_NotificationClass.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Setting FeedbackValue has no effect on PresentValue, and reading it does not consult
    ''' PresentValue.
    ''' </summary>
    Public Overloads Property FeedbackValue As UInt32
        Get
            Return Me.m_FeedbackValue.Value
        End Get
        Set(ByVal value As UInt32)
            Me.m_FeedbackValue.Value = value
        End Set
    End Property

    Public Overloads Property EventEnable As BitString(Of EventTransitionBits)
        Get
            Return Me.m_EventEnable.Value
        End Get
        Set(ByVal value As BitString(Of EventTransitionBits))
            Me.m_EventEnable.Value = value
        End Set
    End Property

    Public Overloads Property AckedTransitions As BitString(Of EventTransitionBits)
        Get
            Return Me.m_AckedTransitions.Value
        End Get
        Set(ByVal value As BitString(Of EventTransitionBits))
            Me.m_AckedTransitions.Value = value
        End Set
    End Property

    Public Overloads Property NotifyType As NotifyType
        Get
            Return Me.m_NotifyType.Value
        End Get
        Set(ByVal value As NotifyType)
            Me.m_NotifyType.Value = value
        End Set
    End Property

    Public Overloads Property EventDetectionEnable As Boolean
        Get
            Return Me.m_EventDetectionEnable.Value
        End Get
        Set(ByVal value As Boolean)
            Me.m_EventDetectionEnable.Value = value
        End Set
    End Property

    Public Overloads ReadOnly Property EventTimeStamps As ObjectPropertyCollection(Of TimeStamp)
        Get
            Return Me.m_EventTimeStamps.Value
        End Get
    End Property

    ''' <summary>
    ''' The setter writes straight to the wrapper, like the others, although the field behind it
    ''' alone carries the ReadOnce marker.
    ''' </summary>
    Public Overloads Property ProfileName As String
        Get
            Return Me.m_ProfileName.Value
        End Get
        Set(ByVal value As String)
            Me.m_ProfileName.Value = value
        End Set
    End Property

#End Region

#End Region

End Class
