' On load, points the form's help provider at the application help file and titles the property
' group with the resource's common output variable name.
Namespace UIPlatforms.ShortStack
Public Class ShortStackMultiSensorConfiguration

    Private Sub ShortStackMultiSensorConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Help is bound at load time, so the help file path is read once per form instance.
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        ' Resource must be a ShortStackMultiSensorResource before Load runs, or DirectCast throws.
        Me.ogbMultiSensorProps.Text = "Program - " & DirectCast(Me.Resource, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackMultiSensorResource).CommonOutputVariableName & " (Common Status)"
    End Sub
End Class
End Namespace
