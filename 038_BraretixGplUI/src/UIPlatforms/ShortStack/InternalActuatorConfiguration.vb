' On load, points the help provider at the application's help file and titles three group boxes
' from the actuator resource's LMO name plus its position, command and control network variable
' names.
Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace UIPlatforms.ShortStack
Public Class InternalActuatorConfiguration
    Private Sub HardwareOutputConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' To open the online help from a local source
        Me.HelpProvider1.HelpNamespace = Gpl.UI.GplApplication.GetHelpFileNamePath
        ' DirectCast throws InvalidCastException unless Resource is a
        ' ShortStackVavActuatorResource.
        Dim vav As ShortStackVavActuatorResource = DirectCast(Me.Resource, ShortStackVavActuatorResource)

        Me.ogbDamperPos.Text = vav.LmoName & " - " & vav.PositionNetworkVariableName & " (Position Status)"
        Me.ogbDamperCmdStatus.Text = vav.LmoName & " - " & vav.CommandNetworkVariableName & " (Command Status)"
        Me.ogbDamperCmdControl.Text = vav.LmoName & " - " & vav.ControlNetworkVariableName & " (Network Control)"

    End Sub
End Class
End Namespace
