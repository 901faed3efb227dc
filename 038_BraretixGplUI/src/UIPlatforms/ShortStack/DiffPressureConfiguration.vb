' On load, points the help provider at the application's help file and titles the status group
' with the resource's names.
Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace UIPlatforms.ShortStack
Public Class DiffPressureConfiguration

    Private Sub HardwareOutputConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        ' CType throws InvalidCastException if Resource is any other type.
        Dim hwRes As ShortStackVavDiffPressureResource = CType(Resource, ShortStackVavDiffPressureResource)
        ' For example, LmoName "A" and NetworkVariableName "B" give "A - B (Status)".
        ogbCommonStatus.Text = hwRes.LmoName + " - " + hwRes.NetworkVariableName + " (Status)"
    End Sub
End Class
End Namespace
