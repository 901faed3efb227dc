' Defines a BACnet ASN sequence with two members: a string, then a value of any type, each held in
' a generic property. The member-order attributes fix the order in which they are encoded. The
' optional constructor argument is stored separately and returned unchanged by GetOrigineObject.
Imports Braretix.Network.Data.Bacnet
Imports System.ComponentModel

Namespace Model.Data.IP
<Asn.AsnSequence()>
Public Class BacnetIPStringValue
    Inherits BacnetObject

    Public ReadOnly Property StringProperty As GenericBacnetProperty(Of String)
        Get
            Return m_String
        End Get
    End Property
    ''' <summary>
    ''' Order 0 puts the string first in the sequence, ahead of the value at order 1.
    ''' </summary>
    <Asn.AsnMemberOrder(0)>
    Private m_String As GenericBacnetProperty(Of String)

    Public Property [String]() As String
        Get
            Return Me.m_String.Value
        End Get
        Set(value As String)
            Me.m_String.Value = value
        End Set
    End Property


    Public ReadOnly Property ValueProperty As GenericBacnetProperty(Of Object)
        Get
            Return m_Value
        End Get
    End Property
    <Asn.AsnMemberOrder(1)>
    Private m_Value As GenericBacnetProperty(Of Object)

    Public Property Value() As Object
        Get
            Return Me.m_Value.Value
        End Get
        Set(value As Object)
            Me.m_Value.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Carries no member-order attribute and is Nothing unless the second constructor supplied it.
    ''' </summary>
    Private m_ObjectValue As Object = Nothing

    Public Sub New()
        m_String = New GenericBacnetProperty(Of String)(Me, "m_String")
        m_Value = New GenericBacnetProperty(Of Object)(Me, "m_Value")
    End Sub

    ''' <summary>
    ''' Builds the same two properties as the default constructor; the object given is only
    ''' remembered, not placed into String or Value.
    ''' </summary>
    Public Sub New(objectValue As Object)
        m_String = New GenericBacnetProperty(Of String)(Me, "m_String")
        m_Value = New GenericBacnetProperty(Of Object)(Me, "m_Value")
        m_ObjectValue = objectValue
    End Sub

    Public Function GetOrigineObject() As Object
        Return m_ObjectValue
    End Function

End Class
End Namespace
