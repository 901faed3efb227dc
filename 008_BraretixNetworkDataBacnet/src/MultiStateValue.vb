' Models a multi-state value object as a set of property wrappers, one field per BACnet property.
' Each field carries attributes giving its tag number and marking it optional, writable, a
' sequence or read once. InitializeProperties creates every wrapper after calling the base
' version. Each public member then either hands out the wrapper itself (the ...Property members)
' or reads and writes the wrapper's Value. The constructors only forward to the base class, so the
' fields are assigned solely in the InitializeProperties override. Properties holding a collection
' have getters only.
Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet.Asn

''' <summary>
''' The Multistate Value object type is an extension of the Multi-state Input object. Instances of Multistate Value objects that are commandable contain a priority array to control the present value of the object. A higher priority write command always takes precedence over a lower priority command.
''' </summary>
<Serializable(), AsnSequence(), DefaultProperty("PresentValue")>
Public Class MultiStateValue
    Inherits Braretix.Network.Data.Bacnet.StandardBacnetObject

#Region "Property Fields"

    ''' <summary>
    ''' The tag number is the BACnet property identifier for present-value (85), and every field
    ''' below uses its own identifier the same way. Present value and Description are the only
    ''' fields here marked ReadOnlyProperty(False). Present value is also the DefaultProperty named
    ''' on the class, and unlike most fields it has no AsnOptional mark.
    ''' </summary>
    <AsnTagNumber(85), PropertyIdentifier(PropertyIdentifier.PresentValue), ReadOnlyProperty(False)> Private m_PresentValue As GenericBacnetProperty(Of UInt32)
    <AsnTagNumber(28), AsnOptional(), PropertyIdentifier(PropertyIdentifier.Description), ReadOnlyProperty(False)> Private m_Description As GenericBacnetProperty(Of String)
    <AsnTagNumber(111), PropertyIdentifier(PropertyIdentifier.StatusFlags)> Private m_StatusFlags As GenericBacnetProperty(Of BitString(Of StatusFlags))
    <AsnTagNumber(36), PropertyIdentifier(PropertyIdentifier.EventState)> Private m_EventState As GenericBacnetProperty(Of EventState)
    <AsnOptional(), AsnTagNumber(103), PropertyIdentifier(PropertyIdentifier.Reliability)> Private m_Reliability As GenericBacnetProperty(Of Reliability)
    <AsnTagNumber(81), PropertyIdentifier(PropertyIdentifier.OutOfService)> Private m_OutOfService As GenericBacnetProperty(Of Boolean)
    <AsnTagNumber(74), PropertyIdentifier(PropertyIdentifier.NumberOfStates)> Private m_NumberOfStates As GenericBacnetProperty(Of UInt32)
    ''' <summary>
    ''' StateText, AlarmValues, FaultValues and EventTimeStamps each wrap a collection and carry
    ''' AsnSequenceOf, so each holds a list of entries rather than one value. All four are marked
    ''' optional.
    ''' </summary>
    <AsnOptional(), AsnSequenceOf(), AsnTagNumber(110), PropertyIdentifier(PropertyIdentifier.StateText)> Private m_StateText As GenericBacnetProperty(Of ObjectPropertyCollection(Of String))
    ''' <summary>
    ''' The priority array is stored whole in one wrapper and is optional, like RelinquishDefault
    ''' below. No code in this class reads its slots to work out PresentValue.
    ''' </summary>
    <AsnOptional(), AsnTagNumber(87), PropertyIdentifier(PropertyIdentifier.PriorityArray)> Private m_PriorityArray As GenericBacnetProperty(Of PriorityArray)
    <AsnOptional(), AsnTagNumber(104), PropertyIdentifier(PropertyIdentifier.RelinquishDefault)> Private m_RelinquishDefault As GenericBacnetProperty(Of UInt32)
    <AsnOptional(), AsnTagNumber(113), PropertyIdentifier(PropertyIdentifier.TimeDelay)> Private m_TimeDelay As GenericBacnetProperty(Of UInt32)
    <AsnOptional(), AsnTagNumber(17), PropertyIdentifier(PropertyIdentifier.NotificationClass)> Private m_NotificationClass As GenericBacnetProperty(Of UInt32)
    <AsnOptional(), AsnSequenceOf(), AsnTagNumber(7), PropertyIdentifier(PropertyIdentifier.AlarmValues)> Private m_AlarmValues As GenericBacnetProperty(Of ObjectPropertyCollection(Of UInt32))
    <AsnOptional(), AsnSequenceOf(), AsnTagNumber(39), PropertyIdentifier(PropertyIdentifier.FaultValues)> Private m_FaultValues As GenericBacnetProperty(Of ObjectPropertyCollection(Of UInt32))
    <AsnOptional(), AsnTagNumber(35), PropertyIdentifier(PropertyIdentifier.EventEnable)> Private m_EventEnable As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
    ''' <summary>
    ''' Tag 0 is the BACnet identifier for acked-transitions, so a zero tag number here is a real
    ''' identifier and not an unset one.
    ''' </summary>
    <AsnOptional(), AsnTagNumber(0), PropertyIdentifier(PropertyIdentifier.AckedTransitions)> Private m_AckedTransitions As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
    <AsnOptional(), AsnTagNumber(72), PropertyIdentifier(PropertyIdentifier.NotifyType)> Private m_NotifyType As GenericBacnetProperty(Of NotifyType)
    <AsnOptional(), AsnTagNumber(353), PropertyIdentifier(PropertyIdentifier.EventDetectionEnable)> Private m_EventDetectionEnable As GenericBacnetProperty(Of Boolean)
    <AsnOptional(), AsnSequenceOf(), AsnTagNumber(130), PropertyIdentifier(PropertyIdentifier.EventTimeStamps)> Private m_EventTimeStamps As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))
    ''' <summary>
    ''' ProfileName is the only field in this class marked ReadOnce, alongside its optional mark and
    ''' tag 168.
    ''' </summary>
    <AsnOptional(), AsnTagNumber(168), ReadOnce(), PropertyIdentifier(PropertyIdentifier.ProfileName)> Private m_ProfileName As GenericBacnetProperty(Of String)

