Namespace Lon.Lns

    ''' <summary>
    ''' One step of a processing session (plug-in registration, template creation...): the session
    ''' title, the message of the step, the kind of event and, for a start, the number of steps.
    ''' </summary>
    Public Class ProcessingEventArgs
        Inherits EventArgs

        Public ReadOnly Property Title As String
        Public ReadOnly Property Message As String
        Public ReadOnly Property Index As ProcessingEvents
        Public ReadOnly Property Count As Integer

        Public Sub New(title As String, message As String, index As ProcessingEvents)
            Me.New(title, message, index, 0)
        End Sub

        Public Sub New(title As String, message As String, index As ProcessingEvents, count As Integer)
            Me.Title = title
            Me.Message = message
            Me.Index = index
            Me.Count = count
        End Sub

    End Class

End Namespace
