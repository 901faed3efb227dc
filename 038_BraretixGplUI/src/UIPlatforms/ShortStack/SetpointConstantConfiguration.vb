' On load, points help at the application help file and focuses npeOccupiedCool.
Namespace UIPlatforms.ShortStack
Public Class SetpointConstantConfiguration

#Region "Events handlers"

    Private Sub SetpointConstantConfiguration_Load(sender As Object, e As EventArgs) Handles Me.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
        npeOccupiedCool.Select()
    End Sub

#End Region

End Class
End Namespace
