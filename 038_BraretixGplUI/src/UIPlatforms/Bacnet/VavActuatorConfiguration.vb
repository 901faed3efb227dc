' Extends the BACnet resource configuration screen and, when it loads, points its help provider at
' the application's help file.
Namespace UIPlatforms.Bacnet
Public Class VavActuatorConfiguration
    Inherits UI.UIPlatforms.Bacnet.BacnetResourceConfiguration

    Private Sub HardwareOutputConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        HelpProvider1.HelpNamespace = Braretix.Gpl.UI.GplApplication.GetHelpFileNamePath
    End Sub
End Class
End Namespace
