' On load, points help at the application help file and titles three group boxes with the
' resource's LmoName plus a network variable name.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Win.Forms

Namespace UIPlatforms.ShortStack
Public Class SpaceComfortControllerConfiguration

    Private Sub SpaceComfortConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath

        ' CType throws at load unless Resource is a ShortStackSpaceComfortControllerResource.
        Dim spaceComfortControllerResource = CType(Me.Resource, ShortStackSpaceComfortControllerResource)

        ' For an LmoName of "SCC1", this caption reads "SCC1 - nviSpaceTemp".
        Me.ogbNviSpaceTemp.Text = spaceComfortControllerResource.LmoName & " - nviSpaceTemp"
        Me.ogbNvoSpaceTemp.Text = spaceComfortControllerResource.LmoName & " - nvoSpaceTemp"
        Me.ogbUnitStatus.Text = spaceComfortControllerResource.LmoName & " - nvoUnitStatus"

    End Sub

End Class
End Namespace
