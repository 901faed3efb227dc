' Sets the help provider's help file to the application's help path when the base Load event
' fires.
Namespace UIPlatforms.Bacnet
Public Class BacnetSmartButtonConfiguration
    Private Sub BacnetSmartButtonConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
    End Sub
End Class
End Namespace
