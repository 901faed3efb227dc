' Defines a BACnet ASN sequence with two identifier fields, each wrapped in a
' GenericBacnetProperty that is owned by this instance and exposed through a pass-through Value
' property.
Imports Braretix.Network.Data.Bacnet.Asn

''' <summary>
''' Object reference with an optional device identifier (tag 0) and a required object identifier
''' (tag 1).
''' </summary>
<AsnSequence()> _
Public Class DeviceObjectReference
    Inherits BacnetObject

    ''' <summary>
    ''' Marked AsnOptional, so tag 0 may be absent; the string passed to the wrapper repeats this
    ''' field's own name.
    ''' </summary>
    <AsnOptional()> _
    <AsnTagNumber(0)> _
    Private m_DeviceIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_DeviceIdentifier")

    ''' <summary>
    ''' Without AsnOptional, tag 1 is the sequence's required member.
    ''' </summary>
    <AsnTagNumber(1)> _
    Private m_ObjectIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_ObjectIdentifier")

    Public Property DeviceIdentifier As ObjectIdentifier
        Get
            Return Me.m_DeviceIdentifier.Value
        End Get
        Set(value As ObjectIdentifier)
            Me.m_DeviceIdentifier.Value = value
        End Set
    End Property

    Public Property ObjectIdentifier As ObjectIdentifier
        Get
            Return Me.m_ObjectIdentifier.Value
        End Get
        Set(value As ObjectIdentifier)
            Me.m_ObjectIdentifier.Value = value
        End Set
    End Property

End Class
