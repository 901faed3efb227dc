' Timer configuration form that, when loaded, points its help provider at the application's help
' file and always reports its dynamic block state as frozen.
Namespace UIPlatforms.Bacnet
Public Class TimerConfiguration
    Protected Overrides ReadOnly Property FreezeDynamicBlockState() As Boolean
        Get
            ' Constant True, whatever the form's current state.
            Return True
        End Get
    End Property

    Private Sub TimerConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Setup the help namespace associated with the gpl application
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
    End Sub
End Class
End Namespace
