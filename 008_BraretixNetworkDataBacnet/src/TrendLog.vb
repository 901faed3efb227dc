' Models a trend-log object as a set of GenericBacnetProperty wrapper fields, each tagged with its
' property identifier, tag number, and optional or writable flags. The fields cover logging
' control (enable, start and stop times, the referenced device property, the interval, and
' change-of-value settings), the log buffer and its counters, and event-notification state. Every
' field has a wrapper member (...Property) and a typed accessor that reads or writes the wrapper's
' Value. InitializeProperties must create the wrappers before any accessor is used. No member here
' links the counters, the buffer or the event fields to one another: each value is stored exactly
' as it is set.
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties

''' <summary>
''' Serializable goes together with the protected constructor taking SerializationInfo and
''' StreamingContext, the .NET pattern for deserialising the object.
''' </summary>
<Serializable()>
<AsnSequence()>
Public Class TrendLog
	Inherits StandardBacnetObject

	''' <summary>
	''' Optional and explicitly marked ReadOnlyProperty(False), the same set of attributes as
	''' Description in Schedule.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.Description)>
	<AsnOptional()>
	<AsnTagNumber(28)>
	<ReadOnlyProperty(False)>
	Private m_Description As GenericBacnetProperty(Of String)

	Public ReadOnly Property DescriptionProperty As GenericBacnetProperty(Of String)
		Get
			Return m_Description
		End Get
	End Property

	''' <summary>
	''' Writable but required, since it has no AsnOptional attribute. Nothing in this class checks
	''' it before records are added to LogBuffer.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.LogEnable)>
	<AsnTagNumber(133)>
	<ReadOnlyProperty(False)>
	Private m_LogEnable As GenericBacnetProperty(Of Boolean)

	Public ReadOnly Property LogEnableProperty As GenericBacnetProperty(Of Boolean)
		Get
			Return m_LogEnable
		End Get
	End Property

	''' <summary>
	''' Start and stop times are both optional and writable DateTime values. No ordering between
	''' them is checked here, so a stop time earlier than the start time is stored as given.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.StartTime)>
	<AsnTagNumber(142)>
	<ReadOnlyProperty(False)>
	<AsnOptional()>
	Private m_StartTime As GenericBacnetProperty(Of DateTime)

	Public ReadOnly Property StartTimeProperty As GenericBacnetProperty(Of DateTime)
		Get
			Return m_StartTime
		End Get
	End Property

	''' <summary>
	''' Declares the same attributes as StartTime but in a different order, with AsnOptional before
	''' ReadOnlyProperty(False).
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.StopTime)>
	<AsnTagNumber(143)>
	<AsnOptional()>
	<ReadOnlyProperty(False)>
	Private m_StopTime As GenericBacnetProperty(Of DateTime)

	Public ReadOnly Property StopTimeProperty As GenericBacnetProperty(Of DateTime)
		Get
			Return m_StopTime
		End Get
	End Property

	''' <summary>
	''' References the device object property being logged. It is optional, but unlike LogInterval
	''' it carries no ReadOnlyProperty(False) attribute.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.LogDeviceObjectProperty)>
	<AsnTagNumber(132)>
	<AsnOptional()>
	Private m_LogDeviceObjectProperty As GenericBacnetProperty(Of DeviceObjectPropertyReference)

	Public ReadOnly Property LogDeviceObjectPropertyProperty As GenericBacnetProperty(Of DeviceObjectPropertyReference)
		Get
			Return m_LogDeviceObjectProperty
		End Get
	End Property

	''' <summary>
	''' A UInt32 with no range check, so zero and any other value are accepted unchanged by the
	''' typed setter.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.LogInterval)>
	<AsnTagNumber(134)>
	<ReadOnlyProperty(False)>
	<AsnOptional()>
	Private m_LogInterval As GenericBacnetProperty(Of UInt32)

	Public ReadOnly Property LogIntervalProperty As GenericBacnetProperty(Of UInt32)
		Get
			Return m_LogInterval
		End Get
	End Property

	''' <summary>
	''' This field and ClientCovIncrement are optional change-of-value settings. Neither is marked
	''' ReadOnlyProperty(False).
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.CovResubscriptionInterval)>
	<AsnTagNumber(128)>
	<AsnOptional()>
	Private m_CovResubscriptionInterval As GenericBacnetProperty(Of UInt32)

	Public ReadOnly Property CovResubscriptionIntervalProperty As GenericBacnetProperty(Of UInt32)
		Get
			Return m_CovResubscriptionInterval
		End Get
	End Property

	<PropertyIdentifier(Bacnet.PropertyIdentifier.ClientCovIncrement)>
	<AsnTagNumber(127)>
	<AsnOptional()>
	Private m_ClientCovIncrement As GenericBacnetProperty(Of ClientCOV)

	Public ReadOnly Property ClientCovIncrementProperty As GenericBacnetProperty(Of ClientCOV)
		Get
			Return m_ClientCovIncrement
		End Get
	End Property

	''' <summary>
	''' Required Boolean with no ReadOnlyProperty attribute. Nothing in this class acts on it when
	''' LogBuffer grows.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.StopWhenFull)>
	<AsnTagNumber(144)>
	Private m_StopWhenFull As GenericBacnetProperty(Of Boolean)

	Public ReadOnly Property StopWhenFullProperty As GenericBacnetProperty(Of Boolean)
		Get
			Return m_StopWhenFull
		End Get
	End Property

	''' <summary>
	''' Required UInt32. It is stored separately from LogBuffer, and nothing here limits the
	''' collection to this size.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.BufferSize)>
	<AsnTagNumber(126)>
	Private m_BufferSize As GenericBacnetProperty(Of UInt32)

	Public ReadOnly Property BufferSizeProperty As GenericBacnetProperty(Of UInt32)
		Get
			Return m_BufferSize
		End Get
	End Property

	''' <summary>
	''' Sequence of LogRecord entries held in an ObjectPropertyCollection. The typed accessor
	''' exposes it read-only, so the whole collection can only be replaced through
	''' LogBufferProperty.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.LogBuffer)>
	<AsnTagNumber(131)>
	<AsnSequenceOf()>
	Private m_LogBuffer As GenericBacnetProperty(Of ObjectPropertyCollection(Of LogRecord))

	Public ReadOnly Property LogBufferProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of LogRecord))
		Get
			Return m_LogBuffer
		End Get
	End Property

	''' <summary>
	''' RecordCount and TotalRecordCount are independent required UInt32 fields. Neither is derived
	''' from the LogBuffer contents, so callers must keep them consistent themselves.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.RecordCount)>
	<AsnTagNumber(141)>
	Private m_RecordCount As GenericBacnetProperty(Of UInt32)

	Public ReadOnly Property RecordCountProperty As GenericBacnetProperty(Of UInt32)
		Get
			Return m_RecordCount
		End Get
	End Property

	<PropertyIdentifier(Bacnet.PropertyIdentifier.TotalRecordCount)>
	<AsnTagNumber(145)>
	Private m_TotalRecordCount As GenericBacnetProperty(Of UInt32)

	Public ReadOnly Property TotalRecordCountProperty As GenericBacnetProperty(Of UInt32)
		Get
			Return m_TotalRecordCount
		End Get
	End Property

	''' <summary>
	''' This field, RecordsSinceNotification and LastNotifyRecord are optional UInt32 counters for
	''' notification. They are plain stored values with no arithmetic between them in this class.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.NotificationThreshold)>
	<AsnTagNumber(137)>
	<AsnOptional()>
	Private m_NotificationThreshold As GenericBacnetProperty(Of UInt32)

	Public ReadOnly Property NotificationThresholdProperty As GenericBacnetProperty(Of UInt32)
		Get
			Return m_NotificationThreshold
		End Get
	End Property

	<PropertyIdentifier(Bacnet.PropertyIdentifier.RecordsSinceNotification)>
	<AsnTagNumber(140)>
	<AsnOptional()>
	Private m_RecordsSinceNotification As GenericBacnetProperty(Of UInt32)

	Public ReadOnly Property RecordsSinceNotificationProperty As GenericBacnetProperty(Of UInt32)
		Get
			Return m_RecordsSinceNotification
		End Get
	End Property

	<PropertyIdentifier(Bacnet.PropertyIdentifier.LastNotifyRecord)>
	<AsnTagNumber(173)>
	<AsnOptional()>
	Private m_LastNotifyRecord As GenericBacnetProperty(Of UInt32)

	Public ReadOnly Property LastNotifyRecordProperty As GenericBacnetProperty(Of UInt32)
		Get
			Return m_LastNotifyRecord
		End Get
	End Property

	''' <summary>
	''' Required, unlike NotificationClass, EventEnable and the other event-related fields that
	''' follow, which are all optional.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.EventState)>
	<AsnTagNumber(36)>
	Private m_EventState As GenericBacnetProperty(Of EventState)

	Public ReadOnly Property EventStateProperty As GenericBacnetProperty(Of EventState)
		Get
			Return m_EventState
		End Get
	End Property

	<PropertyIdentifier(Bacnet.PropertyIdentifier.NotificationClass)>
	<AsnTagNumber(17)>
	<AsnOptional()>
	Private m_NotificationClass As GenericBacnetProperty(Of UInt32)

	Public ReadOnly Property NotificationClassProperty As GenericBacnetProperty(Of UInt32)
		Get
			Return m_NotificationClass
		End Get
	End Property

	''' <summary>
	''' EventEnable and AckedTransitions share the BitString(Of EventTransitionBits) type, so both
	''' hold flags indexed by the same EventTransitionBits enumeration.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.EventEnable)>
	<AsnTagNumber(35)>
	<AsnOptional()>
	Private m_EventEnable As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

	Public ReadOnly Property EventEnableProperty As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
		Get
			Return m_EventEnable
		End Get
	End Property

	<PropertyIdentifier(Bacnet.PropertyIdentifier.AckedTransitions)>
	<AsnTagNumber(0)>
	<AsnOptional()>
	Private m_AckedTransitions As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

	Public ReadOnly Property AckedTransitionsProperty As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
		Get
			Return m_AckedTransitions
		End Get
	End Property

	<PropertyIdentifier(Bacnet.PropertyIdentifier.NotifyType)>
	<AsnTagNumber(72)>
	<AsnOptional()>
	Private m_NotifyType As GenericBacnetProperty(Of NotifyType)

	Public ReadOnly Property NotifyTypeProperty As GenericBacnetProperty(Of NotifyType)
		Get
			Return m_NotifyType
		End Get
	End Property

	''' <summary>
	''' Optional Boolean. It is kept apart from EventEnable, and the class does not combine the two.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.EventDetectionEnable)>
	<AsnTagNumber(353)>
	<AsnOptional()>
	Private m_EventDetectionEnable As GenericBacnetProperty(Of Boolean)

	Public ReadOnly Property EventDetectionEnableProperty As GenericBacnetProperty(Of Boolean)
		Get
			Return m_EventDetectionEnable
		End Get
	End Property

	''' <summary>
	''' Optional sequence of TimeStamp values. Like LogBuffer, it is read-only at the typed-accessor
	''' level and can be replaced only through EventTimeStampsProperty.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.EventTimeStamps)>
	<AsnTagNumber(130)>
	<AsnOptional()>
	<AsnSequenceOf()>
	Private m_EventTimeStamps As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))

	Public ReadOnly Property EventTimeStampsProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))
		Get
			Return m_EventTimeStamps
		End Get
	End Property

	''' <summary>
	''' The only field in this class marked ReadOnce; it is also optional.
	''' </summary>
	<ReadOnce()>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.ProfileName)>
	<AsnTagNumber(168)>
	<AsnOptional()>
	Private m_ProfileName As GenericBacnetProperty(Of String)

	Public ReadOnly Property ProfileNameProperty As GenericBacnetProperty(Of String)
		Get
			Return m_ProfileName
		End Get
	End Property

	''' <summary>
	''' From here on, each typed accessor simply forwards to its wrapper's Value. Calling one before
	''' InitializeProperties has created the wrapper throws NullReferenceException.
	''' </summary>
	Public Property Description As String
		Get
			Return m_Description.Value
		End Get
		Set(ByVal value As String)
			m_Description.Value = value
		End Set
	End Property

	Public Property LogEnable As Boolean
		Get
			Return m_LogEnable.Value
		End Get
		Set(ByVal value As Boolean)
			m_LogEnable.Value = value
		End Set
	End Property

	Public Property StartTime As DateTime
		Get
			Return m_StartTime.Value
		End Get
		Set(ByVal value As DateTime)
			m_StartTime.Value = value
		End Set
	End Property

	Public Property StopTime As DateTime
		Get
			Return m_StopTime.Value
		End Get
		Set(ByVal value As DateTime)
			m_StopTime.Value = value
		End Set
	End Property

	Public Property LogDeviceObjectProperty As DeviceObjectPropertyReference
		Get
			Return m_LogDeviceObjectProperty.Value
		End Get
		Set(ByVal value As DeviceObjectPropertyReference)
			m_LogDeviceObjectProperty.Value = value
		End Set
	End Property

	Public Property LogInterval As UInt32
		Get
			Return m_LogInterval.Value
		End Get
		Set(ByVal value As UInt32)
			m_LogInterval.Value = value
		End Set
	End Property

	Public Property CovResubscriptionInterval As UInt32
		Get
			Return m_CovResubscriptionInterval.Value
		End Get
		Set(ByVal value As UInt32)
			m_CovResubscriptionInterval.Value = value
		End Set
	End Property

	Public Property ClientCovIncrement As ClientCOV
		Get
			Return m_ClientCovIncrement.Value
		End Get
		Set(ByVal value As ClientCOV)
			m_ClientCovIncrement.Value = value
		End Set
	End Property

	Public Property StopWhenFull As Boolean
		Get
			Return m_StopWhenFull.Value
		End Get
		Set(ByVal value As Boolean)
			m_StopWhenFull.Value = value
		End Set
	End Property

	Public Property BufferSize As UInt32
		Get
			Return m_BufferSize.Value
		End Get
		Set(ByVal value As UInt32)
			m_BufferSize.Value = value
		End Set
	End Property

	''' <summary>
	''' Returns the wrapper's current collection object itself, not a copy made here. Whether it can
	''' be changed in place depends on ObjectPropertyCollection.
	''' </summary>
	Public ReadOnly Property LogBuffer As ObjectPropertyCollection(Of LogRecord)
		Get
			Return m_LogBuffer.Value
		End Get
	End Property

	''' <summary>
	''' The setter stores the value as given. It does not compare it with LogBuffer's size or with
	''' TotalRecordCount.
	''' </summary>
	Public Property RecordCount As UInt32
		Get
			Return m_RecordCount.Value
		End Get
		Set(ByVal value As UInt32)
			m_RecordCount.Value = value
		End Set
	End Property

	Public Property TotalRecordCount As UInt32
		Get
			Return m_TotalRecordCount.Value
		End Get
		Set(ByVal value As UInt32)
			m_TotalRecordCount.Value = value
		End Set
	End Property

	Public Property NotificationThreshold As UInt32
		Get
			Return m_NotificationThreshold.Value
		End Get
		Set(ByVal value As UInt32)
			m_NotificationThreshold.Value = value
		End Set
	End Property

	Public Property RecordsSinceNotification As UInt32
		Get
			Return m_RecordsSinceNotification.Value
		End Get
		Set(ByVal value As UInt32)
			m_RecordsSinceNotification.Value = value
		End Set
	End Property

	Public Property LastNotifyRecord As UInt32
		Get
			Return m_LastNotifyRecord.Value
		End Get
		Set(ByVal value As UInt32)
			m_LastNotifyRecord.Value = value
		End Set
	End Property

	Public Property EventState As EventState
		Get
			Return m_EventState.Value
		End Get
		Set(ByVal value As EventState)
			m_EventState.Value = value
		End Set
	End Property

	Public Property NotificationClass As UInt32
		Get
			Return m_NotificationClass.Value
		End Get
		Set(ByVal value As UInt32)
			m_NotificationClass.Value = value
		End Set
	End Property

	Public Property EventEnable As BitString(Of EventTransitionBits)
		Get
			Return m_EventEnable.Value
		End Get
		Set(ByVal value As BitString(Of EventTransitionBits))
			m_EventEnable.Value = value
		End Set
	End Property

	Public Property AckedTransitions As BitString(Of EventTransitionBits)
		Get
			Return m_AckedTransitions.Value
		End Get
		Set(ByVal value As BitString(Of EventTransitionBits))
			m_AckedTransitions.Value = value
		End Set
	End Property

	Public Property NotifyType As NotifyType
		Get
			Return m_NotifyType.Value
		End Get
		Set(ByVal value As NotifyType)
			m_NotifyType.Value = value
		End Set
	End Property

	Public Property EventDetectionEnable As Boolean
		Get
			Return m_EventDetectionEnable.Value
		End Get
		Set(ByVal value As Boolean)
			m_EventDetectionEnable.Value = value
		End Set
	End Property

	''' <summary>
	''' Read-only for the same reason as LogBuffer: there is no setter at this level.
	''' </summary>
	Public ReadOnly Property EventTimeStamps As ObjectPropertyCollection(Of TimeStamp)
		Get
			Return m_EventTimeStamps.Value
		End Get
	End Property

	Public Property ProfileName As String
		Get
			Return m_ProfileName.Value
		End Get
		Set(ByVal value As String)
			m_ProfileName.Value = value
		End Set
	End Property

	''' <summary>
	''' Binds the trend log to its owning device and its object identifier; the base constructor
	''' does all the work.
	''' </summary>
	Public Sub New(ByVal owner As IDevice, ByVal identifier As ObjectIdentifier)
		MyBase.New(owner, identifier)
	End Sub

	''' <summary>
	''' Deserialisation constructor that hands the serialised state straight to the base class.
	''' </summary>
	Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
		MyBase.New(info, context)
	End Sub

	''' <summary>
	''' Base properties are initialised first, then each wrapper is created with this object and a
	''' string equal to its field name, as every line here does. Unlike Schedule, this class does
	''' not override SupportsCovNotifications.
	''' </summary>
	Protected Overrides Sub InitializeProperties()
		MyBase.InitializeProperties()

		m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
		m_LogEnable = New GenericBacnetProperty(Of Boolean)(Me, "m_LogEnable")
		m_StartTime = New GenericBacnetProperty(Of DateTime)(Me, "m_StartTime")
		m_StopTime = New GenericBacnetProperty(Of DateTime)(Me, "m_StopTime")
		m_LogDeviceObjectProperty = New GenericBacnetProperty(Of DeviceObjectPropertyReference)(Me, "m_LogDeviceObjectProperty")
		m_LogInterval = New GenericBacnetProperty(Of UInt32)(Me, "m_LogInterval")
		m_CovResubscriptionInterval = New GenericBacnetProperty(Of UInt32)(Me, "m_CovResubscriptionInterval")
		m_ClientCovIncrement = New GenericBacnetProperty(Of ClientCOV)(Me, "m_ClientCovIncrement")
		m_StopWhenFull = New GenericBacnetProperty(Of Boolean)(Me, "m_StopWhenFull")
		m_BufferSize = New GenericBacnetProperty(Of UInt32)(Me, "m_BufferSize")
		m_LogBuffer = New GenericBacnetProperty(Of ObjectPropertyCollection(Of LogRecord))(Me, "m_LogBuffer")
		m_RecordCount = New GenericBacnetProperty(Of UInt32)(Me, "m_RecordCount")
		m_TotalRecordCount = New GenericBacnetProperty(Of UInt32)(Me, "m_TotalRecordCount")
		m_NotificationThreshold = New GenericBacnetProperty(Of UInt32)(Me, "m_NotificationThreshold")
		m_RecordsSinceNotification = New GenericBacnetProperty(Of UInt32)(Me, "m_RecordsSinceNotification")
		m_LastNotifyRecord = New GenericBacnetProperty(Of UInt32)(Me, "m_LastNotifyRecord")
		m_EventState = New GenericBacnetProperty(Of EventState)(Me, "m_EventState")
		m_NotificationClass = New GenericBacnetProperty(Of UInt32)(Me, "m_NotificationClass")
		m_EventEnable = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_EventEnable")
		m_AckedTransitions = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_AckedTransitions")
		m_NotifyType = New GenericBacnetProperty(Of NotifyType)(Me, "m_NotifyType")
		m_EventDetectionEnable = New GenericBacnetProperty(Of Boolean)(Me, "m_EventDetectionEnable")
		m_EventTimeStamps = New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))(Me, "m_EventTimeStamps")
		m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
	End Sub

End Class
