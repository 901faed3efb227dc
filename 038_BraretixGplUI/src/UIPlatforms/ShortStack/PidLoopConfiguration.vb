' Points the form's help provider at the application's help file path whenever the form loads.
Namespace UIPlatforms.ShortStack
Public Class PidLoopConfiguration

    Private Sub PidLoopConfiguration_Load(sender As Object, e As EventArgs) Handles Me.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
    End Sub

End Class
End Namespace
