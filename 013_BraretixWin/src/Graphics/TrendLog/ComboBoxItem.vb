' Wraps a value of any type with an editable display name for list controls; the name starts as
' the value's ToString text, and ToString returns whatever the name currently is.
Namespace Graphics.TrendLog
Public Class ComboBoxItem(Of T)

    Private m_Item As T
    Private m_Name As String

    Public ReadOnly Property Item As T
        Get
            Return m_Item
        End Get
    End Property

    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Public Sub New(ByVal value As T)
        m_Item = value
        m_Name = value.ToString()
    End Sub

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
End Namespace
