' Models a BACnet positive-integer value object as a StandardBacnetObject whose BACnet properties
' are each held in a generic property wrapper field. Every field carries an ASN tag number and a
' property identifier. Some fields also carry optional, read-only or read-once markers.
' InitializeProperties builds each wrapper from the owning object and the field's own name. The
' *Property accessors hand out the wrappers themselves, while the plain-named properties read and
' write only the wrapped Value. The Units members translate between the stored EngineeringUnits
' value and a Unit through UnitsManager, which is how the object serves as an IUnitsHolder.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Braretix.Network.Data.Bacnet.Asn
Imports System
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Units

''' <summary>
''' DefaultProperty comes from System.ComponentModel and names PresentValue as the member designers
''' and property grids select first. Serializable pairs with the protected SerializationInfo
''' constructor below, which forwards to the base class.
''' </summary>
<Serializable()> <AsnSequence> <DefaultProperty("PresentValue")> _
Public Class PositiveIntegerValue
    Inherits StandardBacnetObject
    Implements IUnitsHolder


#Region "Bacnet Properties"

    ''' <summary>
    ''' PresentValue is the only field held in the units-aware wrapper. Because the type is
    ''' UInteger, the value ranges from 0 to 4,294,967,295, so a negative number cannot be stored
    ''' here at all.
    ''' </summary>
    <AsnTagNumber(85)> <PropertyIdentifierAttribute(PropertyIdentifier.PresentValue)> <ReadOnlyProperty(False)> _
    Private m_PresentValue As GenericBacnetPropertyWithUnits(Of UInteger)
    ''' <summary>
    ''' Fields marked AsnOptional, like this one, sit beside required ones such as PresentValue,
    ''' StatusFlags, EventState, OutOfService and Units, which carry only a tag number.
    ''' </summary>
    <AsnTagNumber(28), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.Description)> <ReadOnlyProperty(False)> _
    Private m_Description As GenericBacnetProperty(Of String)
    ''' <summary>
    ''' StatusFlags, EventState and Reliability carry ReadOnlyProperty(True), while PresentValue,
    ''' Description and Units carry False. Fields without the attribute, such as OutOfService, leave
    ''' the marker unset.
    ''' </summary>
    <AsnTagNumber(111)> <PropertyIdentifierAttribute(PropertyIdentifier.StatusFlags)> <ReadOnlyProperty(True)> _
    Private m_StatusFlags As GenericBacnetProperty(Of BitString(Of StatusFlags))
    <AsnTagNumber(36)> <PropertyIdentifierAttribute(PropertyIdentifier.EventState)> <ReadOnlyProperty(True)> _
    Private m_EventState As GenericBacnetProperty(Of EventState)
    <AsnTagNumber(103), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.Reliability)> <ReadOnlyProperty(True)> _
    Private m_Reliability As GenericBacnetProperty(Of Reliability)
    <AsnTagNumber(81)> <PropertyIdentifierAttribute(PropertyIdentifier.OutOfService)> _
    Private m_OutOfService As GenericBacnetProperty(Of Boolean)
    <AsnTagNumber(117)> <PropertyIdentifierAttribute(PropertyIdentifier.Units)> <ReadOnlyProperty(False)> _
    Private m_Units As GenericBacnetProperty(Of EngineeringUnits)
    <AsnTagNumber(87), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.PriorityArray)> _
    Private m_PriorityArray As GenericBacnetProperty(Of PriorityArray)
    <AsnTagNumber(104), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.RelinquishDefault)> _
    Private m_RelinquishDefault As GenericBacnetProperty(Of UInteger)
    <AsnTagNumber(22), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.CovIncrement)> _
    Private m_CovIncrement As GenericBacnetProperty(Of UInteger)
    <AsnTagNumber(113), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.TimeDelay)> _
    Private m_TimeDelay As GenericBacnetProperty(Of UInteger)
    <AsnTagNumber(17), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.NotificationClass)> _
    Private m_NotificationClass As GenericBacnetProperty(Of UInteger)
    <AsnTagNumber(45), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.HighLimit)> _
    Private m_HighLimit As GenericBacnetProperty(Of UInteger)
    <AsnTagNumber(59), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.LowLimit)> _
    Private m_LowLimit As GenericBacnetProperty(Of UInteger)
    <AsnTagNumber(25), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.Deadband)> _
    Private m_Deadband As GenericBacnetProperty(Of UInteger)
    ''' <summary>
    ''' LimitEnable, EventEnable and AckedTransitions all store bit strings, each typed by its own
    ''' enum, so bits are addressed by enum member rather than by raw position.
    ''' </summary>
    <AsnTagNumber(52), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.LimitEnable)> _
    Private m_LimitEnable As GenericBacnetProperty(Of BitString(Of LimitEnable))
    <AsnTagNumber(35), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.EventEnable)> _
    Private m_EventEnable As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
    <AsnTagNumber(0), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.AckedTransitions)> _
    Private m_AckedTransitions As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
    <AsnTagNumber(72), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.NotifyType)> _
    Private m_NotifyType As GenericBacnetProperty(Of NotifyType)
    <AsnTagNumber(353), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.EventDetectionEnable)> _
    Private m_EventDetectionEnable As GenericBacnetProperty(Of Boolean)
    ''' <summary>
    ''' Besides being optional, this field is marked AsnSequenceOf, since it holds a collection of
    ''' TimeStamp entries rather than a single value.
    ''' </summary>
    <AsnSequenceOf(), AsnOptional()> <AsnTagNumber(130)> <PropertyIdentifierAttribute(PropertyIdentifier.EventTimeStamps)> _
    Private m_EventTimeStamps As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))
    ''' <summary>
    ''' ProfileName is the only field marked ReadOnce.
    ''' </summary>
    <AsnTagNumber(168), AsnOptional()> <PropertyIdentifierAttribute(PropertyIdentifier.ProfileName)> <ReadOnce()> _
    Private m_ProfileName As GenericBacnetProperty(Of String)

