' Event data for a variable whose value changed, holding the old and new values as given, either
' of which may be Nothing.
Namespace Configuration.Variables

    Public Class VariableValueChangedEventArgs
        Inherits VariableEventArgs

        Private m_OldValue As Object
        Private m_NewValue As Object

        Public ReadOnly Property OldValue() As Object
            Get
                Return Me.m_OldValue
            End Get
        End Property

        Public ReadOnly Property NewValue() As Object
            Get
                Return Me.m_NewValue
            End Get
        End Property

        Public Sub New(variable As Variable, oldValue As Object, newValue As Object)
            MyBase.New(variable)

            Me.m_OldValue = oldValue
            Me.m_NewValue = newValue
        End Sub


    End Class

End Namespace
