Namespace UIPlatforms.Bacnet
Public Class PidLoopConfiguration

    ''' <summary>
    ''' The designer sets only help topic 1226; the help file path is supplied here.
    ''' </summary>
    Private Sub PidLoopConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Setup the help namespace associated with the gpl application
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
    End Sub
End Class
End Namespace
