''' <summary>
''' Event data for a custom enum item about to be added; handlers can refuse it through the
''' inherited Cancel flag.
''' </summary>
Public Class AddingEnumMemberEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Private m_Item As CustomEnumItem

    Public ReadOnly Property Item As CustomEnumItem
        Get
            Return m_Item
        End Get
    End Property

    Public Sub New(ByVal newItem As CustomEnumItem)
        m_Item = newItem
    End Sub

End Class
