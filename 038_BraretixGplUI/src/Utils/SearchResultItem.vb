' One search hit: the matched object plus any property/value pairs that matched on it.
Namespace Utils
Public Class SearchResultItem

    Private m_Item As Object
    Private m_PropertiesValues As New Dictionary(Of Object, Object)

    Public ReadOnly Property Item As Object
        Get
            Return m_Item
        End Get
    End Property

    ''' <summary>
    ''' Returns the live dictionary, so callers can add further matched properties to the same hit.
    ''' </summary>
    Public ReadOnly Property PropertiesValues As Dictionary(Of Object, Object)
        Get
            Return m_PropertiesValues
        End Get
    End Property

    Public Sub New(item As Object)
        Me.New(item, Nothing, Nothing)
    End Sub

    Public Sub New(item As Object, prop As Object, value As Object)
        Me.m_Item = item

        ' With no property, as from the one-argument constructor, the dictionary stays empty and
        ' the hit is the object itself.
        If (prop IsNot Nothing) Then Me.m_PropertiesValues.Add(prop, value)
    End Sub
End Class
End Namespace
