''' <summary>
''' The modal progress dialog shown while the schedules and calendars are read. The loading runs
''' from its Shown event; the platforms report through InitializeValue and UpdateProgress.
''' </summary>
Public Class LoadingData

    Public Property SchApplication As SchedulerApplication

    Public Sub InitializeValue(ByVal style As ProgressBarStyle, ByVal maximum As Integer)
        Me.ProgressBar1.Style = style
        Me.ProgressBar1.Maximum = maximum
        Me.ProgressBar1.Value = 0
    End Sub

    ''' <summary>
    ''' Shows the message and steps the bar (a marquee bar only animates); keeps the dialog painted.
    ''' </summary>
    Public Sub UpdateProgress(ByVal message As String)
        Me.LabelMessage.Text = message
        If Me.ProgressBar1.Style <> ProgressBarStyle.Marquee AndAlso Me.ProgressBar1.Value < Me.ProgressBar1.Maximum Then
            Me.ProgressBar1.Value += 1
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
