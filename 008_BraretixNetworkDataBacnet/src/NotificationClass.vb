Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet.Asn

''' <summary>
''' A Notification Class object defines information about how to distribute event notifications through-out the system. It is used to provide three levels of priority when distributing notifications of transitions to any of the offnormal conditions, and one level of priority when distributing notifications of transition back to normal. (The priority levels are defined per Notification Class, not per destination.) For each combination of initiating device and event type there is a priority for reporting transitions to each of the offnormal states and another priority for the transition to the normal state. In addition, for each combination of device, event type, and transition, there is a list of destinations to which an event notification is sent and a condition by which it is sent.
''' </summary>
<Serializable(), AsnSequence()>
Public Class NotificationClass
    Inherits StandardBacnetObject

#Region "Property Fields"

    <AsnOptional(), AsnTagNumber(28), PropertyIdentifier(PropertyIdentifier.Description), ReadOnlyProperty(False)> _
    Private m_Description As GenericBacnetProperty(Of String)
    <AsnTagNumber(17), PropertyIdentifier(PropertyIdentifier.NotificationClass)> _
    Private m_NotificationClass As GenericBacnetProperty(Of UInt32)
    ''' <summary>
    ''' AsnArray(3) gives the priority property a fixed element count of three on the wire.
    ''' </summary>
    <AsnTagNumber(86), PropertyIdentifier(PropertyIdentifier.Priority), AsnArray(3)> _
    Private m_Priority As GenericBacnetProperty(Of UInt32)
    ''' <summary>
    ''' AckRequired uses the same transition bit set as the event enable and acked transitions of
    ''' the other object types.
    ''' </summary>
    <AsnTagNumber(1), PropertyIdentifier(PropertyIdentifier.AckRequired)> _
    Private m_AckRequired As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
    ''' <summary>
    ''' The recipient list is a sequence of Destination entries. Being AsnSequenceOf, it may hold
    ''' any number of them.
    ''' </summary>
    <AsnTagNumber(102), PropertyIdentifier(PropertyIdentifier.RecipientList), AsnSequenceOf()> _
    Private m_RecipientList As GenericBacnetProperty(Of ObjectPropertyCollection(Of Braretix.Network.Data.Bacnet.Destination))
    ''' <summary>
    ''' The profile name is optional and marked ReadOnce.
    ''' </summary>
    <AsnOptional(), AsnTagNumber(168), PropertyIdentifier(PropertyIdentifier.ProfileName), ReadOnce()> _
    Private m_ProfileName As GenericBacnetProperty(Of String)

#End Region

#Region "Properties"

    Public ReadOnly Property DescriptionProperty As GenericBacnetProperty(Of String)
        Get
            Return m_Description
        End Get
    End Property

    Public ReadOnly Property NotificationClassProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_NotificationClass
        End Get
    End Property

    Public ReadOnly Property PriorityProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_Priority
        End Get
    End Property

    Public ReadOnly Property AckRequiredProperty As GenericBacnetProperty(Of BitString(Of EventTransitionBits))
        Get
            Return m_AckRequired
        End Get
    End Property

    Public ReadOnly Property RecipientListProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of Destination))
        Get
            Return m_RecipientList
        End Get
    End Property

    Public ReadOnly Property ProfileNameProperty As GenericBacnetProperty(Of String)
        Get
            Return m_ProfileName
        End Get
    End Property

    Public Property Description As String
        Get
            Return m_Description.Value
        End Get
        Set(value As String)
            m_Description.Value = value
        End Set
    End Property

    ''' <summary>
    ''' This property reads and writes the notification class number held in m_NotificationClass.
    ''' </summary>
    Public Property p As UInt32
        Get
            Return m_NotificationClass.Value
        End Get
        Set(value As UInt32)
            m_NotificationClass.Value = value
        End Set
    End Property

    Public Property Priority As UInt32
        Get
            Return m_Priority.Value
        End Get
        Set(value As UInt32)
            m_Priority.Value = value
        End Set
    End Property

    Public Property AckRequired As BitString(Of EventTransitionBits)
        Get
            Return m_AckRequired.Value
        End Get
        Set(value As BitString(Of EventTransitionBits))
            m_AckRequired.Value = value
        End Set
    End Property

    ''' <summary>
    ''' There is no setter. The list instance is replaced only through RecipientListProperty.Value.
    ''' </summary>
    Public ReadOnly Property RecipientList As ObjectPropertyCollection(Of Destination)
        Get
            Return m_RecipientList.Value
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

    Public Sub New(owner As IDevice, identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)
    End Sub

    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Base properties are set up first, then one wrapper per field. Each string matches its field
    ''' name.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        m_NotificationClass = New GenericBacnetProperty(Of UInt32)(Me, "m_NotificationClass")
        m_Priority = New GenericBacnetProperty(Of UInt32)(Me, "m_Priority")
        m_AckRequired = New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_AckRequired")
        m_RecipientList = New GenericBacnetProperty(Of ObjectPropertyCollection(Of Destination))(Me, "m_RecipientList")
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
    End Sub

End Class