#End Region


#Region "Property accessor"

    ''' <summary>
    ''' Each *Property accessor returns the wrapper object, not its value, so callers can reach
    ''' wrapper-level members. Every one returns Nothing until InitializeProperties has assigned the
    ''' field.
    ''' </summary>
    Public ReadOnly Property PresentValueProperty() As GenericBacnetPropertyWithUnits(Of UInteger)
        Get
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


    Public ReadOnly Property UnitsProperty() As GenericBacnetProperty(Of EngineeringUnits)
        Get
            Return m_Units
        End Get
    End Property


    Public ReadOnly Property PriorityArrayProperty() As GenericBacnetProperty(Of PriorityArray)
        Get
            Return m_PriorityArray
        End Get
    End Property


    Public ReadOnly Property RelinquishDefaultProperty() As GenericBacnetProperty(Of UInteger)
        Get
            Return m_RelinquishDefault
        End Get
    End Property


    Public ReadOnly Property CovIncrementProperty() As GenericBacnetProperty(Of UInteger)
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


    Public ReadOnly Property HighLimitProperty() As GenericBacnetProperty(Of UInteger)
        Get
            Return m_HighLimit
        End Get
    End Property


    Public ReadOnly Property LowLimitProperty() As GenericBacnetProperty(Of UInteger)
        Get
            Return m_LowLimit
        End Get
    End Property


    Public ReadOnly Property DeadbandProperty() As GenericBacnetProperty(Of UInteger)
        Get
            Return m_Deadband
        End Get
    End Property


    Public ReadOnly Property LimitEnableProperty() As GenericBacnetProperty(Of BitString(Of LimitEnable))
        Get
            Return m_LimitEnable
        End Get
    End Property


    Public ReadOnly Property EventEnableProperty() As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            Return m_EventEnable
        End Get
    End Property


    Public ReadOnly Property AckedTransitionsProperty() As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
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
            Return m_EventTimeStamps
        End Get
    End Property


    Public ReadOnly Property ProfileNameProperty() As GenericBacnetProperty(Of String)
        Get
            Return m_ProfileName
        End Get
    End Property

#End Region


#Region "Implements IUnitsHolder"

    Public Property Units() As Unit Implements IUnitsHolder.Units
        Get
            ' The stored EngineeringUnits value is looked up in UnitsManager on every read, so the
            ' Unit returned always reflects the current m_Units value.
            Return UnitsManager.GetUnit(m_Units.Value)
        End Get
        Set(ByVal value As Unit)
            ' Only the Unit's Id is kept, so value must not be Nothing. A later read rebuilds a
            ' Unit from that Id through UnitsManager.
            m_Units.Value = value.Id
        End Set
    End Property


    ''' <summary>
    ''' Being Private, this is reachable only through an IUnitsHolder reference. It writes the
    ''' EngineeringUnits value directly, skipping the Unit-to-Id step the Units setter performs.
    ''' </summary>
    Private Sub IUnitsHolder_ChangeUnits(ByVal newUnits As EngineeringUnits) Implements IUnitsHolder.ChangeUnits
        m_Units.Value = newUnits
    End Sub

#End Region


#Region "Bacnet Property accessors"

    ''' <summary>
    ''' The override returns True unconditionally, so every instance reports support for
    ''' change-of-value notifications.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsCovNotifications() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes only the number inside the units-aware wrapper. The unit itself is read and
    ''' changed through Units or UnitsProperty.
    ''' </summary>
    Public Property PresentValue() As UInteger
        Get
            Return m_PresentValue.Value
        End Get
        Set(ByVal value As UInteger)
            m_PresentValue.Value = value
        End Set
    End Property


    Public Property Description() As String
        Get
            Return m_Description.Value
        End Get
        Set(ByVal value As String)
            m_Description.Value = value
        End Set
    End Property


    Public Property StatusFlags() As BitString(Of StatusFlags)
        Get
            Return m_StatusFlags.Value
        End Get
        Set(ByVal value As BitString(Of StatusFlags))
            m_StatusFlags.Value = value
        End Set
    End Property


    Public Property EventState() As EventState
        Get
            Return m_EventState.Value
        End Get
        Set(ByVal value As EventState)
            m_EventState.Value = value
        End Set
    End Property


    Public Property Reliability() As Reliability
        Get
            Return m_Reliability.Value
        End Get
        Set(ByVal value As Reliability)
            m_Reliability.Value = value
        End Set
    End Property


    ''' <summary>
    ''' OutOfService is required but carries no ReadOnlyProperty marker, unlike most required
    ''' fields.
    ''' </summary>
    Public Property OutOfService() As Boolean
        Get
            Return m_OutOfService.Value
        End Get
        Set(ByVal value As Boolean)
            m_OutOfService.Value = value
        End Set
    End Property


    ''' <summary>
    ''' The wrapper for this field is constructed with a new PriorityArray instance in
    ''' InitializeProperties; it is the only field given one there.
    ''' </summary>
    Public Property PriorityArray() As PriorityArray
        Get
            Return m_PriorityArray.Value
        End Get
        Set(ByVal value As PriorityArray)
            m_PriorityArray.Value = value
        End Set
    End Property


    Public Property RelinquishDefault() As UInteger
        Get
            Return m_RelinquishDefault.Value
        End Get
        Set(ByVal value As UInteger)
            m_RelinquishDefault.Value = value
        End Set
    End Property


    Public Property CovIncrement() As UInteger
        Get
            Return m_CovIncrement.Value
        End Get
        Set(ByVal value As UInteger)
            m_CovIncrement.Value = value
        End Set
    End Property


    Public Property TimeDelay() As UInteger
        Get
            Return m_TimeDelay.Value
        End Get
        Set(ByVal value As UInteger)
            m_TimeDelay.Value = value
        End Set
    End Property


    Public Property NotificationClass() As UInteger
        Get
            Return m_NotificationClass.Value
        End Get
        Set(ByVal value As UInteger)
            m_NotificationClass.Value = value
        End Set
    End Property


    ''' <summary>
    ''' HighLimit and LowLimit are stored exactly as given. Nothing in these setters compares one
    ''' with the other or with Deadband.
    ''' </summary>
    Public Property HighLimit() As UInteger
        Get
            Return m_HighLimit.Value
        End Get
        Set(ByVal value As UInteger)
            m_HighLimit.Value = value
        End Set
    End Property


    Public Property LowLimit() As UInteger
        Get
            Return m_LowLimit.Value
        End Get
        Set(ByVal value As UInteger)
            m_LowLimit.Value = value
        End Set
    End Property


    Public Property Deadband() As UInteger
        Get
            Return m_Deadband.Value
        End Get
        Set(ByVal value As UInteger)
            m_Deadband.Value = value
        End Set
    End Property


    Public Property LimitEnable() As BitString(Of LimitEnable)
        Get
            Return m_LimitEnable.Value
        End Get
        Set(ByVal value As BitString(Of LimitEnable))
            m_LimitEnable.Value = value
        End Set
    End Property


    Public Property EventEnable() As BitString(Of EventTransitionBits)
        Get
            Return m_EventEnable.Value
        End Get
        Set(ByVal value As BitString(Of EventTransitionBits))
            m_EventEnable.Value = value
        End Set
    End Property


    Public Property AckedTransitions() As BitString(Of EventTransitionBits)
        Get
            Return m_AckedTransitions.Value
        End Get
        Set(ByVal value As BitString(Of EventTransitionBits))
            m_AckedTransitions.Value = value
        End Set
    End Property


    Public Property NotifyType() As NotifyType
        Get
            Return m_NotifyType.Value
        End Get
        Set(ByVal value As NotifyType)
            m_NotifyType.Value = value
        End Set
    End Property


    Public Property EventDetectionEnable() As Boolean
        Get
            Return m_EventDetectionEnable.Value
        End Get
        Set(ByVal value As Boolean)
            m_EventDetectionEnable.Value = value
        End Set
    End Property


    ''' <summary>
    ''' EventTimeStamps has no setter, so the collection can only be changed in place through the
    ''' returned object. The wrapper itself is reached through EventTimeStampsProperty.
    ''' </summary>
    Public ReadOnly Property EventTimeStamps() As ObjectPropertyCollection(Of TimeStamp)
        Get
            Return m_EventTimeStamps.Value
        End Get
    End Property


    Public Property ProfileName() As String
        Get
            Return m_ProfileName.Value
        End Get
        Set(ByVal value As String)
            m_ProfileName.Value = value
        End Set
    End Property

