' On load, points the help provider at the application help file and titles the properties group
' after the resource's common output variable.
Namespace UIPlatforms.ShortStack
Public Class ShortStackSmartButtonConfiguration

    Private Sub ShortStackSmartButtonConfiguration_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        HelpProvider1.HelpNamespace = Braretix.Gpl.UI.GplApplication.GetHelpFileNamePath
        ' CType fails with InvalidCastException unless Resource is a
        ' ShortStackSmartButtonResource; name Out1 yields "Program - Out1 (Common Status)".
        ogbSmartButtonProps.Text = "Program - " & CType(Resource, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackSmartButtonResource).CommonOutputVariableName & " (" + "Common Status)"
    End Sub

End Class
End Namespace
