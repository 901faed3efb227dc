' Holds the fields of an alarm acknowledgement request as six property wrappers, tagged 0 to 5 in
' declaration order. Each field is exposed twice: once as the wrapper, for code that needs its
' events, null flag or identifier, and once as a plain typed value. The plain setters go through
' the wrapper's SetValue, so they convert and validate the value, throw when the wrapper is
' read-only, raise changing and changed events, and clear IsNull. A handler that cancels the
' change leaves the old value in place.
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties

<AsnSequence()>
Public Class AcknowledgeAlarmServiceRequest
    Inherits BacnetObject

    ''' <summary>
    ''' Wrappers built with this two-argument constructor start with IsNull True and a default value
    ''' until something is set; the name passed keeps the m_ prefix, unlike the plain property names
    ''' below.
    ''' </summary>
    <AsnTagNumber(0)> Private m_AcknowledgingProcessIdentifier As New GenericBacnetProperty(Of UInteger)(Me, "m_AcknowledgingProcessIdentifier")
    <AsnTagNumber(1)> Private m_EventObjectIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_EventObjectIdentifier")
    <AsnTagNumber(2)> Private m_EventStateAcknowledged As New GenericBacnetProperty(Of EventState)(Me, "m_EventStateAcknowledged")
    <AsnTagNumber(3)> Private m_TimeStamp As New GenericBacnetProperty(Of TimeStamp)(Me, "m_TimeStamp")
    <AsnTagNumber(4)> Private m_AcknowledgmentSource As New GenericBacnetProperty(Of String)(Me, "m_AcknowledgmentSource")
    <AsnTagNumber(5)> Private m_TimeOfAcknowledgment As New GenericBacnetProperty(Of TimeStamp)(Me, "m_TimeOfAcknowledgment")

    Public ReadOnly Property AcknowledgingProcessIdentifierProperty As GenericBacnetProperty(Of UInteger)
        Get
            Return Me.m_AcknowledgingProcessIdentifier
        End Get
    End Property

    Public ReadOnly Property EventObjectIdentifierProperty As GenericBacnetProperty(Of ObjectIdentifier)
        Get
            Return Me.m_EventObjectIdentifier
        End Get
    End Property

    Public ReadOnly Property EventStateAcknowledgedProperty As GenericBacnetProperty(Of EventState)
        Get
            Return Me.m_EventStateAcknowledged
        End Get
    End Property

    Public ReadOnly Property TimeStampProperty As GenericBacnetProperty(Of TimeStamp)
        Get
            Return Me.m_TimeStamp
        End Get
    End Property

    Public ReadOnly Property AcknowledgmentSourceProperty As GenericBacnetProperty(Of String)
        Get
            Return Me.m_AcknowledgmentSource
        End Get
    End Property

    Public ReadOnly Property TimeOfAcknowledgmentProperty As GenericBacnetProperty(Of TimeStamp)
        Get
            Return Me.m_TimeOfAcknowledgment
        End Get
    End Property

    Public Property AcknowledgingProcessIdentifier As UInteger
        Get
            ' Reading returns the stored value; the wrapper asks a server for it only when its
            ' owner is a StandardBacnetObject, and not again once a value has been read or set.
            Return Me.m_AcknowledgingProcessIdentifier.Value
        End Get
        Set(value As UInteger)
            ' Setting 5 twice raises events only the first time, because SetValue skips a value
            ' equal to the held one once a value has been read or set.
            Me.m_AcknowledgingProcessIdentifier.Value = value
        End Set
    End Property

    Public Property EventObjectIdentifier As ObjectIdentifier
        Get
            Return Me.m_EventObjectIdentifier.Value
        End Get
        Set(value As ObjectIdentifier)
            Me.m_EventObjectIdentifier.Value = value
        End Set
    End Property

    Public Property EventStateAcknowledged As EventState
        Get
            Return Me.m_EventStateAcknowledged.Value
        End Get
        Set(value As EventState)
            Me.m_EventStateAcknowledged.Value = value
        End Set
    End Property

    Public Property TimeStamp As TimeStamp
        Get
            Return Me.m_TimeStamp.Value
        End Get
        Set(value As TimeStamp)
            Me.m_TimeStamp.Value = value
        End Set
    End Property

    Public Property AcknowledgmentSource As String
        Get
            Return Me.m_AcknowledgmentSource.Value
        End Get
        Set(value As String)
            Me.m_AcknowledgmentSource.Value = value
        End Set
    End Property

    Public Property TimeOfAcknowledgment As TimeStamp
        Get
            Return Me.m_TimeOfAcknowledgment.Value
        End Get
        Set(value As TimeStamp)
            Me.m_TimeOfAcknowledgment.Value = value
        End Set
    End Property

End Class
