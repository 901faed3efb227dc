' Event data for ProgramaticObject.ProgramaticNameChanging, holding the current and proposed names
' with a Cancel flag.
Namespace Model
    Public Class ProgramaticNameCancelEventArgs
        Inherits PropertyCancelEventArgs(Of String)

        Public Sub New(ByVal oldValue As String, ByVal newValue As String)
            MyBase.New(oldValue, newValue)
        End Sub
    End Class
End Namespace
