' Models a BACnet analog input object as a set of property wrapper fields, each carrying
' attributes that give its BACnet property identifier, its ASN tag number and flags such as
' optional, writable or read-once. The fields are Nothing until the InitializeProperties override
' creates them, so no accessor may be used before that hook has run. Each field has a pair of
' accessors: one hands out the wrapper object itself, and one reads or writes the wrapper's Value.
' Units are handled apart from the other fields. The Units property maps between the stored
' EngineeringUnits code and a Unit object, while ChangeUnits also rescales the present value so
' the number keeps its meaning in the new unit.
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Units


''' <summary>
''' Represents an analog input BACnet object.
''' </summary>
<Serializable, Asn.AsnSequence(), System.ComponentModel.DefaultProperty("PresentValue")> _
Public Class AnalogInput
    Inherits StandardBacnetObject
    Implements IUnitsHolder

#Region "Private Fields"
    ''' <summary>
    ''' The present value is the only field held in a GenericBacnetPropertyWithUnits wrapper; every
    ''' other field uses the plain GenericBacnetProperty. The tag numbers on these fields match the
    ''' standard BACnet property identifier numbers, for example 85 for present value and 117 for
    ''' units.
    ''' </summary>
    <PropertyIdentifierAttribute(PropertyIdentifier.PresentValue), ReadOnlyProperty(False), AsnTagNumber(85)> _
    Private m_PresentValue As GenericBacnetPropertyWithUnits(Of Single)
    ''' <summary>
    ''' Only five fields carry no AsnOptional attribute: present value, status flags, event state,
    ''' out of service and units. Every other field is marked optional.
    ''' </summary>
    <AsnOptional(), AsnTagNumber(28), PropertyIdentifierAttribute(PropertyIdentifier.Description), ReadOnlyProperty(False)> _
    Private m_Description As GenericBacnetProperty(Of String)
    <PropertyIdentifierAttribute(PropertyIdentifier.DeviceType), AsnTagNumber(31), AsnOptional()> _
    Private m_DeviceType As GenericBacnetProperty(Of String)
    <PropertyIdentifierAttribute(PropertyIdentifier.StatusFlags), AsnTagNumber(111)> _
    Private m_StatusFlags As GenericBacnetProperty(Of BitString(Of Braretix.Network.Data.Bacnet.StatusFlags))
    <PropertyIdentifierAttribute(PropertyIdentifier.EventState), AsnTagNumber(36)> _
    Private m_EventState As GenericBacnetProperty(Of Braretix.Network.Data.Bacnet.EventState)
    <PropertyIdentifierAttribute(PropertyIdentifier.Reliability), AsnOptional(), AsnTagNumber(103)> _
    Private m_Reliability As GenericBacnetProperty(Of Braretix.Network.Data.Bacnet.Reliability)
    ''' <summary>
    ''' ReadOnlyProperty(False) appears on only eight fields: present value, description, out of
    ''' service, COV increment, high limit, low limit, deadband and limit enable.
    ''' </summary>
    <PropertyIdentifierAttribute(PropertyIdentifier.OutOfService), AsnTagNumber(81), ReadOnlyProperty(False)> _
    Private m_OutOfService As GenericBacnetProperty(Of Boolean)
    <PropertyIdentifierAttribute(PropertyIdentifier.UpdateInterval), AsnTagNumber(118), AsnOptional()> _
    Private m_UpdateInterval As GenericBacnetProperty(Of UInt32)
    ''' <summary>
    ''' The same wrapper is read and written by the Units property and by IUnitsHolder_ChangeUnits,
    ''' so it fixes which unit the present value is expressed in.
    ''' </summary>
    <Asn.AsnTagNumber(117), PropertyIdentifierAttribute(PropertyIdentifier.Units)> _
    Private m_Units As GenericBacnetProperty(Of EngineeringUnits)
    <AsnTagNumber(69), PropertyIdentifierAttribute(PropertyIdentifier.MinPresValue), AsnOptional()> _
    Private m_MinPresValue As GenericBacnetProperty(Of Single)
    <PropertyIdentifierAttribute(PropertyIdentifier.MaxPresValue), AsnTagNumber(65), AsnOptional()> _
    Private m_MaxPresValue As GenericBacnetProperty(Of Single)
    <PropertyIdentifierAttribute(PropertyIdentifier.Resolution), AsnTagNumber(106), AsnOptional()> _
    Private m_Resolution As GenericBacnetProperty(Of Single)
    <PropertyIdentifierAttribute(PropertyIdentifier.CovIncrement), AsnOptional(), AsnTagNumber(22), ReadOnlyProperty(False)> _
    Private m_CovIncrement As GenericBacnetProperty(Of Single)
    <PropertyIdentifierAttribute(PropertyIdentifier.TimeDelay), AsnOptional(), AsnTagNumber(113)> _
    Private m_TimeDelay As GenericBacnetProperty(Of UInt32)
    <PropertyIdentifierAttribute(PropertyIdentifier.NotificationClass), AsnTagNumber(17), AsnOptional()> _
    Private m_NotificationClass As GenericBacnetProperty(Of UInt32)
    <PropertyIdentifierAttribute(PropertyIdentifier.EventDetectionEnable), AsnOptional(), AsnTagNumber(353)> _
    Private m_EventDetectionEnable As GenericBacnetProperty(Of Boolean)
    <PropertyIdentifierAttribute(PropertyIdentifier.HighLimit), AsnTagNumber(45), AsnOptional(), ReadOnlyProperty(False)> _
    Private m_HighLimit As GenericBacnetProperty(Of Single)
    <PropertyIdentifierAttribute(PropertyIdentifier.LowLimit), AsnTagNumber(59), AsnOptional(), ReadOnlyProperty(False)> _
    Private m_LowLimit As GenericBacnetProperty(Of Single)
    <PropertyIdentifierAttribute(PropertyIdentifier.Deadband), AsnOptional(), AsnTagNumber(25), ReadOnlyProperty(False)> _
    Private m_Deadband As GenericBacnetProperty(Of Single)
    <PropertyIdentifierAttribute(PropertyIdentifier.LimitEnable), AsnOptional(), AsnTagNumber(52), ReadOnlyProperty(False)> _
    Private m_LimitEnable As GenericBacnetProperty(Of BitString(Of LimitEnable))
    <PropertyIdentifierAttribute(PropertyIdentifier.EventEnable), AsnOptional(), AsnTagNumber(35)> _
    Private m_EventEnable As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
    ''' <summary>
    ''' Tag number 0 is a real identifier here, not an unset value.
    ''' </summary>
    <PropertyIdentifierAttribute(PropertyIdentifier.AckedTransitions), AsnOptional(), AsnTagNumber(0)> _
    Private m_AckedTransitions As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
    <PropertyIdentifierAttribute(PropertyIdentifier.NotifyType), AsnOptional(), AsnTagNumber(72)> _
    Private m_NotifyType As GenericBacnetProperty(Of NotifyType)
    ''' <summary>
    ''' AsnSequenceOf marks this value as a list of time stamps held in an ObjectPropertyCollection
    ''' rather than a single item.
    ''' </summary>
    <PropertyIdentifierAttribute(PropertyIdentifier.EventTimeStamps), AsnOptional(), AsnTagNumber(130), AsnSequenceOf()> _
    Private m_EventTimeStamps As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))
    ''' <summary>
    ''' ReadOnce is set only on this field. Apart from that attribute it is declared the same way as
    ''' the other string fields.
    ''' </summary>
    <PropertyIdentifierAttribute(PropertyIdentifier.ProfileName), AsnOptional(), AsnTagNumber(168), ReadOnce()> _
    Private m_ProfileName As GenericBacnetProperty(Of String)
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Each ...Property accessor returns the wrapper object, not its value, which gives callers the
    ''' whole wrapper rather than only Value. Each returns Nothing if called before
    ''' InitializeProperties has run.
    ''' </summary>
    Public ReadOnly Property PresentValueProperty As GenericBacnetPropertyWithUnits(Of Single)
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

    Public ReadOnly Property UpdateIntervalProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_UpdateInterval
        End Get
    End Property

    Public ReadOnly Property UnitsProperty As GenericBacnetProperty(Of EngineeringUnits)
        Get
            Return m_Units
        End Get
    End Property

    Public ReadOnly Property MinPresValueProperty As GenericBacnetProperty(Of Single)
        Get
            Return m_MinPresValue
        End Get
    End Property

    Public ReadOnly Property MaxPresValueProperty As GenericBacnetProperty(Of Single)
        Get
            Return m_MaxPresValue
        End Get
    End Property

    Public ReadOnly Property ResolutionProperty As GenericBacnetProperty(Of Single)
        Get
            Return m_Resolution
        End Get
    End Property

    Public ReadOnly Property CovIncrementProperty As GenericBacnetProperty(Of Single)
        Get
            Return m_CovIncrement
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

    Public ReadOnly Property HighLimitProperty As GenericBacnetProperty(Of Single)
        Get
            Return m_HighLimit
        End Get
    End Property

    Public ReadOnly Property LowLimitProperty As GenericBacnetProperty(Of Single)
        Get
            Return m_LowLimit
        End Get
    End Property

    Public ReadOnly Property DeadbandProperty As GenericBacnetProperty(Of Single)
        Get
            Return m_Deadband
        End Get
    End Property

    Public ReadOnly Property LimitEnableProperty As GenericBacnetProperty(Of BitString(Of LimitEnable))
        Get
            Return m_LimitEnable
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

    ''' <summary>
    ''' This returns the wrapper around the collection. The EventTimeStamps property further down
    ''' returns the collection inside it.
    ''' </summary>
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
    ''' The getter turns the stored EngineeringUnits code into a Unit through UnitsManager.GetUnit.
    ''' The setter stores only value.Id and leaves PresentValue's number unchanged.
    ''' IUnitsHolder_ChangeUnits is the path that also rescales the value, and passing Nothing to
    ''' this setter fails when value.Id is read.
    ''' </summary>
    Public Property Units As Unit Implements IUnitsHolder.Units
        Get
            Return UnitsManager.GetUnit(m_Units.Value)
        End Get
        Set(value As Unit)
            m_Units.Value = value.Id
        End Set
    End Property

    ''' <summary>
    ''' This always returns True, whatever the object's state, so this object type reports that it
    ''' supports change-of-value notifications.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsCovNotifications As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Like every value property below, this reads and writes the wrapper's Value directly and adds
    ''' no range or consistency checks of its own. It depends on m_PresentValue having been created
    ''' by InitializeProperties.
    ''' </summary>
    Public Property PresentValue As Single
        Get
            Return m_PresentValue.Value
        End Get
        Set(value As Single)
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

    Public Property DeviceType As String
        Get
            Return m_DeviceType.Value
        End Get
        Set(value As String)
            m_DeviceType.Value = value
        End Set
    End Property

    ''' <summary>
    ''' A BitString is a reference type, so callers can get back the object the wrapper holds
    ''' through this getter.
    ''' </summary>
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

    Public Property UpdateInterval As UInt32
        Get
            Return m_UpdateInterval.Value
        End Get
        Set(value As UInt32)
            m_UpdateInterval.Value = value
        End Set
    End Property

    Public Property MinPresValue As Single
        Get
            Return m_MinPresValue.Value
        End Get
        Set(value As Single)
            m_MinPresValue.Value = value
        End Set
    End Property

    Public Property MaxPresValue As Single
        Get
            Return m_MaxPresValue.Value
        End Get
        Set(value As Single)
            m_MaxPresValue.Value = value
        End Set
    End Property

    Public Property Resolution As Single
        Get
            Return m_Resolution.Value
        End Get
        Set(value As Single)
            m_Resolution.Value = value
        End Set
    End Property

    Public Property CovIncrement As Single
        Get
            Return m_CovIncrement.Value
        End Get
        Set(value As Single)
            m_CovIncrement.Value = value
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

    ''' <summary>
    ''' HighLimit, LowLimit and Deadband are stored independently. Nothing in this class compares
    ''' them, so a low limit above the high limit is accepted here.
    ''' </summary>
    Public Property HighLimit As Single
        Get
            Return m_HighLimit.Value
        End Get
        Set(value As Single)
            m_HighLimit.Value = value
        End Set
    End Property

    Public Property LowLimit As Single
        Get
            Return m_LowLimit.Value
        End Get
        Set(value As Single)
            m_LowLimit.Value = value
        End Set
    End Property

    Public Property Deadband As Single
        Get
            Return m_Deadband.Value
        End Get
        Set(value As Single)
            m_Deadband.Value = value
        End Set
    End Property

    Public Property LimitEnable As BitString(Of LimitEnable)
        Get
            Return m_LimitEnable.Value
        End Get
        Set(value As BitString(Of LimitEnable))
            m_LimitEnable.Value = value
        End Set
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

    ''' <summary>
    ''' This has no setter, unlike the other value properties. Callers get the collection held by
    ''' the wrapper but cannot swap it for another one through this class.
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

#Region "Constructor"
    ''' <summary>
    ''' This only passes the owner and identifier to the base constructor. The property wrappers are
    ''' created in InitializeProperties, not here.
    ''' </summary>
    Public Sub New(ByVal owner As IDevice, ByVal identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)
    End Sub

    ''' <summary>
    ''' This is the deserialization constructor that goes with the Serializable attribute. Restoring
    ''' state is left entirely to the base class.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Overridden Methods"
    ''' <summary>
    ''' The base initialization runs first so inherited properties exist before this type's wrappers
    ''' are added. Each wrapper is given Me as its owner and a string that matches its field's name
    ''' exactly. Keep those strings in step with the field names whenever a field is renamed.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' Present value gets the units-aware wrapper type, matching its field declaration.
        ' Building it as a plain GenericBacnetProperty would not compile against that field.
        m_PresentValue = New GenericBacnetPropertyWithUnits(Of Single)(Me, "m_PresentValue")
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        m_DeviceType = New GenericBacnetProperty(Of String)(Me, "m_DeviceType")
        m_StatusFlags = New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
        m_EventState = New GenericBacnetProperty(Of EventState)(Me, "m_EventState")
        m_Reliability = New GenericBacnetProperty(Of Reliability)(Me, "m_Reliability")
        m_OutOfService = New GenericBacnetProperty(Of Boolean)(Me, "m_OutOfService")
        m_UpdateInterval = New GenericBacnetProperty(Of UInt32)(Me, "m_UpdateInterval")
        m_Units = New GenericBacnetProperty(Of EngineeringUnits)(Me, "m_Units")
        m_MinPresValue = New GenericBacnetProperty(Of Single)(Me, "m_MinPresValue")
        m_MaxPresValue = New GenericBacnetProperty(Of Single)(Me, "m_MaxPresValue")
        m_Resolution = New GenericBacnetProperty(Of Single)(Me, "m_Resolution")
        m_CovIncrement = New GenericBacnetProperty(Of Single)(Me, "m_CovIncrement")
        m_TimeDelay = New GenericBacnetProperty(Of UInt32)(Me, "m_TimeDelay")
        m_NotificationClass = New GenericBacnetProperty(Of UInt32)(Me, "m_NotificationClass")
        m_HighLimit = New GenericBacnetProperty(Of Single)(Me, "m_HighLimit")
        m_LowLimit = New GenericBacnetProperty(Of Single)(Me, "m_LowLimit")
        m_Deadband = New GenericBacnetProperty(Of Single)(Me, "m_Deadband")
        m_LimitEnable = New GenericBacnetProperty(Of BitString(Of LimitEnable))(Me, "m_LimitEnable")
        m_EventEnable = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_EventEnable")
        m_AckedTransitions = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_AckedTransitions")
        m_NotifyType = New GenericBacnetProperty(Of NotifyType)(Me, "m_NotifyType")
        m_EventDetectionEnable = New GenericBacnetProperty(Of Boolean)(Me, "m_EventDetectionEnable")
        ' The wrapper is created here, but this method does not assign the collection it holds.
        m_EventTimeStamps = New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))(Me, "m_EventTimeStamps")
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
    End Sub
#End Region

#Region "Explicit Interface Implementations"
    ''' <summary>
    ''' The value is converted from the unit currently stored in m_Units to newUnits, and the result
    ''' is cast back to Single. Only after that is the new unit stored. The order matters: if
    ''' m_Units were set first, the source and target units would be the same and the value would
    ''' not be rescaled. For example, if the stored unit is degrees Celsius and PresentValue is 20,
    ''' then PresentValue becomes whatever ConvertValue returns for the change to degrees
    ''' Fahrenheit, and only then does m_Units become Fahrenheit.
    ''' </summary>
    Private Sub IUnitsHolder_ChangeUnits(newUnits As EngineeringUnits) Implements IUnitsHolder.ChangeUnits
        m_PresentValue.Value = CType(UnitsManager.ConvertValue(m_PresentValue.Value, m_Units.Value, newUnits), Single)
        m_Units.Value = newUnits
    End Sub
#End Region
End Class
