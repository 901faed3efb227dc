' Carries the current and proposed value of a property alongside the inherited Cancel flag, so a
' handler of a ...Changing event can inspect both and set Cancel to veto the change. Cancel starts
' False unless the Boolean constructor is used, and the one- and no-argument constructors leave
' NewValue, and OldValue too for the latter, at the type's default, which is Nothing for String.
Imports System.ComponentModel

Namespace Model
    Public Class PropertyCancelEventArgs(Of TKey)
        Inherits CancelEventArgs

        ' Fields
        Private m_OldValue As TKey
        Private m_NewValue As TKey

        ' Methods
        Public Sub New()
        End Sub

        Public Sub New(ByVal cancel As Boolean)
            MyBase.New(cancel)
        End Sub

        Public Sub New(ByVal oldValue As TKey)
            Me.m_OldValue = oldValue
        End Sub

        Public Sub New(ByVal oldValue As TKey, ByVal newValue As TKey)
            Me.m_OldValue = oldValue
            Me.m_NewValue = newValue
        End Sub


        ' Properties
        Public Property OldValue() As TKey
            Get
                Return Me.m_OldValue
            End Get
            Set(ByVal value As TKey)
                Me.m_OldValue = value
            End Set
        End Property

        Public Property NewValue() As TKey
            Get
                Return Me.m_NewValue
            End Get
            Set(ByVal value As TKey)
                Me.m_NewValue = value
            End Set
        End Property
    End Class
End Namespace
