' Models the request and response of the get-enrollment-summary exchange: a request made of
' filters, a response holding a list of entries, and the entry and priority-range types they nest.
' Each class keeps its fields as GenericBacnetProperty holders, built with the owning object and a
' name. Attributes give each field's member order or context tag and say which fields are
' optional. Every field is exposed twice: once as the holder itself through a ...Property
' accessor, and once as a plain property that reads or writes the holder's Value.
Imports System.ComponentModel
Imports Braretix.Network.Data.Bacnet.Asn


#Region " GetEnrollmentSummary "

''' <summary>
''' One summary row: an object with its event type, event state and priority, plus an optional
''' notification class. Fields are placed by AsnMemberOrder 0 to 4 rather than by context tag, and
''' each one also names the PropertyIdentifier it stands for.
''' </summary>
<AsnSequence()> _
Public Class EnrollmentSummaryEntry

    Inherits BacnetObject

#Region " Attributes "

    <PropertyIdentifier(PropertyIdentifier.ObjectIdentifier), AsnMemberOrder(0)> _
    Private m_ObjectIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_ObjectIdentifier")
    <PropertyIdentifier(PropertyIdentifier.EventType), AsnMemberOrder(1)> _
    Private m_EventType As New GenericBacnetProperty(Of EventType)(Me, "m_EventType")
    <PropertyIdentifier(PropertyIdentifier.EventState), AsnMemberOrder(2)> _
    Private m_EventState As New GenericBacnetProperty(Of EventState)(Me, "m_EventState")
    ''' <summary>
    ''' Priority is a Byte, so any value from 0 to 255 can be stored, and nothing here checks a
    ''' narrower range.
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.Priority), AsnMemberOrder(3)> _
    Private m_Priority As New GenericBacnetProperty(Of Byte)(Me, "m_Priority")
    ''' <summary>
    ''' This is the only field of the entry marked AsnOptional; the other four carry no such mark.
    ''' </summary>
    <PropertyIdentifier(PropertyIdentifier.NotificationClass), AsnOptional(), AsnMemberOrder(4)> _
    Private m_NotificationClass As New GenericBacnetProperty(Of UInteger)(Me, "m_NotificationClass")

#End Region

#Region " Properties "

    ''' <summary>
    ''' The holder accessors return the GenericBacnetProperty itself, for callers that need more
    ''' than its value, such as the IsNull flag that ReadPropertyResult uses to mark an absent
    ''' field.
    ''' </summary>
    Public ReadOnly Property ObjectIdentifierProperty() As GenericBacnetProperty(Of ObjectIdentifier)
        Get
            Return m_ObjectIdentifier
        End Get
    End Property

    Public ReadOnly Property EventTypeProperty() As GenericBacnetProperty(Of EventType)
        Get
            Return m_EventType
        End Get
    End Property


    Public ReadOnly Property EventStateProperty() As GenericBacnetProperty(Of EventState)
        Get
            Return m_EventState
        End Get
    End Property

    Public ReadOnly Property PriorityProperty() As GenericBacnetProperty(Of Byte)
        Get
            Return m_Priority
        End Get
    End Property


    Public ReadOnly Property NotificationClassProperty() As GenericBacnetProperty(Of UInteger)
        Get
            Return m_NotificationClass
        End Get
    End Property

#End Region

