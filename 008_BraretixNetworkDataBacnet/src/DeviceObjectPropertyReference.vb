Imports Braretix.Network.Data.Bacnet.Asn

''' <summary>
''' Object property reference that can point into another device. The array index (tag 2) and
''' the device (tag 3) are optional.
''' </summary>
<AsnSequence()> _
Public Class DeviceObjectPropertyReference
    Inherits BacnetObject

    <AsnTagNumber(0)>
    Private m_ObjectIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_ObjectIdentifier")

    <AsnTagNumber(1)>
    Private m_PropertyIdentifier As New GenericBacnetProperty(Of PropertyIdentifier)(Me, "m_PropertyIdentifier")

    <AsnOptional()>
    <AsnTagNumber(2)>
    Private m_PropertyArrayIndex As New GenericBacnetProperty(Of UInt32)(Me, "m_PropertyArrayIndex")

    ''' <summary>
    ''' When this is absent, the object is taken to be in the same device.
    ''' </summary>
    <AsnOptional()>
    <AsnTagNumber(3)>
    Private m_DeviceIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_DeviceIdentifier")

    ''' <summary>
    ''' Identifies the referenced object.
    ''' </summary>
    Public Property ObjectIdentifier As ObjectIdentifier
        Get
            Return Me.m_ObjectIdentifier.Value
        End Get
        Set(value As ObjectIdentifier)
            Me.m_ObjectIdentifier.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Identifier of the referenced property.
    ''' </summary>
    Public Property PropertyIdentifier As PropertyIdentifier
        Get
            Return Me.m_PropertyIdentifier.Value
        End Get
        Set(value As PropertyIdentifier)
            Me.m_PropertyIdentifier.Value = value
        End Set
    End Property

    ''' <summary>
    ''' If present, this parameter shall be used when the object property refers to an array.
    ''' If absent, the entire property value shall be returned.
    ''' </summary>
    Public Property PropertyArrayIndex As Integer
        Get
            ' An absent index reads as -1. A stored index above Int32.MaxValue makes CInt
            ' throw an OverflowException.
            If Me.m_PropertyArrayIndex.IsNull Then
                Return -1
            End If
            Return CInt(Me.m_PropertyArrayIndex.Value)
        End Get
        Set(value As Integer)
            ' A negative value marks the optional index as absent, so the whole property is
            ' meant.
            If value < 0 Then
                Me.m_PropertyArrayIndex.IsNull = True
            Else
                Me.m_PropertyArrayIndex.Value = CUInt(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The DeviceIdentifier is used if the referenced object is not in the same physical BACnet device.
    ''' </summary>
    Public Property DeviceIdentifier As ObjectIdentifier
        Get
            Return Me.m_DeviceIdentifier.Value
        End Get
        Set(value As ObjectIdentifier)
            Me.m_DeviceIdentifier.Value = value
        End Set
    End Property

End Class
