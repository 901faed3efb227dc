' Shows one finished device synchronization in a fixed dialog. The caller sets DeviceResult, and
' the Load handler reads it once to fill in the path, the outcome, the dates and the per-task log.
' Nothing is refreshed afterwards, so setting DeviceResult after the form has loaded changes
' nothing on screen. The outcome icon comes from GetImage, which lets a customized image replace
' the application's default one.
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.Synchronization

    ''' <summary>
    ''' Details of one device's synchronization: its path, the outcome with its image, the error
    ''' message, the start and end dates and the log of each task. DeviceResult must be set before
    ''' the dialog is shown. The images can be replaced through CustomizablePropertyManager
    ''' ("CriticalError", "Warning", "Information" of this type).
    ''' </summary>
    Public Class DeviceResultDisplay
        Inherits System.Windows.Forms.Form

        Private ReadOnly m_DevicePath As New Label With {.Location = New Point(56, 12), .AutoSize = True}
        Private ReadOnly m_Result As New Label With {.Location = New Point(56, 32), .AutoSize = True, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
        Private ReadOnly m_Dates As New Label With {.Location = New Point(56, 52), .AutoSize = True}
        Private ReadOnly m_ResultImage As New PictureBox With {.Location = New Point(12, 12), .Size = New Size(32, 32), .SizeMode = PictureBoxSizeMode.Zoom}
        ''' <summary>
        ''' The log is the only control anchored on all four sides, so it alone grows when the
        ''' dialog is resized; the labels keep their fixed positions.
        ''' </summary>
        Private ReadOnly m_Log As New RichTextBox With {.Location = New Point(12, 76), .Size = New Size(560, 300), .ReadOnly = True, .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}

        Public Property DeviceResult As DeviceSynchronizationResult

        Public Sub New()
            Text = "Synchronization Result"
            StartPosition = FormStartPosition.CenterParent
            ShowInTaskbar = False
            MinimizeBox = False
            ClientSize = New Size(584, 420)
            ' The button is both AcceptButton and CancelButton, so Enter and Escape both close the
            ' dialog with DialogResult.OK.
            Dim okButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(497, 386), .Size = New Size(75, 23), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
            Controls.AddRange(New Control() {m_ResultImage, m_DevicePath, m_Result, m_Dates, m_Log, okButton})
            AcceptButton = okButton
            CancelButton = okButton
        End Sub

        Private Shared Function GetImage(ByVal name As String) As Image
            ' The application image of the same name is passed as the default value, so the stock
            ' image is used when nothing is customized. TryCast leaves the picture empty when the
            ' customized value is not an Image.
            Return TryCast(CustomizablePropertyManager.GetPropertyValue(GetType(DeviceResultDisplay), name, GplApplication.GetApplicationImage(name)), Image)
        End Function

        ''' <summary>
        ''' Failure comes before cancellation; with neither, the synchronization succeeded.
        ''' </summary>
        Private Sub DeviceResultDisplay_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Dim result As DeviceSynchronizationResult = DeviceResult
            m_DevicePath.Text = If(result.Device IsNot Nothing, result.Device.Path, String.Empty)
            ' A result that is both unsuccessful and cancelled takes this branch and shows FAILED
            ' in red.
            If Not result.SynchronizationSucceeded Then
                m_Result.Text = "FAILED"
                m_Result.ForeColor = Color.Red
                m_ResultImage.Image = GetImage("CriticalError")
            ElseIf result.HasBeenCancelled Then
                m_Result.Text = "CANCELLED"
                m_Result.ForeColor = Color.Orange
                m_ResultImage.Image = GetImage("Warning")
            Else
                m_Result.Text = "SUCCESS"
                m_Result.ForeColor = Color.Green
                m_ResultImage.Image = GetImage("Information")
            End If
            ' The message is appended to whichever status was chosen, giving "FAILED - " followed
            ' by the message. A successful synchronization that carries a message shows it too.
            If Not String.IsNullOrEmpty(result.ErrorMessage) Then m_Result.Text &= " - " & result.ErrorMessage
            m_Dates.Text = String.Format("Started {0:yyyy-MM-dd HH:mm:ss}, ended {1:yyyy-MM-dd HH:mm:ss}", result.SynchronizationStartDate, result.SynchronizationEndDate)
            For Each taskResult In result.SynchronizationTaskResults
                ' SelectionColor is set before AppendText so the appended text takes that color,
                ' which makes failed tasks red. No separator is added after each Log, so tasks
                ' stay on separate lines only if their logs end with a line break.
                m_Log.SelectionColor = If(taskResult.Success, SystemColors.WindowText, Color.Red)
                m_Log.AppendText(taskResult.Log)
                If Not taskResult.Success AndAlso Not String.IsNullOrEmpty(taskResult.ErrorMessage) Then m_Log.AppendText(taskResult.ErrorMessage & Environment.NewLine)
            Next
            ' Resets the color so that it does not stay red after a failed last task.
            m_Log.SelectionColor = SystemColors.WindowText
        End Sub

    End Class

End Namespace
