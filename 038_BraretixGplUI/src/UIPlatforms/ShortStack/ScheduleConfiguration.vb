' When the form loads, it points the help provider at the application help file and titles the
' status and network-control group boxes from the schedule resource's LMO name and its output and
' input variable names.
Imports Braretix.Network.Win
Namespace UIPlatforms.ShortStack
Public Class ScheduleConfiguration
    Private Sub HardwareOutputConfiguration_Load(sender As Object, e As EventArgs) Handles Me.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath

        ' DirectCast throws if the assigned resource is not a ShortStackScheduleResource.
        Dim scheduleResource = DirectCast(Me.Resource, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackScheduleResource)
        Me.ogbStatus.Text = scheduleResource.LmoName & " - " & scheduleResource.OutputVariableName & " (Status)"
        Me.ogbNetworkControl.Text = scheduleResource.LmoName & " - " & scheduleResource.InputVariableName & " (Network Control)"
    End Sub

End Class
End Namespace
