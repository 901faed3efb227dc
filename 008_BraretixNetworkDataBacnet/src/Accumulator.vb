Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Units
Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ChangeOfValue
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared

''' <summary>
''' Accumulator object. Each BACnet property is a private GenericBacnetProperty field whose
''' attributes give its property identifier, ASN tag number and optional flag. An XxxProperty
''' accessor returns the wrapper, and a shortcut with the bare name reads or writes the
''' wrapper's Value. Adding a property takes three edits: the attributed field, its creation
''' line in InitializeProperties, and both accessors. The fields for PresentValue, StatusFlags,
''' EventState, OutOfService, Scale, Units and MaxPresValue are the only ones without
''' AsnOptional.
''' </summary>
<Serializable(), AsnSequence()> _
Public Class Accumulator
    Inherits StandardBacnetObject

#Region "BACnet properties"

    ''' <summary>
    ''' Get the present value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.PresentValue), _
    AsnTagNumber(85), _
    ReadOnlyProperty(False)> Private m_PresentValue As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' Get the object description
    ''' </summary>
    ''' <value>The description</value>
    ''' <returns>The description</returns>
    ''' <remarks>The object description provides additional information and an explanation of the object. It is more of a "static" nature and is not expected to be dynamically changeable during the object's operation. The description of an object is left to the discretion of the manufacturer, unless it conveys information necessary to meet the functional requirements of a standardized object type.
    ''' The Description property is intended to convey human-intelligible information for the convenience of the human user of the system, and not for the calculation or computation by any algorithm. The use of Description to encode information required for correct operation of the object, or at a higher system level, is a violation of the intent of the property.</remarks>
    <PropertyIdentifier(PropertyIdentifier.Description), AsnTagNumber(28), AsnOptional()> Private m_Description As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' Get or set the device type
    ''' </summary>
    ''' <returns>The device type</returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.DeviceType), AsnTagNumber(31), AsnOptional()> Private m_DeviceType As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' Get the status flags
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.StatusFlags), AsnTagNumber(111)> Private m_StatusFlags As GenericBacnetProperty(Of BitString(Of StatusFlags))

    ''' <summary>
    ''' Get the event state
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.EventState), AsnTagNumber(36)> Private m_EventState As GenericBacnetProperty(Of EventState)

    ''' <summary>
    ''' Get the reliability
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.Reliability), AsnTagNumber(103), AsnOptional()> Private m_Reliability As GenericBacnetProperty(Of Reliability)

    ''' <summary>
    ''' Get or set the object out of service
    ''' </summary>
    ''' <returns>True if the object is out of service, false otherwise</returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.OutOfService), AsnTagNumber(81), ReadOnlyProperty(False)> Private m_OutOfService As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' Configures an accumulated value to be multiplied by a constant float value expressed in fixed-point notation
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.Scale), AsnTagNumber(187)> Private m_Scale As GenericBacnetProperty(Of Scale)


    ''' <summary>
    ''' Get or set the units
    ''' </summary>
    ''' <returns>The units</returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.Units), AsnTagNumber(117)> Private m_Units As GenericBacnetProperty(Of EngineeringUnits)

    ''' <summary>
    ''' Get or set the prescale
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.Prescale), AsnTagNumber(185), AsnOptional()> Private m_Prescale As GenericBacnetProperty(Of Prescale)

    ''' <summary>
    ''' Get or set the maximum possible present-value.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.MaxPresValue), AsnTagNumber(65)> Private m_MaxPresValue As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' Get the value change time
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Returns the date and time of the last change of the Present_Value property</remarks>
    <PropertyIdentifier(PropertyIdentifier.ValueChangeTime), AsnTagNumber(192), AsnOptional()> Private m_ValueChangeTime As GenericBacnetProperty(Of DateTime)

    ''' <summary>
    ''' Get the value before last change
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>The Value_Before_Change property indicates the value of the Present_Value property immediately prior to its last change. It is updated each time the Present_Value property is written with a value that differs from its current value.</remarks>
    <PropertyIdentifier(PropertyIdentifier.ValueBeforeChange), AsnTagNumber(190), AsnOptional()> Private m_ValueBeforeChange As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' Get the value set
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.ValueSet), AsnTagNumber(191), AsnOptional()> Private m_ValueSet As GenericBacnetProperty(Of UInt32)
    ''' <summary>
    ''' Get the logging record
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>It contains accumulator value, status and pulse information for the most recent fixed-period interval.</remarks>
    <PropertyIdentifier(PropertyIdentifier.LoggingRecord), AsnTagNumber(184), AsnOptional()> Private m_LoggingRecord As GenericBacnetProperty(Of AccumulatorRecord)

    ''' <summary>
    ''' Get the logging object
    ''' </summary>
    ''' <value>The logging object</value>
    ''' <returns>The logging object</returns>
    ''' <remarks>Use to point at the object being monitored</remarks>
    <PropertyIdentifier(PropertyIdentifier.LoggingObject), AsnTagNumber(183), AsnOptional()> Private m_LoggingObject As GenericBacnetProperty(Of ObjectIdentifier)

    ''' <summary>
    ''' Get the pulse rate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This OPTIONAL property records the number of pulses per hour currently being sent to the object receiving them.</remarks>
    <PropertyIdentifier(PropertyIdentifier.PulseRate), AsnTagNumber(186), AsnOptional()> Private m_PulseRate As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' Get or set the high limit
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>If the HighLimitEnable flag of the LimitEnable property is TRUE, then this property provides a high accumulator value, such that a present value equal or higher shall cause an event transition TO HIGH-LIMIT.</remarks>
    <PropertyIdentifier(PropertyIdentifier.HighLimit), AsnTagNumber(45), AsnOptional()> Private m_HighLimit As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' Get or set the low limit
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>If the LowLimitEnable flag of the LimitEnable property is TRUE, then this property provides a low accumulator value, such that a present value equal or lower shall cause an event transition TO LOW-LIMIT.</remarks>
    <PropertyIdentifier(PropertyIdentifier.LowLimit), AsnTagNumber(59), AsnOptional()> Private m_LowLimit As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' Get or set the limit monitoring interval
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property, of type Unsigned, represents the monitoring period to detect the limit exceeding, expressed in seconds. If this property is present, the HighLimit and LowLimit properties shall also be present.</remarks>
    <PropertyIdentifier(PropertyIdentifier.LimitMonitoringInterval), AsnTagNumber(182), AsnOptional()> Private m_LimitMonitoringInterval As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' Get or set the notification class
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property, of type Unsigned, shall represent the notification class to be used when handling and generating event notifications for this object.</remarks>
    <PropertyIdentifier(PropertyIdentifier.NotificationClass), AsnTagNumber(17), AsnOptional()> Private m_NotificationClass As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' Get the TimeDelay property, of type Unsigned, shall represent the minimum period of time in seconds, that the ToNormal or ToOffNormal conditions (depending on which event is to be generated first) shall persist before a TO-NORMAL or TO-OFFNORMAL event shall be generated.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.TimeDelay), AsnTagNumber(113), AsnOptional()> Private m_TimeDelay As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' This OPTIONAL property, of type BACnetLimitEnable, is a collection of Boolean flags that are used to individually enable and disable the various limit-exceeded detection algorithms of this object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.LimitEnable), AsnTagNumber(52), AsnOptional()> Private m_LimitEnable As GenericBacnetProperty(Of BitString(Of LimitEnable))

    ''' <summary>
    ''' This property, of type BACnetEventTransitionBits (see 12.11.12), determines whether TO-OFFNORMAL, TO-FAULT, TO-NORMAL or any combination thereof are considered for the generation of event notifications
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.EventEnable), AsnTagNumber(35), AsnOptional()> Private m_EventEnable As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

    ''' <summary>
    ''' This property, of type BACnetEventTransitionBits (see 12.11.12), is a bit-mask used to indicate the individual event TO-OFFNORMAL, TO-FAULT and TO-NORMAL transitions that have been acknowledged.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.AckedTransitions), AsnTagNumber(0), AsnOptional()> Private m_AckedTransitions As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

    ''' <summary>
    ''' The NotifyType property indicates whether the notifications generated by the object are Events or Alarms.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.NotifyType), AsnTagNumber(72), AsnOptional()> Private m_NotifyType As GenericBacnetProperty(Of NotifyType)

    ''' <summary>
    ''' The EventDetectionEnable property, of type BACnetEventDetectionEnable, allows globally disabling event detection if present and accept write operations.
    ''' </summary>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.EventDetectionEnable), AsnTagNumber(353), AsnOptional()> Private m_EventDetectionEnable As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' Array of datetime values to inform the last event notification that occurred for each event type
    ''' </summary>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.EventTimeStamps), AsnTagNumber(130), AsnSequenceOf(), AsnOptional()> Private m_EventTimeStamps As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))

    ''' <summary>
    ''' The ProfileName property, of type CharacterString, is a given name which can be used to identify the vendor-specific functionality of programmable objects. 
    ''' </summary>
    ''' <remarks></remarks>
    <PropertyIdentifier(PropertyIdentifier.ProfileName), AsnTagNumber(168), ReadOnce(), AsnOptional()> Private m_ProfileName As GenericBacnetProperty(Of String)

