Namespace Lon.Lns

    ''' <summary>
    ''' A question raised during a processing session: a yes/no question (QuestionResult holds the
    ''' answer), a request for a new value (NewValue starts with the proposed one), or a request to
    ''' cancel. Setting Cancel stops the session.
    ''' </summary>
    Public Class QueryProcessingEventArgs
        Inherits EventArgs

        Public ReadOnly Property Sender As Object
        Public ReadOnly Property QueryType As QueryProcessingTypes
        Public ReadOnly Property Title As String
        Public ReadOnly Property Message As String
        Public ReadOnly Property QuestionResult As QuestionArgs
        Public Property NewValue As String
        Public Property Cancel As Boolean

        ''' <summary>A request to cancel the session, sent by sender.</summary>
        Public Sub New(sender As Object, cancel As Boolean)
            Me.Sender = sender
            Me.Cancel = cancel
        End Sub

        ''' <summary>A yes/no question of the plug-in; the answer goes into question.Result.</summary>
        Public Sub New(sender As Object, question As QuestionArgs)
            Me.Sender = sender
            Me.QueryType = QueryProcessingTypes.YesNoAll
            Me.Message = question.Message
            Me.QuestionResult = question
        End Sub

        ''' <summary>A request for a new value in place of proposedValue.</summary>
        Public Sub New(title As String, message As String, proposedValue As String)
            Me.QueryType = QueryProcessingTypes.NewData
            Me.Title = title
            Me.Message = message
            Me.NewValue = proposedValue
        End Sub

    End Class

End Namespace
