Imports Braretix.Network.Data.Bacnet.Asn
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
''' <summary>
''' An object containing a binary value.
''' </summary>
<Serializable(), AsnSequence, DefaultProperty("PresentValue") > _
Public Class BinaryValue
    Inherits StandardBacnetObject

#Region "Fields"

#Region "Writable Properties"

    ''' <summary>
    ''' The Present Value property shall indicate the current output value of the object.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.PresentValue), PropertyIdentifier(PropertyIdentifier.PresentValue), ReadOnlyProperty(false) > _
    Private m_PresentValue As GenericBacnetProperty(Of BinaryPV)

    ''' <summary>
    ''' A description of the object.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.Description), PropertyIdentifier(PropertyIdentifier.Description), ReadOnlyProperty(False), AsnOptional> _
    Private m_Description As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' The status flags of the object.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.StatusFlags), PropertyIdentifier(PropertyIdentifier.StatusFlags)> _
    Private m_StatusFlags As GenericBacnetProperty(Of BitString(Of StatusFlags))

    ''' <summary>
    ''' The event state of the object.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.EventState), PropertyIdentifier(PropertyIdentifier.EventState)> _
    Private m_EventState As GenericBacnetProperty(Of EventState)

    ''' <summary>
    ''' The reliability of the present value.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.Reliability), PropertyIdentifier(PropertyIdentifier.Reliability), AsnOptional> _
    Private m_Reliability As GenericBacnetProperty(Of Reliability)

    ''' <summary>
    ''' Indicates whether the object is out of service.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.OutOfService), PropertyIdentifier(PropertyIdentifier.OutOfService)> _
    Private m_OutOfService As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' This property, of type CharacterString, indicates the physical status or 
    ''' hardware switch position of the device or process used as a manual control 
    ''' for the value each time the object becomes inactive.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.InactiveText), PropertyIdentifier(PropertyIdentifier.InactiveText), AsnOptional> _
    Private m_InactiveText As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' Active Text property, of type CharacterString, indicates the physical status 
    ''' or hardware switch position of the device or process used as a manual 
    ''' control for the value each time the object becomes active.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.ActiveText), PropertyIdentifier(PropertyIdentifier.ActiveText), AsnOptional> _
    Private m_ActiveText As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' The time of the last change of state.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.ChangeOfStateTime), PropertyIdentifier(PropertyIdentifier.ChangeOfStateTime), AsnOptional> _
    Private m_ChangeOfStateTime As GenericBacnetProperty(Of DateTime)

    ''' <summary>
    ''' The number of changes of state.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.ChangeOfStateCount), PropertyIdentifier(PropertyIdentifier.ChangeOfStateCount), AsnOptional> _
    Private m_ChangeOfStateCount As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' The time the change of state count was last reset.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.TimeOfStateCountReset), PropertyIdentifier(PropertyIdentifier.TimeOfStateCountReset), AsnOptional> _
    Private m_TimeOfStateCountReset As GenericBacnetProperty(Of DateTime)

    ''' <summary>
    ''' The accumulated active time in seconds.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.ElapsedActiveTime), PropertyIdentifier(PropertyIdentifier.ElapsedActiveTime), AsnOptional> _
    Private m_ElapsedActiveTime As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' The time the elapsed active time was last reset.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.TimeOfActiveTimeReset), PropertyIdentifier(PropertyIdentifier.TimeOfActiveTimeReset), AsnOptional> _
    Private m_TimeOfActiveTimeReset As GenericBacnetProperty(Of DateTime)

    ''' <summary>
    ''' This property, of type Unsigned, represents the minimum period of time in 
    ''' seconds that the binary output shall remain in the OFF state before a transition 
    ''' to the ON state is performed.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.MinimumOffTime), PropertyIdentifier(PropertyIdentifier.MinimumOffTime), AsnOptional> _
    Private m_MinimumOffTime As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' This property, of type Unsigned, represents the minimum period of time in 
    ''' seconds that the binary output shall remain in the ON state before a transition 
    ''' to the OFF state is performed.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.MinimumOnTime), PropertyIdentifier(PropertyIdentifier.MinimumOnTime), AsnOptional> _
    Private m_MinimumOnTime As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' The PriorityArray property is a read-only listing of the current status of 
    ''' the command priority arrangement 
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.PriorityArray), PropertyIdentifier(PropertyIdentifier.PriorityArray), AsnOptional> _
    Private m_PriorityArray As GenericBacnetProperty(Of PriorityArray)

    ''' <summary>
    ''' The relinquish-default property, REQUIRED if the Commandable property is 
    ''' present, shall indicate the default output value.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.RelinquishDefault), PropertyIdentifier(PropertyIdentifier.RelinquishDefault), AsnOptional> _
    Private m_RelinquishDefault As GenericBacnetProperty(Of BinaryPV)

    ''' <summary>
    ''' The TimeDelay property is of type Unsigned and contains the time in seconds 
    ''' that shall elapse before the EventState property can transition from the 
    ''' NORMAL state to the OFFNORMAL state.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.TimeDelay), PropertyIdentifier(PropertyIdentifier.TimeDelay), AsnOptional> _
    Private m_TimeDelay As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' The Notification-Class property shall specify the Notification Class to be 
    ''' used when handling and generating event notifications for this object.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.NotificationClass), PropertyIdentifier(PropertyIdentifier.NotificationClass), AsnOptional> _
    Private m_NotificationClass As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' The AlarmValue property, REQUIRED if intrinsic reporting is supported, shall 
    ''' represent the value the Present_Value property must attain before a TO-OFFNORMAL 
    ''' event occurs.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.AlarmValue), PropertyIdentifier(PropertyIdentifier.AlarmValue), AsnOptional> _
    Private m_AlarmValue As GenericBacnetProperty(Of BinaryPV)

    ''' <summary>
    ''' The EventEnable property, if present, is of type BACnetEventTransitionBits 
    ''' and conveys three flags that shall control whether or not TO-OFFNORMAL, 
    ''' TO-FAULT, and TO-NORMAL event notifications are generated.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.EventEnable), PropertyIdentifier(PropertyIdentifier.EventEnable), AsnOptional> _
    Private m_EventEnable As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

    ''' <summary>
    ''' The AckedTransitions property, REQUIRED if intrinsic reporting is supported, 
    ''' shall contain one bit with the value TRUE or FALSE for each of the three 
    ''' possible transitions (TO-OFFNORMAL, TO-FAULT, TO-NORMAL). The meaning of 
    ''' TRUE shall be that the transition has occurred and has been acknowledged; 
    ''' FALSE shall indicate that the transition has occurred but has not yet been 
    ''' acknowledged.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.AckedTransitions), PropertyIdentifier(PropertyIdentifier.AckedTransitions), AsnOptional> _
    Private m_AckedTransitions As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

    ''' <summary>
    ''' The NotifyType property shall specify whether this object generates ALARM or 
    ''' EVENT notifications when an event transition occurs. The values of the 
    ''' NotifyType property shall be limited to ALARM or EVENT.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.NotifyType), PropertyIdentifier(PropertyIdentifier.NotifyType), AsnOptional> _
    Private m_NotifyType As GenericBacnetProperty(Of NotifyType)

    ''' <summary>
    ''' If present and TRUE, then this property shall indicate that the generation of 
    ''' event notifications by this object is enabled. If this property is present 
    ''' and FALSE, then the generation of event notifications by this object shall 
    ''' be disabled. If this property is absent, then the generation of event 
    ''' notifications shall be enabled by default.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.EventDetectionEnable), PropertyIdentifier(PropertyIdentifier.EventDetectionEnable), AsnOptional> _
    Private m_EventDetectionEnable As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' The EventTimeStamps property is an array of three Time values that store the 
    ''' local times of the most recent TO-OFFNORMAL, TO-FAULT, and TO-NORMAL 
    ''' transitions, respectively, as recorded by the notification sending process. 
    ''' This array of three values shall be treated as a unit. A Time shall be 
    ''' updated each time that its corresponding transition sends an event 
    ''' notification.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.EventTimeStamps), PropertyIdentifier(PropertyIdentifier.EventTimeStamps), AsnOptional, AsnSequenceOf> _
    Private m_EventTimeStamps As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))

    ''' <summary>
    ''' The profile name of the object.
    ''' </summary>
    <AsnTagNumber(PropertyIdentifier.ProfileName), ReadOnce, PropertyIdentifier(PropertyIdentifier.ProfileName), AsnOptional> _
    Private m_ProfileName As GenericBacnetProperty(Of String)

#End Region

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates the object for the given owning device and identifier. Both values are passed
    ''' straight to the base class; this class does no checking of its own on either argument.
    ''' </summary>
    Public Sub New(owner As IDevice, identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)
    End Sub

    ''' <summary>
    ''' Deserialization constructor with the signature the .NET formatters look for. It is
    ''' Protected so ordinary code cannot call it. Keep its parameter list exactly as it is, or
    ''' objects written to a stream cannot be read back into this type.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns the wrapper itself, not its value, for code that needs the property object
    ''' rather than only the current reading. Every member ending in Property below works the
    ''' same way. Each returns Nothing until InitializeProperties has run, because that is the
    ''' only place in this class where the fields are assigned.
    ''' </summary>
    Public ReadOnly Property PresentValueProperty As GenericBacnetProperty(Of BinaryPV)
        Get
            Return m_PresentValue
        End Get
    End Property
    Public ReadOnly Property DescriptionProperty As GenericBacnetProperty(Of String)
        Get
            Return m_Description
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
    Public ReadOnly Property InactiveTextProperty As GenericBacnetProperty(Of String)
        Get
            Return m_InactiveText
        End Get
    End Property
    Public ReadOnly Property ActiveTextProperty As GenericBacnetProperty(Of String)
        Get
            Return m_ActiveText
        End Get
    End Property
    Public ReadOnly Property ChangeOfStateTimeProperty As GenericBacnetProperty(Of DateTime)
        Get
            Return m_ChangeOfStateTime
        End Get
    End Property
    Public ReadOnly Property ChangeOfStateCountProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_ChangeOfStateCount
        End Get
    End Property
    Public ReadOnly Property TimeOfStateCountResetProperty As GenericBacnetProperty(Of DateTime)
        Get
            Return m_TimeOfStateCountReset
        End Get
    End Property
    Public ReadOnly Property ElapsedActiveTimeProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_ElapsedActiveTime
        End Get
    End Property
    Public ReadOnly Property TimeOfActiveTimeResetProperty As GenericBacnetProperty(Of DateTime)
        Get
            Return m_TimeOfActiveTimeReset
        End Get
    End Property
    Public ReadOnly Property MinimumOffTimeProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_MinimumOffTime
        End Get
    End Property
    Public ReadOnly Property MinimumOnTimeProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_MinimumOnTime
        End Get
    End Property
    Public ReadOnly Property PriorityArrayProperty As GenericBacnetProperty(Of PriorityArray)
        Get
            Return m_PriorityArray
        End Get
    End Property
    Public ReadOnly Property RelinquishDefaultProperty As GenericBacnetProperty(Of BinaryPV)
        Get
            Return m_RelinquishDefault
        End Get
    End Property
    Public ReadOnly Property TimeDelayProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_TimeDelay
        End Get
    End Property
    Public ReadOnly Property NotificationClassProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_NotificationClass
        End Get
    End Property
    Public ReadOnly Property AlarmValueProperty As GenericBacnetProperty(Of BinaryPV)
        Get
            Return m_AlarmValue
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

    ''' <summary>
    ''' Always True. This object type advertises change-of-value support whatever optional
    ''' properties are present and whatever value they hold.
    ''' </summary>
    Public ReadOnly Overrides Property SupportsCovNotifications As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Typed shortcut over the wrapper's Value. It dereferences the field directly, so it
    ''' throws a NullReferenceException if used before InitializeProperties has assigned the
    ''' field. The other plain properties below follow the same pattern. The class-level
    ''' DefaultProperty attribute names this property by string, so renaming it means updating
    ''' that attribute too.
    ''' </summary>
    Public Property PresentValue As BinaryPV
        Get
            Return m_PresentValue.Value
        End Get
        Set(value As BinaryPV)
            m_PresentValue.Value = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return m_Description.Value
        End Get
        Set(value As String)
            m_Description.Value = value
        End Set
    End Property
    Public Property StatusFlags As BitString(Of StatusFlags)
        Get
            Return m_StatusFlags.Value
        End Get
        Set(value As BitString(Of StatusFlags))
            m_StatusFlags.Value = value
        End Set
    End Property
    Public Property EventState As EventState
        Get
            Return m_EventState.Value
        End Get
        Set(value As EventState)
            m_EventState.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Reliability is marked optional on the wire. This accessor only forwards to the wrapper
    ''' and does not itself tell an absent property apart from a present one.
    ''' </summary>
    Public Property Reliability As Reliability
        Get
            Return m_Reliability.Value
        End Get
        Set(value As Reliability)
            m_Reliability.Value = value
        End Set
    End Property
    Public Property OutOfService As Boolean
        Get
            Return m_OutOfService.Value
        End Get
        Set(value As Boolean)
            m_OutOfService.Value = value
        End Set
    End Property
    ''' <summary>
    ''' InactiveText and ActiveText label the two states for display. Nothing in this class ties
    ''' them to PresentValue, and setting either leaves the present value unchanged.
    ''' </summary>
    Public Property InactiveText As String
        Get
            Return m_InactiveText.Value
        End Get
        Set(value As String)
            m_InactiveText.Value = value
        End Set
    End Property
    Public Property ActiveText As String
        Get
            Return m_ActiveText.Value
        End Get
        Set(value As String)
            m_ActiveText.Value = value
        End Set
    End Property
    ''' <summary>
    ''' ChangeOfStateTime, ChangeOfStateCount and the two reset times are stored independently
    ''' of each other. Nothing in this class updates them when PresentValue changes, so whoever
    ''' writes the state must keep them consistent.
    ''' </summary>
    Public Property ChangeOfStateTime As DateTime
        Get
            Return m_ChangeOfStateTime.Value
        End Get
        Set(value As DateTime)
            m_ChangeOfStateTime.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 32-bit count, so its range is 0 to 4294967295.
    ''' </summary>
    Public Property ChangeOfStateCount As UInt32
        Get
            Return m_ChangeOfStateCount.Value
        End Get
        Set(value As UInt32)
            m_ChangeOfStateCount.Value = value
        End Set
    End Property
    Public Property TimeOfStateCountReset As DateTime
        Get
            Return m_TimeOfStateCountReset.Value
        End Get
        Set(value As DateTime)
            m_TimeOfStateCountReset.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Accumulated active time in seconds as an unsigned 32-bit value. For example, 90000 means
    ''' 25 hours. The largest value, 4294967295, is about 136 years.
    ''' </summary>
    Public Property ElapsedActiveTime As UInt32
        Get
            Return m_ElapsedActiveTime.Value
        End Get
        Set(value As UInt32)
            m_ElapsedActiveTime.Value = value
        End Set
    End Property
    Public Property TimeOfActiveTimeReset As DateTime
        Get
            Return m_TimeOfActiveTimeReset.Value
        End Get
        Set(value As DateTime)
            m_TimeOfActiveTimeReset.Value = value
        End Set
    End Property
    ''' <summary>
    ''' The value is in seconds: 300 holds the output off for at least five minutes before it
    ''' may switch on.
    ''' </summary>
    Public Property MinimumOffTime As UInt32
        Get
            Return m_MinimumOffTime.Value
        End Get
        Set(value As UInt32)
            m_MinimumOffTime.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Same unit as MinimumOffTime: 60 keeps the output on for at least one minute before it
    ''' may switch off.
    ''' </summary>
    Public Property MinimumOnTime As UInt32
        Get
            Return m_MinimumOnTime.Value
        End Get
        Set(value As UInt32)
            m_MinimumOnTime.Value = value
        End Set
    End Property
    ''' <summary>
    ''' The setter replaces the whole PriorityArray object as a unit rather than changing
    ''' individual slots.
    ''' </summary>
    Public Property PriorityArray As PriorityArray
        Get
            Return m_PriorityArray.Value
        End Get
        Set(value As PriorityArray)
            m_PriorityArray.Value = value
        End Set
    End Property
    ''' <summary>
    ''' RelinquishDefault, PresentValue and AlarmValue all use the BinaryPV type, so their
    ''' values can be compared directly.
    ''' </summary>
    Public Property RelinquishDefault As BinaryPV
        Get
            Return m_RelinquishDefault.Value
        End Get
        Set(value As BinaryPV)
            m_RelinquishDefault.Value = value
        End Set
    End Property
    ''' <summary>
    ''' The value is in seconds. With 30, the off-normal condition must last 30 seconds before
    ''' EventState may move from NORMAL to OFFNORMAL.
    ''' </summary>
    Public Property TimeDelay As UInt32
        Get
            Return m_TimeDelay.Value
        End Get
        Set(value As UInt32)
            m_TimeDelay.Value = value
        End Set
    End Property
    Public Property NotificationClass As UInt32
        Get
            Return m_NotificationClass.Value
        End Get
        Set(value As UInt32)
            m_NotificationClass.Value = value
        End Set
    End Property
    ''' <summary>
    ''' This class raises nothing when PresentValue reaches AlarmValue. Both setters only store
    ''' into their own wrappers.
    ''' </summary>
    Public Property AlarmValue As BinaryPV
        Get
            Return m_AlarmValue.Value
        End Get
        Set(value As BinaryPV)
            m_AlarmValue.Value = value
        End Set
    End Property
    ''' <summary>
    ''' EventEnable and AckedTransitions share the same bit-string type, one bit per transition.
    ''' The setter replaces the whole bit string, not a single bit.
    ''' </summary>
    Public Property EventEnable As BitString(Of EventTransitionBits)
        Get
            Return m_EventEnable.Value
        End Get
        Set(value As BitString(Of EventTransitionBits))
            m_EventEnable.Value = value
        End Set
    End Property
    Public Property AckedTransitions As BitString(Of EventTransitionBits)
        Get
            Return m_AckedTransitions.Value
        End Get
        Set(value As BitString(Of EventTransitionBits))
            m_AckedTransitions.Value = value
        End Set
    End Property
    Public Property NotifyType As NotifyType
        Get
            Return m_NotifyType.Value
        End Get
        Set(value As NotifyType)
            m_NotifyType.Value = value
        End Set
    End Property
    Public Property EventDetectionEnable As Boolean
        Get
            Return m_EventDetectionEnable.Value
        End Get
        Set(value As Boolean)
            m_EventDetectionEnable.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Read-only, with no setter. Callers change the time stamps by editing the returned
    ''' collection in place, not by assigning a new one.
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
        Set(value As String)
            m_ProfileName.Value = value
        End Set
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' Builds one wrapper per field. It overrides the base hook and calls the base version
    ''' first, so the base class's own initialisation runs before this class adds its fields.
    ''' Every accessor in this class depends on these assignments having happened.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' Each wrapper gets this object as its owner and a name string identical to its field
        ' name. When renaming a field, rename the string with it so the two stay the same.
        m_PresentValue = New GenericBacnetProperty(Of BinaryPV)(Me, "m_PresentValue")
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        m_StatusFlags = New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
        m_EventState = New GenericBacnetProperty(Of EventState)(Me, "m_EventState")
        m_Reliability = New GenericBacnetProperty(Of Reliability)(Me, "m_Reliability")
        m_OutOfService = New GenericBacnetProperty(Of Boolean)(Me, "m_OutOfService")
        m_InactiveText = New GenericBacnetProperty(Of String)(Me, "m_InactiveText")
        m_ActiveText = New GenericBacnetProperty(Of String)(Me, "m_ActiveText")
        m_ChangeOfStateTime = New GenericBacnetProperty(Of DateTime)(Me, "m_ChangeOfStateTime")
        m_ChangeOfStateCount = New GenericBacnetProperty(Of UInt32)(Me, "m_ChangeOfStateCount")
        m_TimeOfStateCountReset = New GenericBacnetProperty(Of DateTime)(Me, "m_TimeOfStateCountReset")
        m_ElapsedActiveTime = New GenericBacnetProperty(Of UInt32)(Me, "m_ElapsedActiveTime")
        m_TimeOfActiveTimeReset = New GenericBacnetProperty(Of DateTime)(Me, "m_TimeOfActiveTimeReset")
        m_MinimumOffTime = New GenericBacnetProperty(Of UInt32)(Me, "m_MinimumOffTime")
        m_MinimumOnTime = New GenericBacnetProperty(Of UInt32)(Me, "m_MinimumOnTime")
        ' Each line creates a fresh, separate wrapper. No two fields share an instance, even
        ' where value types match, as with the three BinaryPV fields.
        m_PriorityArray = New GenericBacnetProperty(Of PriorityArray)(Me, "m_PriorityArray")
        m_RelinquishDefault = New GenericBacnetProperty(Of BinaryPV)(Me, "m_RelinquishDefault")
        m_TimeDelay = New GenericBacnetProperty(Of UInt32)(Me, "m_TimeDelay")
        m_NotificationClass = New GenericBacnetProperty(Of UInt32)(Me, "m_NotificationClass")
        m_AlarmValue = New GenericBacnetProperty(Of BinaryPV)(Me, "m_AlarmValue")
        m_EventEnable = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_EventEnable")
        m_AckedTransitions = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_AckedTransitions")
        m_NotifyType = New GenericBacnetProperty(Of NotifyType)(Me, "m_NotifyType")
        m_EventDetectionEnable = New GenericBacnetProperty(Of Boolean)(me, "m_EventDetectionEnable")
        m_EventTimeStamps = New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))(Me, "m_EventTimeStamps")
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
    End Sub


#End Region
    
End Class
