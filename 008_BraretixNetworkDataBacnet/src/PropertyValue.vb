' Holds one property value, without an object identifier, as a tagged sequence: property 0,
' optional array index 1, value 2, optional priority 3. Only the default constructor exists, so
' every member is filled through its property setter.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnSequence()> _
Public Class PropertyValue
    Inherits BacnetObject

    <AsnTagNumber(0)> _
    Private m_PropertyIdentifier As New GenericBacnetProperty(Of PropertyIdentifier)(Me, "m_PropertyIdentifier")

    <AsnOptional()> _
    <AsnTagNumber(1)> _
    Private m_PropertyArrayIndex As New GenericBacnetProperty(Of UInt32)(Me, "m_PropertyArrayIndex")

    <AsnTagNumber(2)> _
    Private m_Value As New GenericBacnetProperty(Of AnyValue)(Me, "m_Value")

    <AsnOptional()> _
    <AsnTagNumber(3)> _
    Private m_Priority As New GenericBacnetProperty(Of UInt32)(Me, "m_Priority")

    Public Property PropertyIdentifier As PropertyIdentifier
        Get
            Return m_PropertyIdentifier.Value
        End Get
        Set(value As PropertyIdentifier)
            m_PropertyIdentifier.Value = value
        End Set
    End Property

    Public Property PropertyArrayIndex As Integer
        Get
            ' An absent index reads as -1; stored indexes are UInt32 and are converted back to
            ' Integer.
            If m_PropertyArrayIndex.IsNull Then
                Return -1
            End If

            Return CInt(m_PropertyArrayIndex.Value)
        End Get
        Set(value As Integer)
            ' Any negative value, not just -1, marks the index absent.
            If value < 0 Then
                m_PropertyArrayIndex.IsNull = True
            Else
                m_PropertyArrayIndex.Value = CUInt(value)
            End If
        End Set
    End Property

    Public Property Value As AnyValue
        Get
            Return m_Value.Value
        End Get
        Set(value As AnyValue)
            m_Value.Value = value
        End Set
    End Property

    Public Property Priority As UInt32
        Get
            ' Read as is; priority has no absent mapping as the index has.
            Return m_Priority.Value
        End Get
        Set(value As UInt32)
            m_Priority.Value = value
        End Set
    End Property

    Public Sub New()

    End Sub

End Class
