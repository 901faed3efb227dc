' Carries a single property value together with the device, object and property it came from, as a
' tagged sequence. Each public property reads and writes the Value of a GenericBacnetProperty
' field built with this instance and its own field name. The attributes on those fields, not on
' the properties, carry the context tag (0 to 4) and the optional mark, which only the array index
' has.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnSequence()>
Public Class DeviceObjectPropertyValue
    Inherits BacnetObject

    <AsnTagNumber(0)>
    Private m_DeviceIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_DeviceIdentifier")

    <AsnTagNumber(1)>
    Private m_ObjectIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_ObjectIdentifier")

    <AsnTagNumber(2)>
    Private m_PropertyIdentifier As New GenericBacnetProperty(Of PropertyIdentifier)(Me, "m_PropertyIdentifier")

    <AsnTagNumber(3)>
    <AsnOptional>
    Private m_ArrayIndex As New GenericBacnetProperty(Of UInt32)(Me, "m_ArrayIndex")

    <AsnTagNumber(4)>
    Private m_Value As New GenericBacnetProperty(Of AnyValue)(Me, "m_Value")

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

    Public Property PropertyIdentifier As PropertyIdentifier
        Get
            Return Me.m_PropertyIdentifier.Value
        End Get
        Set(value As PropertyIdentifier)
            Me.m_PropertyIdentifier.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored index directly; unlike the -1 convention of the reference classes, there
    ''' is no mapping here for an absent index.
    ''' </summary>
    Public Property ArrayIndex As UInt32
        Get
            Return Me.m_ArrayIndex.Value
        End Get
        Set(value As UInt32)
            Me.m_ArrayIndex.Value = value
        End Set
    End Property

    Public Property Value As AnyValue
        Get
            Return Me.m_Value.Value
        End Get
        Set(value As AnyValue)
            Me.m_Value.Value = value
        End Set
    End Property

End Class
