' Sets the display units on the PID loop controls as soon as the configurator loads.
Namespace UIPlatforms.ShortStack
Public Class PidLoopConfigurator
    Private Sub PidLoopConfigurator_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        peIntegralTime.CustomUnits = "s"
        peDerivativeTime.CustomUnits = "s"
        peRampTime.CustomUnits = "s"
        peSaturationTime.CustomUnits = "s"
        ' Bias is shown as a percentage, unlike the four time settings above, which are shown in
        ' seconds.
        peBias.CustomUnits = "%"
    End Sub
End Class
End Namespace
