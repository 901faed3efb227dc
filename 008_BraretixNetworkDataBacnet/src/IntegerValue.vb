Imports System.Runtime.Serialization
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Units

''' <summary>
''' Defines an Integer Value object.
''' </summary>
<Asn.AsnSequence>
<Serializable()>
<System.ComponentModel.DefaultProperty("PresentValue")>
Public Class IntegerValue
    Inherits StandardBacnetObject
    Implements IUnitsHolder

    ''' <summary>
    ''' Each field below is one protocol property of the object. AsnTagNumber is the tag it is
    ''' encoded under, and PropertyIdentifier is the property it is read or written as on the
    ''' device. Fields without AsnOptional (present value, status flags, event state, out of
    ''' service and units) are the ones an encoded sequence always carries. PresentValue is a
    ''' signed 32-bit Integer, so it spans -2,147,483,648 to 2,147,483,647.
    ''' </summary>
    <Asn.AsnTagNumber(85)>
    <PropertyIdentifier([PropertyIdentifier].PresentValue)>
    <ReadOnlyProperty(False)>
    Dim m_PresentValue As GenericBacnetPropertyWithUnits(Of Integer)
    <Asn.AsnTagNumber(28)>
    <Asn.AsnOptional()>
    <PropertyIdentifier([PropertyIdentifier].Description)>
    <ReadOnlyProperty(False)>
    Dim m_Description As GenericBacnetProperty(Of String)
    ''' <summary>
    ''' ReadOnlyProperty(True) marks the property read-only on the protocol side only. The
    ''' public StatusFlags setter below still assigns it locally, and the same holds for
    ''' EventState and Reliability.
    ''' </summary>
    <Asn.AsnTagNumber(111)>
    <PropertyIdentifier([PropertyIdentifier].StatusFlags)>
    <ReadOnlyProperty(True)>
    Dim m_StatusFlags As GenericBacnetProperty(Of BitString(Of StatusFlags))
    <Asn.AsnTagNumber(36)>
    <PropertyIdentifier([PropertyIdentifier].EventState)>
    <ReadOnlyProperty(True)>
    Dim m_EventState As GenericBacnetProperty(Of EventState)
    <Asn.AsnTagNumber(103)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].Reliability)>
    <ReadOnlyProperty(True)>
    Dim m_Reliability As GenericBacnetProperty(Of Reliability)
    <Asn.AsnTagNumber(81)>
    <PropertyIdentifier([PropertyIdentifier].OutOfService)>
    Dim m_OutOfService As GenericBacnetProperty(Of Boolean)
    <Asn.AsnTagNumber(117)>
    <PropertyIdentifier([PropertyIdentifier].Units)>
    <ReadOnlyProperty(False)>
    Dim m_Units As GenericBacnetProperty(Of EngineeringUnits)
    <Asn.AsnTagNumber(87)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].PriorityArray)>
    Dim m_PriorityArray As GenericBacnetProperty(Of PriorityArray)
    <Asn.AsnTagNumber(104)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].RelinquishDefault)>
    Dim m_RelinquishDefault As GenericBacnetProperty(Of Integer)
    ''' <summary>
    ''' COV increment, time delay, notification class and deadband are UInt32, so they cannot
    ''' hold negative values. The limits and relinquish default are signed Integer, like the
    ''' present value.
    ''' </summary>
    <Asn.AsnTagNumber(22)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].CovIncrement)>
    Dim m_CovIncrement As GenericBacnetProperty(Of UInt32)
    <Asn.AsnTagNumber(113)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].TimeDelay)>
    Dim m_TimeDelay As GenericBacnetProperty(Of UInt32)
    <Asn.AsnTagNumber(17)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].NotificationClass)>
    Dim m_NotificationClass As GenericBacnetProperty(Of UInt32)
    <Asn.AsnTagNumber(45)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].HighLimit)>
    Dim m_HighLimit As GenericBacnetProperty(Of Integer)
    <Asn.AsnTagNumber(59)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].LowLimit)>
    Dim m_LowLimit As GenericBacnetProperty(Of Integer)
    <Asn.AsnTagNumber(25)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].Deadband)>
    Dim m_Deadband As GenericBacnetProperty(Of UInt32)
    <Asn.AsnTagNumber(52)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].LimitEnable)>
    Dim m_LimitEnable As GenericBacnetProperty(Of BitString(Of Braretix.Network.Data.Bacnet.LimitEnable))
    <Asn.AsnTagNumber(35)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].EventEnable)>
    Dim m_EventEnable As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
    <Asn.AsnTagNumber(0)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].AckedTransitions)>
    Dim m_AckedTransitions As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
    <Asn.AsnTagNumber(72)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].NotifyType)>
    Dim m_NotifyType As GenericBacnetProperty(Of NotifyType)
    <Asn.AsnTagNumber(353)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].EventDetectionEnable)>
    Dim m_EventDetectionEnable As GenericBacnetProperty(Of Boolean)
    ''' <summary>
    ''' AsnSequenceOf marks this value as a list of TimeStamp entries rather than a single
    ''' value. It is the only field here so marked.
    ''' </summary>
    <Asn.AsnTagNumber(130)>
    <Asn.AsnSequenceOf>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].EventTimeStamps)>
    Dim m_EventTimeStamps As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))
    ''' <summary>
    ''' ReadOnce is applied to this field alone.
    ''' </summary>
    <Asn.AsnTagNumber(168)>
    <Asn.AsnOptional>
    <PropertyIdentifier([PropertyIdentifier].ProfileName)>
    <ReadOnce>
    Dim m_ProfileName As GenericBacnetProperty(Of String)


    ''' <summary>
    ''' Gets the property that exposes the object's present value.
    ''' </summary>
    Public ReadOnly Property PresentValueProperty As GenericBacnetPropertyWithUnits(Of Integer)
        Get
            Return Me.m_PresentValue
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's description.
    ''' </summary>
    Public ReadOnly Property DescriptionProperty As GenericBacnetProperty(Of String)
        Get
            Return Me.m_Description
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's status flags.
    ''' </summary>
    Public ReadOnly Property StatusFlagsProperty As GenericBacnetProperty(Of BitString(Of StatusFlags))
        Get
            Return Me.m_StatusFlags
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's event state.
    ''' </summary>
    Public ReadOnly Property EventStateProperty As GenericBacnetProperty(Of EventState)
        Get
            Return Me.m_EventState
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's reliability.
    ''' </summary>
    Public ReadOnly Property ReliabilityProperty As GenericBacnetProperty(Of Reliability)
        Get
            Return Me.m_Reliability
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's out of service flag.
    ''' </summary>
    Public ReadOnly Property OutOfServiceProperty As GenericBacnetProperty(Of Boolean)
        Get
            Return Me.m_OutOfService
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's units.
    ''' </summary>
    Public ReadOnly Property UnitsProperty As GenericBacnetProperty(Of EngineeringUnits)
        Get
            Return Me.m_Units
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's priority array.
    ''' </summary>
    Public ReadOnly Property PriorityArrayProperty As GenericBacnetProperty(Of PriorityArray)
        Get
            Return Me.m_PriorityArray
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's relinquish default.
    ''' </summary>
    Public ReadOnly Property RelinquishDefaultProperty As GenericBacnetProperty(Of Integer)
        Get
            Return Me.m_RelinquishDefault
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's COV increment.
    ''' </summary>
    Public ReadOnly Property CovIncrementProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return Me.m_CovIncrement
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's time delay.
    ''' </summary>
    Public ReadOnly Property TimeDelayProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return Me.m_TimeDelay
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's notification class.
    ''' </summary>
    Public ReadOnly Property NotificationClassProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return Me.m_NotificationClass
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's high limit.
    ''' </summary>
    Public ReadOnly Property HighLimitProperty As GenericBacnetProperty(Of Integer)
        Get
            Return Me.m_HighLimit
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's low limit.
    ''' </summary>
    Public ReadOnly Property LowLimitProperty As GenericBacnetProperty(Of Integer)
        Get
            Return Me.m_LowLimit
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's deadband.
    ''' </summary>
    Public ReadOnly Property DeadbandProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return Me.m_Deadband
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's limit enable.
    ''' </summary>
    Public ReadOnly Property LimitEnableProperty As GenericBacnetProperty(Of BitString(Of LimitEnable))
        Get
            Return Me.m_LimitEnable
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's event enable.
    ''' </summary>
    Public ReadOnly Property EventEnableProperty As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            Return Me.m_EventEnable
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's acked transitions.
    ''' </summary>
    Public ReadOnly Property AckedTransitionsProperty As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            Return Me.m_AckedTransitions
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's notify type.
    ''' </summary>
    Public ReadOnly Property NotifyTypeProperty As GenericBacnetProperty(Of NotifyType)
        Get
            Return Me.m_NotifyType
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's event detection enable.
    ''' </summary>
    Public ReadOnly Property EventDetectionEnableProperty As GenericBacnetProperty(Of Boolean)
        Get
            Return Me.m_EventDetectionEnable
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the object's event time stamps.
    ''' </summary>
    Public ReadOnly Property EventTimeStampsProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))
        Get
            Return Me.m_EventTimeStamps
        End Get
    End Property

    ''' <summary>
    ''' Gets the property that exposes the profile name.
    ''' </summary>
    Public ReadOnly Property ProfileNameProperty As GenericBacnetProperty(Of String)
        Get
            Return Me.m_ProfileName
        End Get
    End Property


#Region " Explicit interface implementations "

    ''' <summary>
    ''' This is reachable only through IUnitsHolder. It writes the raw enum directly and
    ''' bypasses the Units property and its UnitsManager lookup.
    ''' </summary>
    Private Sub IUnitsHolder_ChangeUnits(ByVal newUnits As EngineeringUnits) Implements IUnitsHolder.ChangeUnits
        Me.m_Units.Value = newUnits
    End Sub

#End Region


    ''' <summary>
    ''' Gets or sets the units used by this object.
    ''' </summary>
    Public Property Units As Unit Implements IUnitsHolder.Units
        Get
            ' The stored EngineeringUnits code is converted to a Unit on every read; no Unit
            ' instance is kept by this object.
            Return UnitsManager.GetUnit(Me.m_Units.Value)
        End Get
        Set(value As Unit)
            ' Only value.Id is stored, so any other state on the Unit is dropped, and the
            ' getter returns whatever UnitsManager maps that Id to. Passing Nothing throws
            ' NullReferenceException before m_Units changes.
            Me.m_Units.Value = value.Id
        End Set
    End Property

    ''' <summary>
    ''' Gets a value indicating whether this object supports COV notifications.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsCovNotifications As Boolean
        Get
            ' This is always True, whether or not CovIncrement has been set.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the present value for this object.
    ''' </summary>
    Public Property PresentValue As Integer
        Get
            Return Me.m_PresentValue.Value
        End Get
        Set(ByVal value As Integer)
            ' Any Integer is accepted; HighLimit, LowLimit and OutOfService are not consulted
            ' here.
            Me.m_PresentValue.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the description that is associated with this object.
    ''' </summary>
    Public Property Description As String
        Get
            Return Me.m_Description.Value
        End Get
        Set(ByVal value As String)
            Me.m_Description.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the status flags for this object.
    ''' </summary>
    Public Property StatusFlags As BitString(Of StatusFlags)
        Get
            Return Me.m_StatusFlags.Value
        End Get
        Set(ByVal value As BitString(Of StatusFlags))
            Me.m_StatusFlags.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the event state that is associated with this object.
    ''' </summary>
    Public Property EventState As EventState
        Get
            Return Me.m_EventState.Value
        End Get
        Set(ByVal value As EventState)
            Me.m_EventState.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the reliability property for this object.
    ''' </summary>
    Public Property Reliability As Reliability
        Get
            Return Me.m_Reliability.Value
        End Get
        Set(ByVal value As Reliability)
            Me.m_Reliability.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether this object is out of service.
    ''' </summary>
    Public Property OutOfService As Boolean
        Get
            Return Me.m_OutOfService.Value
        End Get
        Set(ByVal value As Boolean)
            Me.m_OutOfService.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the priority array for this object.
    ''' </summary>
    Public Property PriorityArray As PriorityArray
        Get
            Return Me.m_PriorityArray.Value
        End Get
        Set(ByVal value As PriorityArray)
            Me.m_PriorityArray.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the relinquish default for this object.
    ''' </summary>
    Public Property RelinquishDefault As Integer
        Get
            Return Me.m_RelinquishDefault.Value
        End Get
        Set(ByVal value As Integer)
            Me.m_RelinquishDefault.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the COV increment value for this object.
    ''' </summary>
    Public Property CovIncrement As UInt32
        Get
            Return Me.m_CovIncrement.Value
        End Get
        Set(ByVal value As UInt32)
            Me.m_CovIncrement.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the time delay for this object.
    ''' </summary>
    Public Property TimeDelay As UInt32
        Get
            Return Me.m_TimeDelay.Value
        End Get
        Set(ByVal value As UInt32)
            Me.m_TimeDelay.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the notification class for this object.
    ''' </summary>
    Public Property NotificationClass As UInt32
        Get
            Return Me.m_NotificationClass.Value
        End Get
        Set(ByVal value As UInt32)
            Me.m_NotificationClass.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the high limit that is associated with this object.
    ''' </summary>
    Public Property HighLimit As Integer
        Get
            Return Me.m_HighLimit.Value
        End Get
        Set(ByVal value As Integer)
            ' This is not compared with LowLimit, so the pair can be set in either order, and
            ' nothing here keeps HighLimit above LowLimit.
            Me.m_HighLimit.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the low limit that is associated with this object.
    ''' </summary>
    Public Property LowLimit As Integer
        Get
            Return Me.m_LowLimit.Value
        End Get
        Set(ByVal value As Integer)
            Me.m_LowLimit.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value indicating the deadband that is applied to out of band 
    ''' detection for this object.
    ''' </summary>
    Public Property Deadband As UInt32
        Get
            Return Me.m_Deadband.Value
        End Get
        Set(ByVal value As UInt32)
            Me.m_Deadband.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the limit enable flags for this object.
    ''' </summary>
    Public Property LimitEnable As BitString(Of LimitEnable)
        Get
            Return Me.m_LimitEnable.Value
        End Get
        Set(ByVal value As BitString(Of LimitEnable))
            Me.m_LimitEnable.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the event enable flags for this object.
    ''' </summary>
    Public Property EventEnable As BitString(Of EventTransitionBits)
        Get
            Return Me.m_EventEnable.Value
        End Get
        Set(ByVal value As BitString(Of EventTransitionBits))
            Me.m_EventEnable.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the acknowledged transitions flags for this object.
    ''' </summary>
    Public Property AckedTransitions As BitString(Of EventTransitionBits)
        Get
            Return Me.m_AckedTransitions.Value
        End Get
        Set(ByVal value As BitString(Of EventTransitionBits))
            Me.m_AckedTransitions.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the notify type for this object.
    ''' </summary>
    Public Property NotifyType As NotifyType
        Get
            Return Me.m_NotifyType.Value
        End Get
        Set(ByVal value As NotifyType)
            Me.m_NotifyType.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether event detection is enabled for this object.
    ''' </summary>
    Public Property EventDetectionEnable As Boolean
        Get
            Return Me.m_EventDetectionEnable.Value
        End Get
        Set(ByVal value As Boolean)
            Me.m_EventDetectionEnable.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the collection of event time stamps for this object.
    ''' </summary>
    Public ReadOnly Property EventTimeStamps As ObjectPropertyCollection(Of TimeStamp)
        Get
            ' There is no setter, so replacing the whole collection has to go through
            ' EventTimeStampsProperty.Value.
            Return Me.m_EventTimeStamps.Value
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the profile name for this object.
    ''' </summary>
    Public Property ProfileName As String
        Get
            Return Me.m_ProfileName.Value
        End Get
        Set(ByVal value As String)
            Me.m_ProfileName.Value = value
        End Set
    End Property


    ''' <summary>
    ''' Creates a new <see cref="IntegerValue"/> instance.
    ''' </summary>
    Public Sub New(ByVal owner As IDevice, ByVal identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)
    End Sub

    ''' <summary>
    ''' This is the deserialization constructor. It only forwards to the base class and assigns
    ''' nothing itself.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' The base runs first, so inherited properties are created before these. Every field
    ''' declared above must be created here; one left out stays Nothing, and its accessors then
    ''' throw NullReferenceException on first use.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' Each second argument is the field's own name, character for character. Keep the two
        ' equal when renaming a field. Only PresentValue uses the units-aware wrapper; the
        ' limits, deadband and relinquish default use the plain one.
        Me.m_PresentValue = New GenericBacnetPropertyWithUnits(Of Integer)(Me, "m_PresentValue")
        Me.m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        Me.m_StatusFlags = New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
        Me.m_EventState = New GenericBacnetProperty(Of EventState)(Me, "m_EventState")
        Me.m_Reliability = New GenericBacnetProperty(Of Reliability)(Me, "m_Reliability")
        Me.m_OutOfService = New GenericBacnetProperty(Of Boolean)(Me, "m_OutOfService")
        Me.m_Units = New GenericBacnetProperty(Of EngineeringUnits)(Me, "m_Units")
        ' This is the only field given an initial value here: a new PriorityArray.
        Me.m_PriorityArray = New GenericBacnetProperty(Of PriorityArray)(Me, "m_PriorityArray", New PriorityArray())
        Me.m_RelinquishDefault = New GenericBacnetProperty(Of Integer)(Me, "m_RelinquishDefault")
        Me.m_CovIncrement = New GenericBacnetProperty(Of UInt32)(Me, "m_CovIncrement")
        Me.m_TimeDelay = New GenericBacnetProperty(Of UInt32)(Me, "m_TimeDelay")
        Me.m_NotificationClass = New GenericBacnetProperty(Of UInt32)(Me, "m_NotificationClass")
        Me.m_HighLimit = New GenericBacnetProperty(Of Integer)(Me, "m_HighLimit")
        Me.m_LowLimit = New GenericBacnetProperty(Of Integer)(Me, "m_LowLimit")
        Me.m_Deadband = New GenericBacnetProperty(Of UInt32)(Me, "m_Deadband")
        Me.m_LimitEnable = New GenericBacnetProperty(Of BitString(Of Braretix.Network.Data.Bacnet.LimitEnable))(Me, "m_LimitEnable")
        Me.m_EventEnable = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_EventEnable")
        Me.m_AckedTransitions = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_AckedTransitions")
        Me.m_NotifyType = New GenericBacnetProperty(Of NotifyType)(Me, "m_NotifyType")
        Me.m_EventDetectionEnable = New GenericBacnetProperty(Of Boolean)(Me, "m_EventDetectionEnable")
        Me.m_EventTimeStamps = New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))(Me, "m_EventTimeStamps")
        Me.m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
    End Sub
End Class
