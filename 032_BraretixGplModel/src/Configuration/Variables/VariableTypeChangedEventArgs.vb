' Event data for a variable whose type changed, holding the old and new types exactly as given to
' the constructor.
Namespace Configuration.Variables

    Public Class VariableTypeChangedEventArgs
        Inherits VariableEventArgs

        Private m_OldValue As Type
        Private m_NewValue As Type

        Public ReadOnly Property OldValue() As Type
            Get
                Return Me.m_OldValue
            End Get
        End Property

        Public ReadOnly Property NewValue() As Type
            Get
                Return Me.m_NewValue
            End Get
        End Property

        Public Sub New(variable As Variable, oldValue As Type, newValue As Type)
            MyBase.New(variable)

            Me.m_OldValue = oldValue
            Me.m_NewValue = newValue
        End Sub

    End Class

End Namespace
