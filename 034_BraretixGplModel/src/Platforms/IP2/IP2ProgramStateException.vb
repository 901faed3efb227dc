Namespace Platforms.IP2
    ''' <summary>
    ''' Represents an exception when the state of the main program is not the expected one.
    ''' </summary>
    Public Class IP2ProgramStateException
        Inherits Exception

        ''' <summary>
        ''' Gets the program info instance.
        ''' </summary>
        Public ReadOnly Property Program As IP2Program

        ''' <summary>
        ''' Gets the expected state.
        ''' </summary>
        Public ReadOnly Property State As IP2ProgramState

        ''' <summary>
        ''' Creates a new <see cref="IP2ProgramStateException"/> instance.
        ''' </summary>
        ''' <param name="program">The program.</param>
        ''' <param name="state">The expected state.</param>
        Public Sub New(program As IP2Program, state As IP2ProgramState)
            ' String.Empty is passed, so Message is empty rather than the framework's default
            ' text.
            Me.New(program, state, String.Empty, Nothing)
        End Sub

        ''' <summary>
        ''' Creates a new <see cref="IP2ProgramStateException"/> instance.
        ''' </summary>
        ''' <param name="program">The program.</param>
        ''' <param name="state">The expected state.</param>
        ''' <param name="message">The message.</param>
        Public Sub New(program As IP2Program, state As IP2ProgramState, message As String)
            Me.New(program, state, message, Nothing)
        End Sub

        ''' <summary>
        ''' Creates a new <see cref="IP2ProgramStateException"/> instance.
        ''' </summary>
        ''' <param name="program">The program.</param>
        ''' <param name="state">The expected state.</param>
        ''' <param name="message">The message.</param>
        ''' <param name="innerException">The inner exception.</param>
        Public Sub New(program As IP2Program, state As IP2ProgramState, message As String, innerException As Exception)
            MyBase.New(message, innerException)

            ' State is the expected state, not the actual one. The actual state appears only in
            ' the message built by IP2Program.
            _Program = program
            _State = state
        End Sub

    End Class
End Namespace
