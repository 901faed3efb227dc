' Names a property, and optionally an element of it, with no object identifier, as a sequence with
' tags 0 and 1. The optional index is wrapped as Integer rather than UInt32, so the getter returns
' it without conversion.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnSequence()> _
Public Class PropertyReference
    Inherits BacnetObject

    <AsnTagNumber(0)> _
    Private m_PropertyIdentifier As New GenericBacnetProperty(Of PropertyIdentifier)(Me, "m_PropertyIdentifier")

    ''' <summary>
    ''' Property array index or -1 if not provided.
    ''' </summary>
    <AsnTagNumber(1)> _
    <AsnOptional()> _
    Private m_PropertyArrayIndex As New GenericBacnetProperty(Of Integer)(Me, "m_PropertyArrayIndex")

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
            If m_PropertyArrayIndex.IsNull Then
                Return -1
            End If

            Return m_PropertyArrayIndex.Value
        End Get
        Set(value As Integer)
            If value < 0 Then
                m_PropertyArrayIndex.IsNull = True
            Else
                m_PropertyArrayIndex.Value = value
            End If
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(propIdentifier As PropertyIdentifier)
        m_PropertyIdentifier.Value = propIdentifier
    End Sub

    ''' <summary>
    ''' Assigns arrayIndex without the negative check the setter applies. A negative value passed
    ''' here is therefore stored as present rather than marking the index absent.
    ''' </summary>
    Public Sub New(propIdentifier As PropertyIdentifier, ByVal arrayIndex As Integer)
        m_PropertyIdentifier.Value = propIdentifier

        m_PropertyArrayIndex.Value = arrayIndex
    End Sub

End Class
