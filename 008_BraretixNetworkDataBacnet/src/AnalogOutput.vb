' Represents an analog output object as a set of wrapped property fields, where attributes on each
' field give its property identifier, encoding tag number, whether it is optional and whether it
' is writable. The fields are only assigned in the InitializeProperties override, so every
' accessor relies on that method having run before use. Each typed property reads or writes the
' Value of its wrapper, while the matching *Property accessor hands out the wrapper object itself.
' Units are stored as an EngineeringUnits value and mapped to a Unit through UnitsManager. The
' IUnitsHolder.ChangeUnits path converts PresentValue before it switches the stored units.
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties

''' <summary>
''' AsnSequence marks the class for sequence-style encoding of its tagged fields. DefaultProperty
''' names PresentValue as the default property for System.ComponentModel consumers such as property
''' grids.
''' </summary>
<Serializable, AsnSequence(), System.ComponentModel.DefaultProperty("PresentValue")>
Public Class AnalogOutput
    Inherits StandardBacnetObject
    Implements IUnitsHolder
    #Region " Properties definitions "
    ''' <summary>
    ''' PresentValue is the only field held in the GenericBacnetPropertyWithUnits wrapper; every
    ''' other field uses the plain GenericBacnetProperty. Only four fields carry
    ''' ReadOnlyProperty(False): this one, Description, OutOfService and CovIncrement.
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.PresentValue), ReadOnlyProperty(False), AsnTagNumber(85)> Private m_PresentValue As GenericBacnetPropertyWithUnits(Of Single) 
    ''' <summary>
    ''' Fields marked AsnOptional may be absent from the object. Seven fields carry no such mark:
    ''' PresentValue, StatusFlags, EventState, OutOfService, Units, PriorityArray and
    ''' RelinquishDefault.
    ''' </summary>
    <AsnTagNumber(28), ReadOnlyProperty(False), AsnOptional(), PropertyIdentifier(PropertyIdentifier.Description)> Private m_Description As GenericBacnetProperty(Of String) 
    <AsnTagNumber(31), PropertyIdentifier(PropertyIdentifier.DeviceType), AsnOptional()> Private m_DeviceType As GenericBacnetProperty(Of String) 
    <AsnTagNumber(111), PropertyIdentifier(PropertyIdentifier.StatusFlags)> Private m_StatusFlags As GenericBacnetProperty(Of BitString(Of StatusFlags)) 
    <AsnTagNumber(36), PropertyIdentifier(PropertyIdentifier.EventState)> Private m_EventState As GenericBacnetProperty(Of EventState) 
    <AsnOptional(), AsnTagNumber(103), PropertyIdentifier(PropertyIdentifier.Reliability)> Private m_Reliability As GenericBacnetProperty(Of Reliability) 
    <PropertyIdentifier(PropertyIdentifier.OutOfService), ReadOnlyProperty(False), AsnTagNumber(81)> Private m_OutOfService As GenericBacnetProperty(Of Boolean) 
    ''' <summary>
    ''' Holds the raw EngineeringUnits value. The Units property and ChangeUnits both read and write
    ''' through this field, so it is the single record of which units PresentValue is expressed in.
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.Units), AsnTagNumber(117)> Private m_Units As GenericBacnetProperty(Of EngineeringUnits) 
    <AsnTagNumber(69), PropertyIdentifier(PropertyIdentifier.MinPresValue), AsnOptional()> Private m_MinPresValue As GenericBacnetProperty(Of Single) 
    <PropertyIdentifier(PropertyIdentifier.MaxPresValue), AsnOptional(), AsnTagNumber(65)> Private m_MaxPresValue As GenericBacnetProperty(Of Single) 
    <AsnTagNumber(106), PropertyIdentifier(PropertyIdentifier.Resolution), AsnOptional()> Private m_Resolution As GenericBacnetProperty(Of Single) 
    ''' <summary>
    ''' PriorityArray and RelinquishDefault are both required (not AsnOptional) and neither is
    ''' writable through a ReadOnlyProperty(False) mark.
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.PriorityArray), AsnTagNumber(87)> Private m_PriorityArray As GenericBacnetProperty(Of PriorityArray) 
    <AsnTagNumber(104), PropertyIdentifier(PropertyIdentifier.RelinquishDefault)> Private m_RelinquishDefault As GenericBacnetProperty(Of Single) 
    <PropertyIdentifier(PropertyIdentifier.CovIncrement), AsnOptional(), AsnTagNumber(22), ReadOnlyProperty(False)> Private m_CovIncrement As GenericBacnetProperty(Of Single) 
    <PropertyIdentifier(PropertyIdentifier.TimeDelay), AsnTagNumber(113), AsnOptional()> Private m_TimeDelay As GenericBacnetProperty(Of UInt32) 
    <PropertyIdentifier(PropertyIdentifier.NotificationClass), AsnTagNumber(17), AsnOptional()> Private m_NotificationClass As GenericBacnetProperty(Of UInt32) 
    <PropertyIdentifier(PropertyIdentifier.HighLimit), AsnOptional(), AsnTagNumber(45)> Private m_HighLimit As GenericBacnetProperty(Of Single) 
    <AsnTagNumber(59), AsnOptional(), PropertyIdentifier(PropertyIdentifier.LowLimit)> Private m_LowLimit As GenericBacnetProperty(Of Single) 
    <AsnOptional(), AsnTagNumber(25), PropertyIdentifier(PropertyIdentifier.Deadband)> Private m_Deadband As GenericBacnetProperty(Of Single) 
    <AsnTagNumber(52), PropertyIdentifier(PropertyIdentifier.LimitEnable), AsnOptional()> Private m_LimitEnable As GenericBacnetProperty(Of BitString(Of LimitEnable)) 
    <AsnOptional(), PropertyIdentifier(PropertyIdentifier.EventEnable), AsnTagNumber(35)> Private m_EventEnable As GenericBacnetProperty(Of BitString(Of EventTransitionBits)) 
    <PropertyIdentifier(PropertyIdentifier.AckedTransitions), AsnTagNumber(0), AsnOptional()> Private m_AckedTransitions As GenericBacnetProperty(Of BitString(Of EventTransitionBits)) 
    <AsnTagNumber(72), PropertyIdentifier(PropertyIdentifier.NotifyType), AsnOptional()> Private m_NotifyType As GenericBacnetProperty(Of NotifyType) 
    <PropertyIdentifier(PropertyIdentifier.EventDetectionEnable), AsnTagNumber(353), AsnOptional()> Private m_EventDetectionEnable As GenericBacnetProperty(Of Boolean) 
    ''' <summary>
    ''' This is the only field marked AsnSequenceOf, because its value is a collection of TimeStamp
    ''' entries rather than a single value.
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.EventTimeStamps), AsnTagNumber(130), AsnOptional(), AsnSequenceOf()> Private m_EventTimeStamps As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp)) 
    ''' <summary>
    ''' This is the only field that carries the ReadOnce attribute.
    ''' </summary>
    <AsnOptional(), AsnTagNumber(168), ReadOnce(), PropertyIdentifier(PropertyIdentifier.ProfileName)> Private m_ProfileName As GenericBacnetProperty(Of String) 

    ''' <summary>
    ''' Each *Property accessor returns the wrapper field itself rather than its Value. That gives
    ''' callers the property object with its owner and name. The result is Nothing if
    ''' InitializeProperties has not yet run.
    ''' </summary>
    Public ReadOnly Property PresentValueProperty As GenericBacnetPropertyWithUnits(Of Single)
        Get
            Return Me.m_PresentValue
        End Get
    End Property

    Public ReadOnly Property DescriptionProperty As GenericBacnetProperty(Of String)
        Get
            Return Me.m_Description
        End Get
    End Property

    Public ReadOnly Property DeviceTypeProperty As GenericBacnetProperty(Of String)
        Get
            Return Me.m_DeviceType
        End Get
    End Property

    Public ReadOnly Property StatusFlagsProperty As GenericBacnetProperty(Of BitString(Of StatusFlags))
        Get
            Return Me.m_StatusFlags
        End Get
    End Property

    Public ReadOnly Property EventStateProperty As GenericBacnetProperty(Of EventState)
        Get
            Return Me.m_EventState
        End Get
    End Property

    Public ReadOnly Property ReliabilityProperty As GenericBacnetProperty(Of Reliability)
        Get
            Return Me.m_Reliability
        End Get
    End Property

    Public ReadOnly Property OutOfServiceProperty As GenericBacnetProperty(Of Boolean)
        Get
            Return Me.m_OutOfService
        End Get
    End Property

    Public ReadOnly Property UnitsProperty As GenericBacnetProperty(Of EngineeringUnits)
        Get
            Return Me.m_Units
        End Get
    End Property

    Public ReadOnly Property MinPresValueProperty As GenericBacnetProperty(Of Single)
        Get
            Return Me.m_MinPresValue
        End Get
    End Property

    Public ReadOnly Property MaxPresValueProperty As GenericBacnetProperty(Of Single)
        Get
            Return Me.m_MaxPresValue
        End Get
    End Property

    Public ReadOnly Property ResolutionProperty As GenericBacnetProperty(Of Single)
        Get
            Return Me.m_Resolution
        End Get
    End Property

    Public ReadOnly Property PriorityArrayProperty As GenericBacnetProperty(Of PriorityArray)
        Get
            Return Me.m_PriorityArray
        End Get
    End Property

    Public ReadOnly Property RelinquishDefaultProperty As GenericBacnetProperty(Of Single)
        Get
            Return Me.m_RelinquishDefault
        End Get
    End Property

    Public ReadOnly Property CovIncrementProperty As GenericBacnetProperty(Of Single)
        Get
            Return Me.m_CovIncrement
        End Get
    End Property

    Public ReadOnly Property TimeDelayProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return Me.m_TimeDelay
        End Get
    End Property

    Public ReadOnly Property NotificationClassProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return Me.m_NotificationClass
        End Get
    End Property

    Public ReadOnly Property HighLimitProperty As GenericBacnetProperty(Of Single)
        Get
            Return Me.m_HighLimit
        End Get
    End Property

    Public ReadOnly Property LowLimitProperty As GenericBacnetProperty(Of Single)
        Get
            Return Me.m_LowLimit
        End Get
    End Property

    Public ReadOnly Property DeadbandProperty As GenericBacnetProperty(Of Single)
        Get
            Return Me.m_Deadband
        End Get
    End Property

    Public ReadOnly Property LimitEnableProperty As GenericBacnetProperty(Of BitString(Of LimitEnable))
        Get
            Return Me.m_LimitEnable
        End Get
    End Property

    Public ReadOnly Property EventEnableProperty As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            Return Me.m_EventEnable
        End Get
    End Property

    Public ReadOnly Property AckedTransitionsProperty As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            Return Me.m_AckedTransitions
        End Get
    End Property

    Public ReadOnly Property NotifyTypeProperty As GenericBacnetProperty(Of NotifyType)
        Get
            Return Me.m_NotifyType
        End Get
    End Property

    Public ReadOnly Property EventDetectionEnableProperty As GenericBacnetProperty(Of Boolean)
        Get
            Return Me.m_EventDetectionEnable
        End Get
    End Property

    Public ReadOnly Property EventTimeStampsProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))
        Get
            Return Me.m_EventTimeStamps
        End Get
    End Property

    Public ReadOnly Property ProfileNameProperty As GenericBacnetProperty(Of String)
        Get
            Return Me.m_ProfileName
        End Get
    End Property

    ''' <summary>
    ''' Getter and setter convert between the stored EngineeringUnits value and a Unit object: the
    ''' getter looks the unit up through UnitsManager.GetUnit, and the setter stores the unit's Id.
    ''' Setting Units here only relabels the value and leaves PresentValue unchanged; ChangeUnits is
    ''' the path that also converts the number.
    ''' </summary>
    Public Property Units As Unit Implements IUnitsHolder.Units
        Get
            Return UnitsManager.GetUnit(Me.m_Units.Value)
        End Get
        Set(ByVal value As Unit)
            Me.m_Units.Value = value.Id
        End Set
    End Property

    ''' <summary>
    ''' Always returns True, so this object type reports support for change-of-value notifications
    ''' regardless of its state.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsCovNotifications As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Passes the value straight to the wrapper. This class makes no check against MinPresValue,
    ''' MaxPresValue or Resolution on either get or set.
    ''' </summary>
    Public Property PresentValue As Single
        Get
            Return Me.m_PresentValue.Value
        End Get
        Set(ByVal value As Single)
            Me.m_PresentValue.Value = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return Me.m_Description.Value
        End Get
        Set(ByVal value As String)
            Me.m_Description.Value = value
        End Set
    End Property

    Public Property DeviceType As String
        Get
            Return Me.m_DeviceType.Value
        End Get
        Set(ByVal value As String)
            Me.m_DeviceType.Value = value
        End Set
    End Property

    ''' <summary>
    ''' StatusFlags, LimitEnable, EventEnable and AckedTransitions each hold a BitString typed by
    ''' its own flag enum. The setters therefore replace the whole bit string rather than individual
    ''' bits.
    ''' </summary>
    Public Property StatusFlags As BitString(Of StatusFlags)
        Get
            Return Me.m_StatusFlags.Value
        End Get
        Set(ByVal value As BitString(Of StatusFlags))
            Me.m_StatusFlags.Value = value
        End Set
    End Property

    Public Property EventState As EventState
        Get
            Return Me.m_EventState.Value
        End Get
        Set(ByVal value As EventState)
            Me.m_EventState.Value = value
        End Set
    End Property

    Public Property Reliability As Reliability
        Get
            Return Me.m_Reliability.Value
        End Get
        Set(ByVal value As Reliability)
            Me.m_Reliability.Value = value
        End Set
    End Property

    Public Property OutOfService As Boolean
        Get
            Return Me.m_OutOfService.Value
        End Get
        Set(ByVal value As Boolean)
            Me.m_OutOfService.Value = value
        End Set
    End Property

    Public Property MinPresValue As Single
        Get
            Return Me.m_MinPresValue.Value
        End Get
        Set(ByVal value As Single)
            Me.m_MinPresValue.Value = value
        End Set
    End Property

    Public Property MaxPresValue As Single
        Get
            Return Me.m_MaxPresValue.Value
        End Get
        Set(ByVal value As Single)
            Me.m_MaxPresValue.Value = value
        End Set
    End Property

    Public Property Resolution As Single
        Get
            Return Me.m_Resolution.Value
        End Get
        Set(ByVal value As Single)
            Me.m_Resolution.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or replaces the whole PriorityArray object held by the wrapper. RelinquishDefault is
    ''' kept as a separate Single field beside it.
    ''' </summary>
    Public Property PriorityArray As PriorityArray
        Get
            Return Me.m_PriorityArray.Value
        End Get
        Set(ByVal value As PriorityArray)
            Me.m_PriorityArray.Value = value
        End Set
    End Property

    Public Property RelinquishDefault As Single
        Get
            Return Me.m_RelinquishDefault.Value
        End Get
        Set(ByVal value As Single)
            Me.m_RelinquishDefault.Value = value
        End Set
    End Property

    ''' <summary>
    ''' CovIncrement is a plain Single with no link to the stored units, so ChangeUnits leaves it as
    ''' it is.
    ''' </summary>
    Public Property CovIncrement As Single
        Get
            Return Me.m_CovIncrement.Value
        End Get
        Set(ByVal value As Single)
            Me.m_CovIncrement.Value = value
        End Set
    End Property

    ''' <summary>
    ''' TimeDelay and NotificationClass are unsigned 32-bit values. Negative numbers cannot be
    ''' assigned to them without an explicit conversion.
    ''' </summary>
    Public Property TimeDelay As UInt32
        Get
            Return Me.m_TimeDelay.Value
        End Get
        Set(ByVal value As UInt32)
            Me.m_TimeDelay.Value = value
        End Set
    End Property

    Public Property NotificationClass As UInt32
        Get
            Return Me.m_NotificationClass.Value
        End Get
        Set(ByVal value As UInt32)
            Me.m_NotificationClass.Value = value
        End Set
    End Property

    ''' <summary>
    ''' HighLimit, LowLimit and Deadband are plain Single fields. Like MinPresValue, MaxPresValue
    ''' and RelinquishDefault, they are not rescaled when ChangeUnits converts PresentValue.
    ''' </summary>
    Public Property HighLimit As Single
        Get
            Return Me.m_HighLimit.Value
        End Get
        Set(ByVal value As Single)
            Me.m_HighLimit.Value = value
        End Set
    End Property

    Public Property LowLimit As Single
        Get
            Return Me.m_LowLimit.Value
        End Get
        Set(ByVal value As Single)
            Me.m_LowLimit.Value = value
        End Set
    End Property

    Public Property Deadband As Single
        Get
            Return Me.m_Deadband.Value
        End Get
        Set(ByVal value As Single)
            Me.m_Deadband.Value = value
        End Set
    End Property

    Public Property LimitEnable As BitString(Of LimitEnable)
        Get
            Return Me.m_LimitEnable.Value
        End Get
        Set(ByVal value As BitString(Of LimitEnable))
            Me.m_LimitEnable.Value = value
        End Set
    End Property

    Public Property EventEnable As BitString(Of EventTransitionBits)
        Get
            Return Me.m_EventEnable.Value
        End Get
        Set(ByVal value As BitString(Of EventTransitionBits))
            Me.m_EventEnable.Value = value
        End Set
    End Property

    Public Property AckedTransitions As BitString(Of EventTransitionBits)
        Get
            Return Me.m_AckedTransitions.Value
        End Get
        Set(ByVal value As BitString(Of EventTransitionBits))
            Me.m_AckedTransitions.Value = value
        End Set
    End Property

    Public Property NotifyType As NotifyType
        Get
            Return Me.m_NotifyType.Value
        End Get
        Set(ByVal value As NotifyType)
            Me.m_NotifyType.Value = value
        End Set
    End Property

    Public Property EventDetectionEnable As Boolean
        Get
            Return Me.m_EventDetectionEnable.Value
        End Get
        Set(ByVal value As Boolean)
            Me.m_EventDetectionEnable.Value = value
        End Set
    End Property

    ''' <summary>
    ''' This is the only typed property with no setter. Callers get the collection from the wrapper
    ''' and change its contents in place, while the collection instance itself can only be replaced
    ''' through EventTimeStampsProperty.
    ''' </summary>
    Public ReadOnly Property EventTimeStamps As ObjectPropertyCollection(Of TimeStamp)
        Get
            Return Me.m_EventTimeStamps.Value
        End Get
    End Property

    ''' <summary>
    ''' ProfileName has a public setter here even though its field is marked ReadOnce. Any
    ''' restriction that attribute implies is not applied by this property.
    ''' </summary>
    Public Property ProfileName As String
        Get
            Return Me.m_ProfileName.Value
        End Get
        Set(ByVal value As String)
            Me.m_ProfileName.Value = value
        End Set
    End Property

    #End Region

    ''' <summary>
    ''' Creates an object bound to the owning device and its object identifier, both handed
    ''' unchanged to the base constructor. All field setup happens in the base and in the
    ''' InitializeProperties override.
    ''' </summary>
    Public Sub New(owner As Braretix.Network.Data.IDevice, identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)

    End Sub

    ''' <summary>
    ''' Deserialization constructor required by the Serializable pattern. It forwards the
    ''' SerializationInfo and StreamingContext to the base without reading anything in this class.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)

    End Sub

    ''' <summary>
    ''' Creates one wrapper per declared field, each with Me as its owner and a name string that is
    ''' the field's name verbatim. If a field is renamed, its string must be changed with it or the
    ''' two will no longer agree.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        ' Calls the base first, so the inherited properties are set up before this class adds its
        ' own.
        MyBase.InitializeProperties()
        ' The only field built with the units-aware wrapper, matching its declaration. Swapping
        ' this for the plain wrapper would not match the declared field type and would not
        ' compile.
        Me.m_PresentValue = New GenericBacnetPropertyWithUnits(Of Single)(Me, "m_PresentValue")
        Me.m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        Me.m_DeviceType = New GenericBacnetProperty(Of String)(Me, "m_DeviceType")
        Me.m_StatusFlags = New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
        Me.m_EventState = New GenericBacnetProperty(Of EventState)(Me, "m_EventState")
        Me.m_Reliability = New GenericBacnetProperty(Of Reliability)(Me, "m_Reliability")
        Me.m_OutOfService = New GenericBacnetProperty(Of Boolean)(Me, "m_OutOfService")
        Me.m_Units = New GenericBacnetProperty(Of EngineeringUnits)(Me, "m_Units")
        Me.m_MinPresValue = New GenericBacnetProperty(Of Single)(Me, "m_MinPresValue")
        Me.m_MaxPresValue = New GenericBacnetProperty(Of Single)(Me, "m_MaxPresValue")
        Me.m_Resolution = New GenericBacnetProperty(Of Single)(Me, "m_Resolution")
        Me.m_PriorityArray = New GenericBacnetProperty(Of PriorityArray)(Me, "m_PriorityArray")
        Me.m_RelinquishDefault = New GenericBacnetProperty(Of Single)(Me, "m_RelinquishDefault")
        Me.m_CovIncrement = New GenericBacnetProperty(Of Single)(Me, "m_CovIncrement")
        Me.m_TimeDelay = New GenericBacnetProperty(Of UInt32)(Me, "m_TimeDelay")
        Me.m_NotificationClass = New GenericBacnetProperty(Of UInt32)(Me, "m_NotificationClass")
        Me.m_HighLimit = New GenericBacnetProperty(Of Single)(Me, "m_HighLimit")
        Me.m_LowLimit = New GenericBacnetProperty(Of Single)(Me, "m_LowLimit")
        Me.m_Deadband = New GenericBacnetProperty(Of Single)(Me, "m_Deadband")
        Me.m_LimitEnable = New GenericBacnetProperty(Of BitString(Of LimitEnable))(Me, "m_LimitEnable")
        Me.m_EventEnable = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_EventEnable")
        Me.m_AckedTransitions = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_AckedTransitions")
        Me.m_NotifyType = New GenericBacnetProperty(Of NotifyType)(Me, "m_NotifyType")
        Me.m_EventDetectionEnable = New GenericBacnetProperty(Of Boolean)(Me, "m_EventDetectionEnable")
        ' The wrapper is created here, but no collection is assigned to its Value in this class.
        ' EventTimeStamps returns whatever the wrapper holds.
        Me.m_EventTimeStamps = New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeStamp))(Me, "m_EventTimeStamps")
        Me.m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")

    End Sub


    ''' <summary>
    ''' This is a private explicit implementation, so it can only be reached through an IUnitsHolder
    ''' reference. It converts PresentValue from the currently stored units to newUnits and then
    ''' stores newUnits. The order matters: ConvertValue must see the old m_Units.Value as its
    ''' source, and storing newUnits first would convert from newUnits to newUnits. For example,
    ''' with PresentValue 20 and a conversion that yields 68, PresentValue becomes 68 and only then
    ''' do the units change.
    ''' </summary>
    Private Sub IUnitsHolder_ChangeUnits(newUnits As EngineeringUnits) Implements IUnitsHolder.ChangeUnits
        ' ConvertValue's result is narrowed back to Single with CSng, so any extra precision from
        ' the conversion is lost when it is stored.
        Me.m_PresentValue.Value = CSng(UnitsManager.ConvertValue(Me.m_PresentValue.Value, Me.m_Units.Value, newUnits))
        ' Only PresentValue is converted. Limits, deadband, COV increment, relinquish default and
        ' the priority array keep their old numbers under the new units.
        Me.m_Units.Value = newUnits
    End Sub
End Class
