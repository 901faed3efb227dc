' Event data for a variable whose full name changed, holding the old and new full names as passed
' to the constructor, with neither checked.
Namespace Configuration.Variables

    Public Class VariableFullNameChangedEventArgs
        Inherits VariableEventArgs

        Private m_OldFullName As String
        Private m_NewFullName As String

        Public ReadOnly Property OldFullName() As String
            Get
                Return Me.m_OldFullName
            End Get
        End Property

        Public ReadOnly Property NewFullName() As String
            Get
                Return Me.m_NewFullName
            End Get
        End Property

        Public Sub New(variable As Variable, oldFullName As String, newFullName As String)
            MyBase.New(variable)

            Me.m_OldFullName = oldFullName
            Me.m_NewFullName = newFullName
        End Sub

    End Class

End Namespace