#End Region

#Region "Properties"
    ''' <summary>
    ''' Each ...Property getter returns the wrapper instance that InitializeProperties assigned, not
    ''' its value, so callers get the property object itself.
    ''' </summary>
    Public ReadOnly Property PresentValueProperty As GenericBacnetProperty(Of UInt32)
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
    Public ReadOnly Property NumberOfStatesProperty As GenericBacnetProperty(Of UInt32)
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
    Public ReadOnly Property RelinquishDefaultProperty As GenericBacnetProperty(Of UInt32)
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
    Public ReadOnly Property AlarmValuesProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of UInt32))
        Get
            Return m_AlarmValues
        End Get
    End Property
    Public ReadOnly Property FaultValuesProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of UInt32))
        Get
            Return m_FaultValues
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
    ''' Always returns True, declaring through this override of the base member that this object
    ''' type supports change-of-value notifications.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsCovNotifications As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' The plain-typed accessors only read and write the wrapper's Value, so any checking lies with
    ''' GenericBacnetProperty. This class adds no range check of its own: for example, PresentValue
    ''' 7 with NumberOfStates 3 is not rejected here.
    ''' </summary>
    Public Property PresentValue As UInt32
        Get
            Return m_PresentValue.Value
        End Get
        Set(value As UInt32)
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

    Public Property NumberOfStates As UInt32
        Get
            Return m_NumberOfStates.Value
        End Get
        Set(value As UInt32)
            m_NumberOfStates.Value = value
        End Set
    End Property

    ''' <summary>
    ''' This property is get-only, so callers change the entries of the returned collection rather
    ''' than replacing it. AlarmValues, FaultValues and EventTimeStamps follow the same pattern.
    ''' </summary>
    Public ReadOnly Property StateText As ObjectPropertyCollection(Of String)
        Get
            Return m_StateText.Value
        End Get
    End Property

    ''' <summary>
    ''' Unlike the collection properties, the priority array can be replaced as a whole through this
    ''' setter.
    ''' </summary>
    Public Property PriorityArray As PriorityArray
        Get
            Return m_PriorityArray.Value
        End Get
        Set(value As PriorityArray)
            m_PriorityArray.Value = value
        End Set
    End Property

    Public Property RelinquishDefault As UInt32
        Get
            Return m_RelinquishDefault.Value
        End Get
        Set(value As UInt32)
            m_RelinquishDefault.Value = value
        End Set
    End Property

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

    Public ReadOnly Property AlarmValues As ObjectPropertyCollection(Of UInt32)
        Get
            Return m_AlarmValues.Value
        End Get
    End Property

    Public ReadOnly Property FaultValues As ObjectPropertyCollection(Of UInt32)
        Get
            Return m_FaultValues.Value
        End Get
    End Property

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

    ''' <summary>
    ''' Passes the owning device and identifier to the base class and sets no field itself. The
    ''' wrappers come from InitializeProperties.
    ''' </summary>
    Public Sub New(owner As IDevice, identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)
    End Sub

    ''' <summary>
    ''' Deserialization constructor in the standard ISerializable shape. Restoring state is left
    ''' entirely to the base class.
    ''' </summary>
    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Calls the base version first so inherited properties exist, then creates one wrapper per
    ''' field. Each wrapper receives this object as owner and a name string.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()
        ' Each name string equals the field's own name, so renaming a field means changing its
        ' string to match.
        m_PresentValue = New GenericBacnetProperty(Of UInt32)(Me, "m_PresentValue")
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        m_StatusFlags = New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
        m_EventState = New GenericBacnetProperty(Of EventState)(Me, "m_EventState")
        m_Reliability = New GenericBacnetProperty(Of Reliability)(Me, "m_Reliability")
        m_OutOfService = New GenericBacnetProperty(Of Boolean)(Me, "m_OutOfService")
        m_NumberOfStates = New GenericBacnetProperty(Of UInt32)(Me, "m_NumberOfStates")
        m_StateText = New GenericBacnetProperty(Of ObjectPropertyCollection(Of String))(Me, "m_StateText")
        m_PriorityArray = New GenericBacnetProperty(Of PriorityArray)(Me, "m_PriorityArray")
        m_RelinquishDefault = New GenericBacnetProperty(Of UInt32)(Me, "m_RelinquishDefault")
        m_TimeDelay = New GenericBacnetProperty(Of UInt32)(Me, "m_TimeDelay")
        m_NotificationClass = New GenericBacnetProperty(Of UInt32)(Me, "m_NotificationClass")
        m_AlarmValues = New GenericBacnetProperty(Of ObjectPropertyCollection(Of UInt32))(Me, "m_AlarmValues")
        m_FaultValues = New GenericBacnetProperty(Of ObjectPropertyCollection(Of UInt32))(Me, "m_FaultValues")
        m_EventEnable = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_EventEnable")
        m_AckedTransitions = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_AckedTransitions")
        m_NotifyType = New GenericBacnetProperty(Of NotifyType)(Me, "m_NotifyType")
        m_EventDetectionEnable = New GenericBacnetProperty(Of Boolean)(Me, "m_EventDetectionEnable")
        m_EventTimeStamps = New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))(Me, "m_EventTimeStamps")
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
    End Sub

End Class
