' When the form loads, it points its help provider at the application help file and titles the
' status group box with the calendar resource's LMO and output variable names.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Win
Imports Braretix.Win.Forms

Namespace UIPlatforms.ShortStack
Public Class CalendarConfiguration

  ''' <summary>
  ''' Runs on the form's Load event, so the inherited Resource must be assigned before the form is
  ''' shown.
  ''' </summary>
  Private Sub HardwareOutputConfiguration_Load(sender As Object, e As EventArgs) Handles Me.Load

    HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
    ' DirectCast throws unless the resource is a ShortStackCalendarResource.
    Dim calendarResource = DirectCast(MyBase.Resource, ShortStackCalendarResource)

    ' Title reads "<LmoName> - <OutputVariableName> (Status)".
    ogbStatus.Text = calendarResource.LmoName & " - " & calendarResource.OutputVariableName & " (Status)"

  End Sub

End Class
End Namespace
