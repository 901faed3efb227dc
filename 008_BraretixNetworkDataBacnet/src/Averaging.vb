' Holds the state of an averaging object as wrapped BACnet properties. The properties cover the
' minimum, average and maximum of the samples, an optional variance, timestamps for the extremes,
' counts of attempted and valid samples, the referenced source property, and the window size given
' as interval and sample count. Nothing here computes these statistics: every value is only stored
' and exposed through its accessors. As with the other standard objects, InitializeProperties
' creates the wrappers after the base setup, the ...Property accessors return the wrappers, and
' the plain accessors read or write their Value. There is no units handling and no
' SupportsCovNotifications override, so the base class's behaviour applies.
#Region "Usings"

Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet.Asn

#End Region

<Serializable()>
<AsnSequence()>
Public Class Averaging
    Inherits StandardBacnetObject

    ''' <summary>
    ''' The tag numbers follow BACnet property identifier numbering. The fields without AsnOptional
    ''' are the ones not marked optional: minimum, average, maximum, attempted and valid samples,
    ''' the object property reference, and both window settings.
    ''' </summary>
    <AsnTagNumber(136)>
    <PropertyIdentifier(PropertyIdentifier.MinimumValue)>
    Private m_MinimumValue As GenericBacnetProperty(Of Single)

    ''' <summary>
    ''' The timestamps for the minimum and maximum are plain DateTime values. Nothing in this class
    ''' links them to when MinimumValue or MaximumValue was last set.
    ''' </summary>
    <AsnTagNumber(150)>
    <PropertyIdentifier(PropertyIdentifier.MinimumValueTimestamp)>
    <AsnOptional()>
    Private m_MinimumValueTimestamp As GenericBacnetProperty(Of DateTime)

    <AsnTagNumber(125)>
    <PropertyIdentifier(PropertyIdentifier.AverageValue)>
    Private m_AverageValue As GenericBacnetProperty(Of Single)

    <AsnTagNumber(151)>
    <PropertyIdentifier(PropertyIdentifier.VarianceValue)>
    <AsnOptional()>
    Private m_VarianceValue As GenericBacnetProperty(Of Single)

    <AsnTagNumber(135)>
    <PropertyIdentifier(PropertyIdentifier.MaximumValue)>
    Private m_MaximumValue As GenericBacnetProperty(Of Single)

    <AsnTagNumber(149)>
    <PropertyIdentifier(PropertyIdentifier.MaximumValueTimestamp)>
    <AsnOptional()>
    Private m_MaximumValueTimestamp As GenericBacnetProperty(Of DateTime)


    <AsnTagNumber(28)>
    <PropertyIdentifier(PropertyIdentifier.Description)>
    <AsnOptional()>
    Private m_Description As GenericBacnetProperty(Of String)

    <AsnTagNumber(124)>
    <PropertyIdentifier(PropertyIdentifier.AttemptedSamples)>
    Private m_AttemptedSamples As GenericBacnetProperty(Of UInt32)

    <AsnTagNumber(146)>
    <PropertyIdentifier(PropertyIdentifier.ValidSamples)>
    Private m_ValidSamples As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' The reference to the device, object and property that is being sampled. Changing it does not
    ''' reset any of the statistics or counters held here.
    ''' </summary>
    <AsnTagNumber(78)>
    <PropertyIdentifier(PropertyIdentifier.ObjectPropertyReference)>
    Private m_ObjectPropertyReference As GenericBacnetProperty(Of DeviceObjectPropertyReference)

    ''' <summary>
    ''' WindowInterval and WindowSamples are independent UInt32 values; the code does not keep one
    ''' consistent with the other.
    ''' </summary>
    <AsnTagNumber(147)>
    <PropertyIdentifier(PropertyIdentifier.WindowInterval)>
    Private m_WindowInterval As GenericBacnetProperty(Of UInt32)

    <AsnTagNumber(148)>
    <PropertyIdentifier(PropertyIdentifier.WindowSamples)>
    Private m_WindowSamples As GenericBacnetProperty(Of UInt32)

    ''' <summary>
    ''' As in the other standard objects, the profile name is optional and marked ReadOnce.
    ''' </summary>
    <AsnTagNumber(168)>
    <PropertyIdentifier(PropertyIdentifier.ProfileName)>
    <ReadOnce()>
    <AsnOptional()>
    Private m_ProfileName As GenericBacnetProperty(Of String)

    ''' <summary>
    ''' Each ...Property accessor returns the wrapper field itself, not its Value. All of them
    ''' return Nothing if called before InitializeProperties.
    ''' </summary>
    Public ReadOnly Property MinimumValueProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_MinimumValue
        End Get
    End Property
    Public ReadOnly Property MinimumValueTimestampProperty() As GenericBacnetProperty(Of DateTime)
        Get
            Return m_MinimumValueTimestamp
        End Get
    End Property
    Public ReadOnly Property AverageValueProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_AverageValue
        End Get
    End Property
    Public ReadOnly Property VarianceValueProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_VarianceValue
        End Get
    End Property
    Public ReadOnly Property MaximumValueProperty() As GenericBacnetProperty(Of Single)
        Get
            Return m_MaximumValue
        End Get
    End Property
    Public ReadOnly Property MaximumValueTimestampProperty() As GenericBacnetProperty(Of DateTime)
        Get
            Return m_MaximumValueTimestamp
        End Get
    End Property
    Public ReadOnly Property DescriptionProperty() As GenericBacnetProperty(Of String)
        Get
            Return m_Description
        End Get
    End Property
    Public ReadOnly Property AttemptedSamplesProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_AttemptedSamples
        End Get
    End Property
    Public ReadOnly Property ValidSamplesProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_ValidSamples
        End Get
    End Property
    Public ReadOnly Property ObjectPropertyReferenceProperty() As GenericBacnetProperty(Of DeviceObjectPropertyReference)
        Get
            Return m_ObjectPropertyReference
        End Get
    End Property
    Public ReadOnly Property WindowIntervalProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_WindowInterval
        End Get
    End Property
    Public ReadOnly Property WindowSamplesProperty() As GenericBacnetProperty(Of UInt32)
        Get
            Return m_WindowSamples
        End Get
    End Property
    Public ReadOnly Property ProfileNameProperty() As GenericBacnetProperty(Of String)
        Get
            Return m_ProfileName
        End Get
    End Property

    ''' <summary>
    ''' The value accessors apply no cross-checks. MinimumValue can be set above MaximumValue, and
    ''' ValidSamples above AttemptedSamples, without any error. They throw NullReferenceException if
    ''' used before the wrappers exist.
    ''' </summary>
    Public Property MinimumValue() As Single
        Get
            Return m_MinimumValue.Value
        End Get

        Set(value As Single)
            m_MinimumValue.Value = value
        End Set
    End Property

    Public Property MinimumValueTimestamp() As DateTime
        Get
            Return m_MinimumValueTimestamp.Value
        End Get

        Set(value As DateTime)
            m_MinimumValueTimestamp.Value = value
        End Set
    End Property

    Public Property AverageValue() As Single
        Get
            Return m_AverageValue.Value
        End Get

        Set(value As Single)
            m_AverageValue.Value = value
        End Set
    End Property

    Public Property VarianceValue() As Single
        Get
            Return m_VarianceValue.Value
        End Get

        Set(value As Single)
            m_VarianceValue.Value = value
        End Set
    End Property

    Public Property MaximumValue() As Single
        Get
            Return m_MaximumValue.Value
        End Get

        Set(value As Single)
            m_MaximumValue.Value = value
        End Set
    End Property

    Public Property MaximumValueTimestamp() As DateTime
        Get
            Return m_MaximumValueTimestamp.Value
        End Get

        Set(value As DateTime)
            m_MaximumValueTimestamp.Value = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_Description.Value
        End Get

        Set(value As String)
            m_Description.Value = value
        End Set
    End Property

    ''' <summary>
    ''' The sample counters are unsigned, so they cannot hold negative counts. Nothing here
    ''' increments them; whatever fills this object must keep them current.
    ''' </summary>
    Public Property AttemptedSamples() As UInt32
        Get
            Return m_AttemptedSamples.Value
        End Get

        Set(value As UInt32)
            m_AttemptedSamples.Value = value
        End Set
    End Property

    Public Property ValidSamples() As UInt32
        Get
            Return m_ValidSamples.Value
        End Get

        Set(value As UInt32)
            m_ValidSamples.Value = value
        End Set
    End Property

    Public Property ObjectPropertyReference() As DeviceObjectPropertyReference
        Get
            Return m_ObjectPropertyReference.Value
        End Get

        Set(value As DeviceObjectPropertyReference)
            m_ObjectPropertyReference.Value = value
        End Set
    End Property

    Public Property WindowInterval() As UInt32
        Get
            Return m_WindowInterval.Value
        End Get

        Set(value As UInt32)
            m_WindowInterval.Value = value
        End Set
    End Property

    Public Property WindowSamples() As UInt32
        Get
            Return m_WindowSamples.Value
        End Get

        Set(value As UInt32)
            m_WindowSamples.Value = value
        End Set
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
    ''' Binds the object to its owning device and identifier. The base constructor performs the
    ''' remaining setup.
    ''' </summary>
    Public Sub New(owner As IDevice, identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)
    End Sub

    ''' <summary>
    ''' The .NET serialization runtime calls this constructor when deserializing. It passes info and
    ''' context to the base class.
    ''' </summary>
    Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Base setup runs first, then one wrapper is created per field, with Me as owner and a string
    ''' that repeats the field's name exactly. A renamed field needs its string changed too, and a
    ''' new field must be created here or its accessors will hit Nothing.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()
        m_MinimumValue = New GenericBacnetProperty(Of Single)(Me, "m_MinimumValue")
        m_MinimumValueTimestamp = New GenericBacnetProperty(Of DateTime)(Me, "m_MinimumValueTimestamp")
        m_AverageValue = New GenericBacnetProperty(Of Single)(Me, "m_AverageValue")
        m_VarianceValue = New GenericBacnetProperty(Of Single)(Me, "m_VarianceValue")
        m_MaximumValue = New GenericBacnetProperty(Of Single)(Me, "m_MaximumValue")
        m_MaximumValueTimestamp = New GenericBacnetProperty(Of DateTime)(Me, "m_MaximumValueTimestamp")
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        m_AttemptedSamples = New GenericBacnetProperty(Of UInt32)(Me, "m_AttemptedSamples")
        m_ValidSamples = New GenericBacnetProperty(Of UInt32)(Me, "m_ValidSamples")
        m_ObjectPropertyReference = New GenericBacnetProperty(Of DeviceObjectPropertyReference)(Me, "m_ObjectPropertyReference")
        m_WindowInterval = New GenericBacnetProperty(Of UInt32)(Me, "m_WindowInterval")
        m_WindowSamples = New GenericBacnetProperty(Of UInt32)(Me, "m_WindowSamples")
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
    End Sub
End Class