#End Region


#Region "Ctor"

    ''' <summary>
    ''' Hands the owning device and the object identifier to StandardBacnetObject, which keeps them
    ''' for the object.
    ''' </summary>
    Public Sub New(ByVal owner As IDevice, ByVal identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)
    End Sub


    'The serialization constructor of the base class is explicitely invoked in this constructor.
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region


#Region "Overrides"

    ''' <summary>
    ''' Calling the base first lets the inherited properties be created before this class's own
    ''' wrappers. Until this method runs, every field above is Nothing and every accessor that reads
    ''' .Value would throw a NullReferenceException.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' Each wrapper receives Me as owner and its field's own name as a string literal. Every
        ' call here follows that pattern, so a renamed field needs its literal updated to keep the
        ' two equal.
        m_PresentValue = New GenericBacnetPropertyWithUnits(Of UInteger)(Me, "m_PresentValue")
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        m_StatusFlags = New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
        m_EventState = New GenericBacnetProperty(Of EventState)(Me, "m_EventState")
        m_Reliability = New GenericBacnetProperty(Of Reliability)(Me, "m_Reliability")
        m_OutOfService = New GenericBacnetProperty(Of Boolean)(Me, "m_OutOfService")
        m_Units = New GenericBacnetProperty(Of EngineeringUnits)(Me, "m_Units")
        ' Unlike the other wrappers, this one receives a third argument, a newly created
        ' PriorityArray.
        m_PriorityArray = New GenericBacnetProperty(Of PriorityArray)(Me, "m_PriorityArray", New PriorityArray)
        ' The lowercase uInteger spelling is the same type as UInteger, because Visual Basic type
        ' names are case-insensitive.
        m_RelinquishDefault = New GenericBacnetProperty(Of uInteger)(Me, "m_RelinquishDefault")
        m_CovIncrement = New GenericBacnetProperty(Of uInteger)(Me, "m_CovIncrement")
        m_TimeDelay = New GenericBacnetProperty(Of uInteger)(Me, "m_TimeDelay")
        m_NotificationClass = New GenericBacnetProperty(Of uInteger)(Me, "m_NotificationClass")
        m_HighLimit = New GenericBacnetProperty(Of uInteger)(Me, "m_HighLimit")
        m_LowLimit = New GenericBacnetProperty(Of uInteger)(Me, "m_LowLimit")
        m_Deadband = New GenericBacnetProperty(Of uInteger)(Me, "m_Deadband")

        ' From here on, the wrappers cover the event-reporting fields, from LimitEnable to
        ' EventTimeStamps, plus ProfileName, in the same order as their declarations.
        m_LimitEnable = New GenericBacnetProperty(Of BitString(Of LimitEnable))(Me, "m_LimitEnable")
        m_EventEnable = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_EventEnable")
        m_AckedTransitions = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_AckedTransitions")
        m_NotifyType = New GenericBacnetProperty(Of NotifyType)(Me, "m_NotifyType")
        m_EventDetectionEnable = New GenericBacnetProperty(Of Boolean)(Me, "m_EventDetectionEnable")
        ' The wrapper is created here, but no TimeStamp collection is passed in, unlike the
        ' PriorityArray case above.
        m_EventTimeStamps = New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))(Me, "m_EventTimeStamps")
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
    End Sub

#End Region


End Class