#Region " Wrappers "

    ''' <summary>
    ''' The wrappers pass straight through to the holder's Value with no checks or conversion.
    ''' Reading an optional field this way gives whatever Value holds when nothing was set, so test
    ''' the holder where presence matters.
    ''' </summary>
    Public Property ObjectIdentifier() As ObjectIdentifier
        Get
            Return m_ObjectIdentifier.Value
        End Get
        Set(ByVal value As ObjectIdentifier)
            m_ObjectIdentifier.Value = value
        End Set
    End Property

    Public Property EventType() As EventType
        Get
            Return m_EventType.Value
        End Get
        Set(ByVal value As EventType)
            m_EventType.Value = value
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

    Public Property Priority() As Byte
        Get
            Return m_Priority.Value
        End Get
        Set(ByVal value As Byte)
            m_Priority.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Its wrapper looks the same as those of the required fields, so absence can be seen only
    ''' through NotificationClassProperty.
    ''' </summary>
    Public Property NotificationClass() As UInteger
        Get
            Return m_NotificationClass.Value
        End Get
        Set(ByVal value As UInteger)
            m_NotificationClass.Value = value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' A pair of priorities bounding the request's priority filter: context tag 0 for the minimum and
''' tag 1 for the maximum. Neither field is marked optional.
''' </summary>
<AsnSequence()> _
Public Class EnrollmentSummaryPriorityFilter

    Inherits BacnetObject

#Region " Attributes "

    <AsnTagNumber(0)> _
    Private m_MinPriority As New GenericBacnetProperty(Of Byte)(Me, "m_MinPriority")
    <AsnTagNumber(1)> _
    Private m_MaxPriority As New GenericBacnetProperty(Of Byte)(Me, "m_MaxPriority")

#End Region

#Region " Properties "

    Public ReadOnly Property MinPriorityProperty() As GenericBacnetProperty(Of Byte)
        Get
            Return m_MinPriority
        End Get
    End Property

    Public ReadOnly Property MaxPriorityProperty() As GenericBacnetProperty(Of Byte)
        Get
            Return m_MaxPriority
        End Get
    End Property

#End Region

#Region " Wrappers "

    ''' <summary>
    ''' Both setters store any Byte independently, and nothing compares MinPriority with
    ''' MaxPriority, so a minimum of 200 with a maximum of 10 is kept as given.
    ''' </summary>
    Public Property MinPriority() As Byte
        Get
            Return m_MinPriority.Value
        End Get
        Set(ByVal value As Byte)
            m_MinPriority.Value = value
        End Set
    End Property

    Public Property MaxPriority() As Byte
        Get
            Return m_MaxPriority.Value
        End Get
        Set(ByVal value As Byte)
            m_MaxPriority.Value = value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Filters for choosing which event enrollments to summarize. Only the acknowledgment filter at tag
''' 0 is required; tags 1 to 5 are each marked optional, so a request may carry the first field
''' alone.
''' </summary>
<AsnSequence()> _
Public Class GetEnrollmentSummaryServiceRequest

    Inherits BacnetObject

#Region " Attributes "

    <AsnTagNumber(0)> _
    Private m_AcknowledgmentFilter As New GenericBacnetProperty(Of AlarmAcknowledgmentState)(Me, "m_AcknowledgmentFilter")
    <AsnOptional(), AsnTagNumber(1)> _
    Private m_EnrollmentFilter As New GenericBacnetProperty(Of RecipientProcess)(Me, "m_EnrollmentFilter")
    <AsnOptional(), AsnTagNumber(2)> _
    Private m_EventStateFilter As New GenericBacnetProperty(Of EnrollmentSummaryEventStateFilter)(Me, "m_EventStateFilter")
    <AsnOptional(), AsnTagNumber(3)> _
    Private m_EventTypeFilter As New GenericBacnetProperty(Of EventType)(Me, "m_EventTypeFilter")
    ''' <summary>
    ''' This is a nested sequence: the priority range is a whole EnrollmentSummaryPriorityFilter
    ''' object, not two bytes held on this class.
    ''' </summary>
    <AsnOptional(), AsnTagNumber(4)> _
    Private m_PriorityFilter As New GenericBacnetProperty(Of EnrollmentSummaryPriorityFilter)(Me, "m_PriorityFilter")
    <AsnOptional(), AsnTagNumber(5)> _
    Private m_NotificationClassFilter As New GenericBacnetProperty(Of UInteger)(Me, "m_NotificationClassFilter")

#End Region

