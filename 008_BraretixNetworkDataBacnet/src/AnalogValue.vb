' Models an analog value object as a set of wrapped BACnet properties. Each field is a
' GenericBacnetProperty tagged with its ASN tag number, its property identifier and flags such as
' optional or read-only. InitializeProperties runs after the base class's own setup and creates
' every wrapper with this object as owner; until it runs, every field is Nothing. Callers reach
' each property in two ways: the ...Property accessors hand out the wrapper itself, while the
' plain accessors read or write the wrapper's Value. Units go through IUnitsHolder, where
' ChangeUnits rescales the present value before switching units, while the Units setter only
' relabels.
#Region "Usings"

Imports System.ComponentModel
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet.Asn

#End Region

''' <summary>
''' Serializable goes with the protected serialization constructor below. AsnSequence marks the
''' object for encoding as an ASN sequence of its tagged fields. DefaultProperty names PresentValue
''' as the default property for component-model tools such as property grids.
''' </summary>
<Serializable()>
<AsnSequence()>
<DefaultProperty("PresentValue")>
Public Class AnalogValue
    Inherits StandardBacnetObject
    Implements IUnitsHolder

#Region "Object Properties"

    ''' <summary>
    ''' The AsnTagNumber values follow BACnet property identifier numbering, for example 85 for
    ''' present value, 117 for units and 87 for the priority array. PresentValue is the only field
    ''' held in the units-aware wrapper, and it is the only value that ChangeUnits rescales.
    ''' </summary>
    <AsnTagNumber(85)>
    <PropertyIdentifier(PropertyIdentifier.PresentValue)>
    <ReadOnlyProperty(False)>
    Private m_PresentValue As GenericBacnetPropertyWithUnits(Of Single)

    <AsnTagNumber(28)>
    <PropertyIdentifier(PropertyIdentifier.Description)>
    <ReadOnlyProperty(False)>
    <AsnOptional()>
    Private m_Description As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' Status flags, event state and reliability carry ReadOnlyProperty(True). Present value,
    ''' description and units carry False. The remaining fields carry no ReadOnlyProperty attribute
    ''' at all.
    ''' </summary>
    <AsnTagNumber(111)>
    <PropertyIdentifier(PropertyIdentifier.StatusFlags)>
    <ReadOnlyProperty(True)>
    Private m_StatusFlags As GenericBacnetProperty(Of BitString(Of StatusFlags))

    <AsnTagNumber(36)>
    <PropertyIdentifier(PropertyIdentifier.EventState)>
    <ReadOnlyProperty(True)>
    Private m_EventState As GenericBacnetProperty(Of EventState)

    <AsnTagNumber(103)>
    <PropertyIdentifier(PropertyIdentifier.Reliability)>
    <ReadOnlyProperty(True)>
    <AsnOptional()>
    Private m_Reliability As GenericBacnetProperty(Of Reliability)

    <AsnTagNumber(81)>
    <PropertyIdentifier(PropertyIdentifier.OutOfService)>
    Private m_OutOfService As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' The units are stored as a raw EngineeringUnits code. The Units property below turns that
    ''' code into a Unit object, and ChangeUnits reads it as the source units for conversion.
    ''' </summary>
    <AsnTagNumber(117)>
    <PropertyIdentifier(PropertyIdentifier.Units)>
    <ReadOnlyProperty(False)>
    Private m_Units As GenericBacnetProperty(Of EngineeringUnits)

    <AsnTagNumber(87)>
    <PropertyIdentifier(PropertyIdentifier.PriorityArray)>
    <AsnOptional()>
    Private m_PriorityArray As GenericBacnetProperty(Of PriorityArray)

    ''' <summary>
    ''' RelinquishDefault, CovIncrement, HighLimit, LowLimit and Deadband are also Single values
    ''' tied to the present value's scale. ChangeUnits leaves their numbers as they are when the
    ''' units change.
    ''' </summary>
    <AsnTagNumber(104)>
    <PropertyIdentifier(PropertyIdentifier.RelinquishDefault)>
    <AsnOptional()>
    Private m_RelinquishDefault As GenericBacnetProperty(Of Single)

    <AsnTagNumber(22)>
    <PropertyIdentifier(PropertyIdentifier.CovIncrement)>
    <AsnOptional()>
    Private m_CovIncrement As GenericBacnetProperty(Of Single)

    <AsnTagNumber(113)>
    <PropertyIdentifier(PropertyIdentifier.TimeDelay)>
    <AsnOptional()>
    Private m_TimeDelay As GenericBacnetProperty(Of UInt32)

    <AsnTagNumber(17)>
    <PropertyIdentifier(PropertyIdentifier.NotificationClass)>
    <AsnOptional()>
    Private m_NotificationClass As GenericBacnetProperty(Of UInt32)

    <AsnTagNumber(45)>
    <PropertyIdentifier(PropertyIdentifier.HighLimit)>
    <AsnOptional()>
    Private m_HighLimit As GenericBacnetProperty(Of Single)

    <AsnTagNumber(59)>
    <PropertyIdentifier(PropertyIdentifier.LowLimit)>
    <AsnOptional()>
    Private m_LowLimit As GenericBacnetProperty(Of Single)

    <AsnTagNumber(25)>
    <PropertyIdentifier(PropertyIdentifier.Deadband)>
    <AsnOptional()>
    Private m_Deadband As GenericBacnetProperty(Of Single)

    <AsnTagNumber(52)>
    <PropertyIdentifier(PropertyIdentifier.LimitEnable)>
    <AsnOptional()>
    Private m_LimitEnable As GenericBacnetProperty(Of BitString(Of LimitEnable))

    <AsnTagNumber(35)>
    <PropertyIdentifier(PropertyIdentifier.EventEnable)>
    <AsnOptional()>
    Private m_EventEnable As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

    <AsnTagNumber(0)>
    <PropertyIdentifier(PropertyIdentifier.AckedTransitions)>
    <AsnOptional()>
    Private m_AckedTransitions As GenericBacnetProperty(Of BitString(Of EventTransitionBits))

    <AsnTagNumber(72)>
    <PropertyIdentifier(PropertyIdentifier.NotifyType)>
    <AsnOptional()>
    Private m_NotifyType As GenericBacnetProperty(Of NotifyType)

    <AsnTagNumber(353)>
    <PropertyIdentifier(PropertyIdentifier.EventDetectionEnable)>
    <AsnOptional()>
    Private m_EventDetectionEnable As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' AsnSequenceOf marks the event time stamps as a repeated list of TimeStamp entries, held in
    ''' an ObjectPropertyCollection instead of a single value.
    ''' </summary>
    <AsnTagNumber(130)>
    <PropertyIdentifier(PropertyIdentifier.EventTimeStamps)>
    <AsnSequenceOf()>
    <AsnOptional()>
    Private m_EventTimeStamps As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))

    ''' <summary>
    ''' ProfileName is the only field here marked ReadOnce. It is also optional.
    ''' </summary>
    <AsnTagNumber(168)>
    <PropertyIdentifier(PropertyIdentifier.ProfileName)>
    <ReadOnce()>
    <AsnOptional()>
    Private m_ProfileName As GenericBacnetProperty(Of String)

#End Region

    ''' <summary>
    ''' Each ...Property accessor returns the wrapper field itself, not its Value, so callers get
    ''' the GenericBacnetProperty object. All of them return Nothing if they are read before
    ''' InitializeProperties has run.
    ''' </summary>
    Public ReadOnly Property PresentValueProperty() As GenericBacnetPropertyWithUnits(Of Single)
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
    Public ReadOnly Property RelinquishDefaultProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_RelinquishDefault
        End Get
    End Property
    Public ReadOnly Property CovIncrementProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_CovIncrement
        End Get
    End Property
    Public ReadOnly Property TimeDelayProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_TimeDelay
        End Get
    End Property
    Public ReadOnly Property NotificationClassProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_NotificationClass
        End Get
    End Property
    Public ReadOnly Property HighLimitProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_HighLimit
        End Get
    End Property
    Public ReadOnly Property LowLimitProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_LowLimit
        End Get
    End Property
    Public ReadOnly Property DeadbandProperty() As GenericBacnetProperty(Of Single)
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

    ''' <summary>
    ''' The getter maps the stored EngineeringUnits code to a Unit through UnitsManager.GetUnit. The
    ''' setter stores only value.Id, so assigning Units changes the label without converting
    ''' PresentValue; a stored 20.0 stays 20.0 under the new units. To rescale the number, call
    ''' ChangeUnits through an IUnitsHolder reference instead. Passing Nothing makes the setter fail
    ''' on value.Id.
    ''' </summary>
    Public Property Units() As Unit Implements IUnitsHolder.Units
        Get
            Return UnitsManager.GetUnit(m_Units.Value)
        End Get
        Set(value As Unit)
            m_Units.Value = value.Id
        End Set
    End Property

    ''' <summary>
    ''' Returns a constant True, so any code that checks this flag treats every analog value as able
    ''' to send change-of-value notifications.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsCovNotifications() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This value accessor and the ones after it read and write the wrapper's Value directly and
    ''' add no checks of their own. They throw NullReferenceException if used before
    ''' InitializeProperties has created the wrappers.
    ''' </summary>
    Public Property PresentValue() As Single
        Get
            Return m_PresentValue.Value
        End Get
        Set(ByVal value As Single)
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
    Public Property OutOfService() As Boolean
        Get
            Return m_OutOfService.Value
        End Get
        Set(ByVal value As Boolean)
            m_OutOfService.Value = value
        End Set
    End Property

    ''' <summary>
    ''' RelinquishDefault sits next to the priority array, but the code does not tie the two
    ''' together. Setting one does not change the other or PresentValue.
    ''' </summary>
    Public Property PriorityArray() As PriorityArray
        Get
            Return m_PriorityArray.Value
        End Get
        Set(ByVal value As PriorityArray)
            m_PriorityArray.Value = value
        End Set
    End Property
    Public Property RelinquishDefault() As Single
        Get
            Return m_RelinquishDefault.Value
        End Get
        Set(ByVal value As Single)
            m_RelinquishDefault.Value = value
        End Set
    End Property

    Public Property CovIncrement() As Single
        Get
            Return m_CovIncrement.Value
        End Get
        Set(ByVal value As Single)
            m_CovIncrement.Value = value
        End Set
    End Property

    Public Property TimeDelay() As UInt32
        Get
            Return m_TimeDelay.Value
        End Get
        Set(ByVal value As UInt32)
            m_TimeDelay.Value = value
        End Set
    End Property

    Public Property NotificationClass() As UInt32
        Get
            Return m_NotificationClass.Value
        End Get
        Set(ByVal value As UInt32)
            m_NotificationClass.Value = value
        End Set
    End Property
    Public Property HighLimit() As Single
        Get
            Return m_HighLimit.Value
        End Get
        Set(ByVal value As Single)
            m_HighLimit.Value = value
        End Set
    End Property
    Public Property LowLimit() As Single
        Get
            Return m_LowLimit.Value
        End Get
        Set(ByVal value As Single)
            m_LowLimit.Value = value
        End Set
    End Property
    Public Property Deadband() As Single
        Get
            Return m_Deadband.Value
        End Get
        Set(ByVal value As Single)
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
    ''' This property has a getter only. The collection object is replaced only through
    ''' EventTimeStampsProperty; otherwise, callers work with the collection that this getter
    ''' returns.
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

    ''' <summary>
    ''' Binds the new object to its owning device and its object identifier. All other setup,
    ''' including the call that leads to InitializeProperties, is left to the base constructor.
    ''' </summary>
    Public Sub New(owner As IDevice, identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)
    End Sub

    ''' <summary>
    ''' The .NET serialization runtime calls this constructor when deserializing, as the
    ''' Serializable attribute requires. It hands info and context to the base class to restore
    ''' state.
    ''' </summary>
    Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Base setup runs first, then one wrapper is created per field. Each wrapper gets Me as its
    ''' owner and a string that repeats its field's name exactly, so renaming a field means changing
    ''' that string too. A new property field must also be created here, or its accessors will hit
    ''' Nothing.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()
        m_PresentValue = New GenericBacnetPropertyWithUnits(Of Single)(Me, "m_PresentValue")
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        m_StatusFlags = New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
        m_EventState = New GenericBacnetProperty(Of EventState)(Me, "m_EventState")
        m_Reliability = New GenericBacnetProperty(Of Reliability)(Me, "m_Reliability")
        m_OutOfService = New GenericBacnetProperty(Of Boolean)(Me, "m_OutOfService")
        m_Units = New GenericBacnetProperty(Of EngineeringUnits)(Me, "m_Units")
        m_PriorityArray = New GenericBacnetProperty(Of Braretix.Network.Data.Bacnet.PriorityArray)(Me, "m_PriorityArray")
        m_RelinquishDefault = New GenericBacnetProperty(Of Single)(Me, "m_RelinquishDefault")
        m_CovIncrement = New GenericBacnetProperty(Of Single)(Me, "m_CovIncrement")
        m_TimeDelay = New GenericBacnetProperty(Of UInt32)(Me, "m_TimeDelay")
        m_NotificationClass = New GenericBacnetProperty(Of UInt32)(Me, "m_NotificationClass")
        m_HighLimit = New GenericBacnetProperty(Of Single)(Me, "m_HighLimit")
        m_LowLimit = New GenericBacnetProperty(Of Single)(Me, "m_LowLimit")
        m_Deadband = New GenericBacnetProperty(Of Single)(Me, "m_Deadband")
        m_LimitEnable = New GenericBacnetProperty(Of BitString(Of LimitEnable))(Me, "m_LimitEnable")
        m_EventEnable = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_EventEnable")
        m_AckedTransitions = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_AckedTransitions")
        m_NotifyType = New GenericBacnetProperty(Of Braretix.Network.Data.Bacnet.NotifyType)(Me, "m_NotifyType")
        m_EventDetectionEnable = New GenericBacnetProperty(Of Boolean)(Me, "m_EventDetectionEnable")
        m_EventTimeStamps = New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))(Me, "m_EventTimeStamps")
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
    End Sub

    ''' <summary>
    ''' Private, so it can only be called through an IUnitsHolder reference. It converts the present
    ''' value from the units currently stored in m_Units to newUnits, narrows the result with CSng,
    ''' and only then stores newUnits. Order matters: ConvertValue reads m_Units.Value as the source
    ''' units, so storing newUnits first would convert from newUnits to newUnits. The label would
    ''' then change while the number stayed the same. Limits, deadband, relinquish default and COV
    ''' increment are not converted.
    ''' </summary>
    Private Sub ChangeUnits(newUnits As EngineeringUnits) Implements IUnitsHolder.ChangeUnits
        ' MUST convert the value first.
        m_PresentValue.Value = CSng(UnitsManager.ConvertValue(m_PresentValue.Value, m_Units.Value, newUnits))
        m_Units.Value = newUnits
    End Sub
End Class
