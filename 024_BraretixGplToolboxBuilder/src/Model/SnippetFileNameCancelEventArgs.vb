' Event data for Snippet.FileNameChanging, holding the current and proposed source file paths with
' a Cancel flag.
Namespace Model
    Public Class SnippetFileNameCancelEventArgs
        Inherits PropertyCancelEventArgs(Of String)

        Public Sub New(ByVal oldValue As String, ByVal newValue As String)
            MyBase.New(oldValue, newValue)
        End Sub
    End Class
End Namespace
