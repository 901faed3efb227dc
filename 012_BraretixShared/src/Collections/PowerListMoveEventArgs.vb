' Carries the data for a list move notification: the element moved, its index before the move and
' its index after it, all fixed at construction and exposed read-only.
Namespace Collections
    Public Class PowerListMoveEventArgs(Of T)
        Inherits EventArgs
        Private m_Element As T
        Private m_CurrentIndex As Int32
        Private m_NewIndex As Int32

        Public ReadOnly Property Element() As T
            Get
                Return m_Element
            End Get
        End Property

        Public ReadOnly Property CurrentIndex() As Int32
            Get
                Return m_CurrentIndex
            End Get
        End Property

        Public ReadOnly Property NewIndex() As Int32
            Get
                Return m_NewIndex
            End Get
        End Property

        ''' <summary>
        ''' The arguments come in the order current index, new index, element; moving the item at 2
        ''' to 0 is New(2, 0, item).
        ''' </summary>
        Public Sub New(ByVal currentIndex As Int32, ByVal newIndex As Int32, ByVal element As T)
            m_CurrentIndex = currentIndex
            m_NewIndex = newIndex
            m_Element = element
        End Sub

    End Class
End Namespace