#Region " Properties "

    Public ReadOnly Property AcknowledgmentFilterProperty() As GenericBacnetProperty(Of AlarmAcknowledgmentState)
        Get
            Return m_AcknowledgmentFilter
        End Get
    End Property

    Public ReadOnly Property EnrollmentFilterProperty() As GenericBacnetProperty(Of RecipientProcess)
        Get
            Return m_EnrollmentFilter
        End Get
    End Property

    Public ReadOnly Property EventStateFilterProperty() As GenericBacnetProperty(Of EnrollmentSummaryEventStateFilter)
        Get
            Return m_EventStateFilter
        End Get
    End Property

    Public ReadOnly Property EventTypeFilterProperty() As GenericBacnetProperty(Of EventType)
        Get
            Return m_EventTypeFilter
        End Get
    End Property

    Public ReadOnly Property PriorityFilterProperty() As GenericBacnetProperty(Of EnrollmentSummaryPriorityFilter)
        Get
            Return m_PriorityFilter
        End Get
    End Property

    Public ReadOnly Property NotificationClassFilterProperty() As GenericBacnetProperty(Of UInteger)
        Get
            Return m_NotificationClassFilter
        End Get
    End Property

#End Region

#Region " Wrappers "

    ''' <summary>
    ''' As in the entry class, these wrappers read and write the holder's Value directly; to inspect
    ''' an optional filter's holder, use the matching ...Property accessor.
    ''' </summary>
    Public Property AcknowledgmentFilter() As AlarmAcknowledgmentState
        Get
            Return m_AcknowledgmentFilter.Value
        End Get
        Set(ByVal value As AlarmAcknowledgmentState)
            m_AcknowledgmentFilter.Value = value
        End Set
    End Property

    Public Property EnrollmentFilter() As RecipientProcess
        Get
            Return m_EnrollmentFilter.Value
        End Get
        Set(ByVal value As RecipientProcess)
            m_EnrollmentFilter.Value = value
        End Set
    End Property

    Public Property EventStateFilter() As EnrollmentSummaryEventStateFilter
        Get
            Return m_EventStateFilter.Value
        End Get
        Set(ByVal value As EnrollmentSummaryEventStateFilter)
            m_EventStateFilter.Value = value
        End Set
    End Property

    Public Property EventTypeFilter() As EventType
        Get
            Return m_EventTypeFilter.Value
        End Get
        Set(ByVal value As EventType)
            m_EventTypeFilter.Value = value
        End Set
    End Property

    Public Property PriorityFilter() As EnrollmentSummaryPriorityFilter
        Get
            Return m_PriorityFilter.Value
        End Get
        Set(ByVal value As EnrollmentSummaryPriorityFilter)
            m_PriorityFilter.Value = value
        End Set
    End Property

    Public Property NotificationClassFilter() As UInteger
        Get
            Return m_NotificationClassFilter.Value
        End Get
        Set(ByVal value As UInteger)
            m_NotificationClassFilter.Value = value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' The reply is one list of EnrollmentSummaryEntry items, marked AsnSequenceOf and given no tag
''' number.
''' </summary>
<AsnSequence()> _
Public Class GetEnrollmentSummaryServiceResponse

    <AsnSequenceOf()> _
    Private m_Entries As New GenericBacnetProperty(Of [Shared].Properties.ObjectPropertyCollection(Of EnrollmentSummaryEntry))(Me, "Entries")

    ''' <summary>
    ''' There is no setter, so the collection cannot be swapped through this property. Add to the
    ''' collection it returns, as ReadAccessSpecification's constructor does with its own list.
    ''' </summary>
    Public ReadOnly Property Entries() As [Shared].Properties.ObjectPropertyCollection(Of EnrollmentSummaryEntry)
        Get
            Return m_Entries.Value
        End Get
    End Property

    Public ReadOnly Property EntriesProperty() As GenericBacnetProperty(Of [Shared].Properties.ObjectPropertyCollection(Of EnrollmentSummaryEntry))
        Get
            Return m_Entries
        End Get
    End Property

End Class

#End Region