#End Region 'BACnet properties

    ''' <summary>
    ''' Returns the wrapper object itself; PresentValue below gives only its UInt32 Value.
    ''' </summary>
    Public ReadOnly Property PresentValueProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_PresentValue
        End Get
    End Property

    ''' <summary>
    ''' Get the Description property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DescriptionProperty() As GenericBacnetProperty(Of String)
        Get
            Return m_Description
        End Get
    End Property

    ''' <summary>
    ''' Get the DeviceType property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DeviceTypeProperty() As GenericBacnetProperty(Of String)
        Get
            Return m_DeviceType
        End Get
    End Property

    ''' <summary>
    ''' Get the status flags
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StatusFlagsProperty() As GenericBacnetProperty(Of BitString(Of StatusFlags))
        Get
            Return m_StatusFlags
        End Get
    End Property

    ''' <summary>
    ''' Gets the EventState property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EventStateProperty() As GenericBacnetProperty(Of EventState)
        Get
            Return m_EventState
        End Get
    End Property

    ''' <summary>
    ''' Get the Reliability property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ReliabilityProperty() As GenericBacnetProperty(Of Reliability)
        Get
            Return m_Reliability
        End Get
    End Property

    ''' <summary>
    ''' Get the OutOfService property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OutOfServiceProperty() As GenericBacnetProperty(Of Boolean)
        Get
            Return m_OutOfService
        End Get
    End Property

    ''' <summary>
    ''' Get the scale applied to the accumulator value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ScaleProperty() As GenericBacnetProperty(Of Scale)
        Get
            Return m_Scale
        End Get
    End Property

    ''' <summary>
    ''' Get the units
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property UnitsProperty() As GenericBacnetProperty(Of EngineeringUnits)
        Get
            Return m_Units
        End Get
    End Property

    ''' <summary>
    ''' Get the prescale
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PrescaleProperty() As GenericBacnetProperty(Of Prescale)
        Get
            Return m_Prescale
        End Get
    End Property

    ''' <summary>
    ''' Get the maximum possible present-value.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MaxPresValueProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_MaxPresValue
        End Get
    End Property

    ''' <summary>
    ''' Get the ValueChangeTime property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ValueChangeTimeProperty() As GenericBacnetProperty(Of DateTime)
        Get
            Return m_ValueChangeTime
        End Get
    End Property

    ''' <summary>
    ''' Get the ValueBeforeChange property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ValueBeforeChangeProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_ValueBeforeChange
        End Get
    End Property

    ''' <summary>
    ''' Get the ValueSet property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ValueSetProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_ValueSet
        End Get
    End Property

    ''' <summary>
    ''' Gets the logging record property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LoggingRecordProperty() As GenericBacnetProperty(Of AccumulatorRecord)
        Get
            Return m_LoggingRecord
        End Get
    End Property

    ''' <summary>
    ''' Gets the logging object property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LoggingObjectProperty() As GenericBacnetProperty(Of ObjectIdentifier)
        Get
            Return m_LoggingObject
        End Get
    End Property

    ''' <summary>
    ''' Get the pulse rate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PulseRateProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_PulseRate
        End Get
    End Property

    ''' <summary>
    ''' Get the high limit property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HighLimitProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_HighLimit
        End Get
    End Property

    ''' <summary>
    ''' Get the low limit property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LowLimitProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_LowLimit
        End Get
    End Property

    ''' <summary>
    ''' Get the limit monitoring interval property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LimitMonitoringIntervalProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_LimitMonitoringInterval
        End Get
    End Property

    ''' <summary>
    ''' Get the notification class property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NotificationClassProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_NotificationClass
        End Get
    End Property

    ''' <summary>
    ''' Get the TimeDelay property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TimeDelayProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_TimeDelay
        End Get
    End Property

    ''' <summary>
    ''' Gets the LimitEnable property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LimitEnableProperty() As GenericBacnetProperty(Of BitString(Of LimitEnable))
        Get
            Return m_LimitEnable
        End Get
    End Property

    ''' <summary>
    ''' Get the EventEnable property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EventEnableProperty() As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            Return m_EventEnable
        End Get
    End Property

    ''' <summary>
    ''' Gets the AckedTransitions property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AckedTransitionsProperty() As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            Return m_AckedTransitions
        End Get
    End Property

    ''' <summary>
    ''' Get the NotifyType property
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NotifyTypeProperty() As GenericBacnetProperty(Of NotifyType)
        Get
            Return m_NotifyType
        End Get
    End Property


    ''' <summary>
    ''' Get the EventDetectionEnable property
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property EventDetectionEnableProperty() As GenericBacnetProperty(Of Boolean)
        Get
            Return m_EventDetectionEnable
        End Get
    End Property

    ''' <summary>
    ''' Gets the EventTimeStamps property
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property EventTimeStampsProperty() As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))
        Get
            Return m_EventTimeStamps
        End Get
    End Property

    ''' <summary>
    ''' Returns the ProfileName wrapper. Its field is the only one in this class marked
    ''' ReadOnce.
    ''' </summary>
    Public ReadOnly Property ProfileNameProperty() As GenericBacnetProperty(Of String)
        Get
            Return m_ProfileName
        End Get
    End Property

    ''' <summary>
    ''' Always True for every Accumulator, whatever OutOfService, EventState or Reliability
    ''' hold.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsCovNotifications As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Shortcut properties"

    ''' <summary>
    ''' Get or set the present value
    ''' </summary>
    ''' <value>The present value</value>
    ''' <returns>The present value</returns>
    ''' <remarks></remarks>
    Public Property PresentValue() As UInt32
        Get
            ' Reads the wrapped Value, so it depends on InitializeProperties having created
            ' m_PresentValue.
            Return m_PresentValue.Value
        End Get
        Set(value As UInt32)
            ' Writes straight into the wrapper. Any check or side effect on write belongs to
            ' GenericBacnetProperty; this setter adds none. UInt32 holds 0 to 4294967295, and
            ' with overflow checking on, a negative Integer such as -1 throws
            ' OverflowException during conversion, before this setter runs.
            m_PresentValue.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the description
    ''' </summary>
    ''' <value>The description</value>
    ''' <returns>The description</returns>
    ''' <remarks></remarks>
    Public Property Description() As String
        Get
            Return m_Description.Value
        End Get
        Set(value As String)
            m_Description.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the device type
    ''' </summary>
    ''' <returns>The device type</returns>
    ''' <remarks></remarks>
    Public Property DeviceType() As String
        Get
            Return m_DeviceType.Value
        End Get
        Set(value As String)
            m_DeviceType.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the status flags
    ''' </summary>
    ''' <value>The status flags</value>
    ''' <returns>The status flags</returns>
    ''' <remarks></remarks>
    Public Property StatusFlags() As BitString(Of StatusFlags)
        Get
            Return m_StatusFlags.Value
        End Get
        Set(value As BitString(Of StatusFlags))
            ' Replaces the whole bit string held by the wrapper, not a single flag.
            m_StatusFlags.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the event state
    ''' </summary>
    ''' <value>The event state</value>
    ''' <returns>The event state</returns>
    ''' <remarks></remarks>
    Public Property EventState() As EventState
        Get
            Return m_EventState.Value
        End Get
        Set(value As EventState)
            ' Writes EventState only; EventTimeStamps and AckedTransitions are not updated by
            ' this setter.
            m_EventState.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Shortcut for the Reliability wrapper's Value; it needs m_Reliability to have been
    ''' created first.
    ''' </summary>
    Public Property Reliability() As Reliability
        Get
            Return m_Reliability.Value
        End Get
        Set(value As Reliability)
            ' Writes Reliability only; StatusFlags and EventState are left as they are.
            m_Reliability.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the out of service property
    ''' </summary>
    ''' <value>True if out of service, false otherwise</value>
    ''' <returns>True if out of service, false otherwise</returns>
    ''' <remarks></remarks>
    Public Property OutOfService() As Boolean
        Get
            Return m_OutOfService.Value
        End Get
        Set(value As Boolean)
            ' Writes only the out-of-service flag; no other property is touched here.
            m_OutOfService.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the scale
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Scale() As Scale
        Get
            Return m_Scale.Value
        End Get
        Set(value As Scale)
            ' Replaces the whole Scale value held by the wrapper.
            m_Scale.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the engineering unit measured value
    ''' </summary>
    ''' <value>The engineering unit value</value>
    ''' <returns>The engineering unit value</returns>
    ''' <remarks></remarks>
    Public Property Units() As EngineeringUnits
        Get
            Return m_Units.Value
        End Get
        Set(value As EngineeringUnits)
            m_Units.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the prescale
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Prescale() As Prescale
        Get
            Return m_Prescale.Value
        End Get
        Set(value As Prescale)
            ' Replaces the whole Prescale value held by the wrapper.
            m_Prescale.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the maximum possible present-value.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MaxPresValue() As UInt32
        Get
            ' MaxPresValue and PresentValue are both UInt32, 0 to 4294967295, and this class
            ' does not compare the two.
            Return m_MaxPresValue.Value
        End Get
        Set(value As UInt32)
            ' Stores the maximum as given, with no check against the current PresentValue.
            m_MaxPresValue.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the value change time property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ValueChangeTime() As DateTime
        Get
            Return m_ValueChangeTime.Value
        End Get
        Set(value As DateTime)
            ' Stores the given DateTime as is; nothing in this class fills it in when
            ' PresentValue changes.
            m_ValueChangeTime.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the value before last change property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ValueBeforeChange() As UInt32
        Get
            Return m_ValueBeforeChange.Value
        End Get
        Set(value As UInt32)
            ' Stored as given; this class never copies PresentValue into it.
            m_ValueBeforeChange.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the value set property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ValueSet() As UInt32
        Get
            Return m_ValueSet.Value
        End Get
        Set(value As UInt32)
            ' Stored as given; writing ValueSet does not change PresentValue in this class.
            m_ValueSet.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the logging record
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LoggingRecord() As AccumulatorRecord
        Get
            Return m_LoggingRecord.Value
        End Get
        Set(value As AccumulatorRecord)
            ' Replaces the whole AccumulatorRecord held by the wrapper.
            m_LoggingRecord.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the logging object property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LoggingObject() As ObjectIdentifier
        Get
            Return m_LoggingObject.Value
        End Get
        Set(value As ObjectIdentifier)
            ' Stores the identifier only; this class does not look up or check the object it
            ' names.
            m_LoggingObject.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the pulse rate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PulseRate() As UInt32
        Get
            Return m_PulseRate.Value
        End Get
        Set(value As UInt32)
            ' A plain UInt32, 0 to 4294967295; no unit conversion happens here.
            m_PulseRate.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the high limit
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HighLimit() As UInt32
        Get
            ' HighLimit and LowLimit are separate wrappers; nothing in this class keeps
            ' LowLimit at or below HighLimit.
            Return m_HighLimit.Value
        End Get
        Set(value As UInt32)
            m_HighLimit.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the low limit
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LowLimit() As UInt32
        Get
            ' Read on its own, with no reference to HighLimit or LimitEnable.
            Return m_LowLimit.Value
        End Get
        Set(value As UInt32)
            m_LowLimit.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the limit monitoring interval
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LimitMonitoringInterval() As UInt32
        Get
            ' A plain UInt32; this class does not require HighLimit or LowLimit to be set
            ' before it.
            Return m_LimitMonitoringInterval.Value
        End Get
        Set(value As UInt32)
            m_LimitMonitoringInterval.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the notification class
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NotificationClass() As UInt32
        Get
            Return m_NotificationClass.Value
        End Get
        Set(value As UInt32)
            ' Stored as given; this class does not check that the number names an existing
            ' notification class.
            m_NotificationClass.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the time delay
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TimeDelay() As UInt32
        Get
            Return m_TimeDelay.Value
        End Get
        Set(value As UInt32)
            ' A plain UInt32; nothing in this class reads it to delay a transition.
            m_TimeDelay.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the limit enable property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LimitEnable() As BitString(Of LimitEnable)
        Get
            Return m_LimitEnable.Value
        End Get
        Set(value As BitString(Of LimitEnable))
            ' Replaces the whole LimitEnable bit string; the high and low limit flags travel
            ' together.
            m_LimitEnable.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the event enable property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EventEnable() As BitString(Of EventTransitionBits)
        Get
            Return m_EventEnable.Value
        End Get
        Set(value As BitString(Of EventTransitionBits))
            ' EventEnable and AckedTransitions have the same type but are separate wrappers
            ' created on their own lines, so this write leaves AckedTransitions as it was.
            m_EventEnable.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the AckedTransitions property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AckedTransitions() As BitString(Of EventTransitionBits)
        Get
            Return m_AckedTransitions.Value
        End Get
        Set(value As BitString(Of EventTransitionBits))
            ' Writes only m_AckedTransitions; EventEnable and EventState are not touched here.
            m_AckedTransitions.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the NotifyType property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NotifyType() As NotifyType
        Get
            Return m_NotifyType.Value
        End Get
        Set(value As NotifyType)
            m_NotifyType.Value = value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the EventDetectionEnable property
    ''' </summary>
    ''' <remarks></remarks>
    Public Property EventDetectionEnable() As Boolean
        Get
            Return m_EventDetectionEnable.Value
        End Get
        Set(value As Boolean)
            ' Writes only this flag; no other event property is changed in this class when it
            ' flips.
            m_EventDetectionEnable.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the EventTimeStamps property
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property EventTimeStamps() As ObjectPropertyCollection(Of TimeStamp)
        Get
            ' This is the only shortcut without a setter, so the collection held by
            ' m_EventTimeStamps cannot be replaced through it.
            Return m_EventTimeStamps.Value
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the ProfileName property
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ProfileName() As String
        Get
            Return m_ProfileName.Value
        End Get
        Set(value As String)
            ' Writes through the wrapper like the other shortcuts; the ReadOnce attribute sits
            ' on the field, not on this setter.
            m_ProfileName.Value = value
        End Set
    End Property

#End Region 'Shortcut properties

    ''' <summary>
    ''' Create a new instance of the Braretix.Network.Data.Bacnet.Accumulator class
    ''' </summary>
    ''' <param name="owner">The parent device</param>
    ''' <param name="identifier">The object identifier</param>
    ''' <remarks></remarks>
    Public Sub New(owner As IDevice, identifier As ObjectIdentifier)
        ' Only forwards owner and identifier to the base; no accumulator field is assigned
        ' here.
        MyBase.New(owner, identifier)
    End Sub


    ''' <summary>
    ''' Create a new instance of the Braretix.Network.Data.Bacnet.Accumulator class
    ''' </summary>
    ''' <param name="info">Serialization info</param>
    ''' <param name="context">Serialization context</param>
    ''' <remarks></remarks>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        ' Constructors are not inherited, so this type reaches the base serialization
        ' constructor only through this one. It passes info and context on unchanged and
        ' assigns no field itself.
        MyBase.New(info, context)
    End Sub


    ''' <summary>
    ''' Initialize framework properties
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeProperties()
        ' This override replaces the base method, so without this call the inherited
        ' properties would not be set up. It runs before any accumulator field is created.
        MyBase.InitializeProperties()
        ' This method is the only place in the class that assigns the wrapper fields, and
        ' every accessor reads them. Any accessor used before it runs finds its field still at
        ' its default. Each wrapper gets Me as its owner and a name string spelled exactly
        ' like its field. The compiler does not check that string, so a renamed field needs
        ' its string renamed too.
        m_PresentValue = New GenericBacnetProperty(Of UInt32)(Me, "m_PresentValue")
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        m_DeviceType = New GenericBacnetProperty(Of String)(Me, "m_DeviceType")
        ' Creates the wrapper only; no StatusFlags bit string is placed in it here.
        m_StatusFlags = New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
        m_EventState = New GenericBacnetProperty(Of EventState)(Me, "m_EventState")
        m_Reliability = New GenericBacnetProperty(Of Reliability)(Me, "m_Reliability")
        m_OutOfService = New GenericBacnetProperty(Of Boolean)(Me, "m_OutOfService")
        m_Scale = New GenericBacnetProperty(Of Scale)(Me, "m_Scale")
        m_Units = New GenericBacnetProperty(Of EngineeringUnits)(Me, "m_Units")
        m_Prescale = New GenericBacnetProperty(Of Prescale)(Me, "m_Prescale")
        m_MaxPresValue = New GenericBacnetProperty(Of UInt32)(Me, "m_MaxPresValue")
        m_ValueChangeTime = New GenericBacnetProperty(Of DateTime)(Me, "m_ValueChangeTime")
        m_ValueBeforeChange = New GenericBacnetProperty(Of UInt32)(Me, "m_ValueBeforeChange")
        m_ValueSet = New GenericBacnetProperty(Of UInt32)(Me, "m_ValueSet")
        ' Creates the wrapper only; no AccumulatorRecord is placed in it here.
        m_LoggingRecord = New GenericBacnetProperty(Of AccumulatorRecord)(Me, "m_LoggingRecord")
        m_LoggingObject = New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_LoggingObject")
        m_PulseRate = New GenericBacnetProperty(Of UInt32)(Me, "m_PulseRate")
        m_HighLimit = New GenericBacnetProperty(Of UInt32)(Me, "m_HighLimit")
        m_LowLimit = New GenericBacnetProperty(Of UInt32)(Me, "m_LowLimit")
        m_LimitMonitoringInterval = New GenericBacnetProperty(Of UInt32)(Me, "m_LimitMonitoringInterval")
        m_NotificationClass = New GenericBacnetProperty(Of UInt32)(Me, "m_NotificationClass")
        m_TimeDelay = New GenericBacnetProperty(Of UInt32)(Me, "m_TimeDelay")
        m_LimitEnable = New GenericBacnetProperty(Of BitString(Of LimitEnable))(Me, "m_LimitEnable")
        ' EventEnable and AckedTransitions each get their own wrapper, even though they share
        ' a type.
        m_EventEnable = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_EventEnable")
        m_AckedTransitions = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_AckedTransitions")
        m_NotifyType = New GenericBacnetProperty(Of NotifyType)(Me, "m_NotifyType")
        m_EventDetectionEnable = New GenericBacnetProperty(Of Boolean)(Me, "m_EventDetectionEnable")
        ' Only the wrapper is created here; this method puts no collection into it.
        m_EventTimeStamps = New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))(Me, "m_EventTimeStamps")
        ' Keep one line here for every attributed field above. A field left out of this list
        ' stays at its default, and both of its accessors see that.
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
    End Sub
End Class
