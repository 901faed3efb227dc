' Carries a ValueEditorItem as event data, with the Cancel flag inherited from CancelEventArgs, so
' a handler can veto the related action.
Namespace Lon

    Public Class AddingEnumMemberEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private m_Item As ValueEditorItem


        Public ReadOnly Property Item() As ValueEditorItem
            Get
                Return Me.m_Item
            End Get
        End Property

        ''' <summary>
        ''' The item is set only here and exposed read-only through Item, so handlers cannot replace
        ''' it.
        ''' </summary>
        Public Sub New(ByVal item As ValueEditorItem)
            Me.m_Item = item
        End Sub

    End Class

End Namespace
