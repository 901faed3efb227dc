' Carries one value reported by an output port to event handlers: the port itself, the value as
' display text, and the same value as a single-precision number. The three fields are set once in
' the constructor and exposed only through read-only properties.
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Documents
    Public Class OutputValueReceivedEventArgs
        Inherits EventArgs

        Private m_Output As IOutputPort
        Private m_FormattedValue As String
        Private m_NumericValue As Single

        Public ReadOnly Property Output As IOutputPort
            Get
                Return m_Output
            End Get
        End Property

        Public ReadOnly Property FormattedValue As String
            Get
                Return m_FormattedValue
            End Get
        End Property

        Public ReadOnly Property NumericValue As Single
            Get
                Return m_NumericValue
            End Get
        End Property

        ''' <summary>
        ''' The arguments are stored as given, with no checks. Handlers therefore receive whatever
        ''' the raiser passed, including Nothing.
        ''' </summary>
        Public Sub New(ByVal output As IOutputPort, ByVal formattedValue As String, ByVal numericValue As Single)
            Me.m_Output = output
            Me.m_FormattedValue = formattedValue
            Me.m_NumericValue = numericValue
        End Sub

    End Class

End Namespace
