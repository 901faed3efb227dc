' On load, only points the calendar editor's help provider at the application help file; the
' handler is bound through Handles MyBase.Load.
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace UIPlatforms.Bacnet
Public Class CalendarConfiguration

#Region "Methods"
    Private Sub HardwareOutputConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
    End Sub
#End Region

End Class
End Namespace
