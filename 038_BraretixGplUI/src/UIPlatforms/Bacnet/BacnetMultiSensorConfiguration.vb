' On load, sets the help provider's namespace to the help file path from GplApplication, so help
' lookups on this control use that file.
Imports Braretix.Gpl.Model.Modeling
Imports Braretix.Gpl.Model
Namespace UIPlatforms.Bacnet
Public Class BacnetMultiSensorConfiguration

    Private Sub BacnetMultiSensorConfiguration_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
    End Sub

End Class
End Namespace
