Namespace Lon.Lns

    ''' <summary>
    ''' A question put to the user during a processing session and the answer given. An answer of
    ''' YesToAll or NoToAll is kept, so the same question is not put again.
    ''' </summary>
    Public Class QuestionArgs

        Public Property Title As String
        Public Property Question As String
        Public Property Message As String
        Public Property Result As QuestionResults = QuestionResults.Null

    End Class

End Namespace
