' VAV differential pressure configuration form that inherits BacnetResourceConfiguration and adds
' only a help setup step when the form loads.
Imports Braretix.Network.Win
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model

Namespace UIPlatforms.Bacnet

    Public Class VavDiffPressureConfiguration
        Inherits BacnetResourceConfiguration

        ''' <summary>
        ''' Handles Me.Load ties this handler to this form's own Load event, so HelpProvider1 gets
        ''' its namespace from GplApplication.GetHelpFileNamePath here.
        ''' </summary>
        Private Sub HardwareOutputConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        End Sub


    End Class
End Namespace
