' Shows one device's firmware upgrade result in a read-only dialog. UpgradeDeviceResult is typed
' Object, and every member is resolved by name at run time through late binding, which is how
' either result type can be shown. The Load handler reads it once into a colored status label and
' a detail text box.
Namespace UIPlatforms

    ''' <summary>
    ''' Details of one device's firmware upgrade, opened from the Details link of the upgrade
    ''' report. UpgradeDeviceResult holds the BACnet or the ShortStack UpgradeFirmwareResults
    ''' (the two have the same members) and must be set before the dialog is shown.
    ''' </summary>
    Public Class UpgradeResultDisplay
        Inherits System.Windows.Forms.Form

        Private ReadOnly m_Details As New TextBox With {.Location = New Point(12, 12), .Size = New Size(460, 260), .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        Private ReadOnly m_Status As New Label With {.Location = New Point(12, 284), .AutoSize = True, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left}

        Public Property UpgradeDeviceResult As Object

        Public Sub New()
            Text = "Upgrade Result"
            StartPosition = FormStartPosition.CenterParent
            ShowInTaskbar = False
            MinimizeBox = False
            ClientSize = New Size(484, 316)
            Dim okButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(397, 281), .Size = New Size(75, 23), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
            Controls.AddRange(New Control() {m_Details, m_Status, okButton})
            AcceptButton = okButton
            CancelButton = okButton
        End Sub

        ''' <summary>
        ''' The status values are those of both UpgradeStatus enums: Successful, Warning, Failed,
        ''' AlreadyUpToDate.
        ''' </summary>
        Private Sub UpgradeResultDisplay_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Dim result As Object = UpgradeDeviceResult
            ' The enum is compared by its integer value, so cases 0, 1 and 2 must keep following
            ' the enum order Successful, Warning, Failed. Any other value, AlreadyUpToDate
            ' included, falls to Case Else and shows in green.
            Select Case CInt(result.DeviceStatus)
                Case 0
                    m_Status.Text = "SUCCESS"
                    m_Status.ForeColor = Color.Green
                Case 1
                    m_Status.Text = "WARNING"
                    m_Status.ForeColor = Color.Orange
                Case 2
                    m_Status.Text = "FAILED"
                    m_Status.ForeColor = Color.Red
                Case Else
                    m_Status.Text = "ALREADY UP TO DATE"
                    m_Status.ForeColor = Color.Green
            End Select
            ' Members are read by name on the Object, so both result types must expose every one
            ' of these names.
            Dim lines As New List(Of String) From {
                "Device: " & CStr(result.DeviceName),
                "Path: " & CStr(result.DevicePath),
                String.Format("Started: {0:yyyy-MM-dd HH:mm:ss}", result.DateTimeStarted),
                String.Format("Ended: {0:yyyy-MM-dd HH:mm:ss}", result.DateTimeEnded),
                "Previous version: " & If(result.PreviousVersion Is Nothing, String.Empty, result.PreviousVersion.ToString()),
                "Version after upgrade: " & If(result.AfterUpgradeVersion Is Nothing, String.Empty, result.AfterUpgradeVersion.ToString()),
                "Reboot needed: " & If(CBool(result.NeedReboot), "Yes", "No"),
                String.Empty,
                CStr(result.StatusDescription),
                CStr(result.AdditionnalInfo)}
            ' Assigning Lines replaces the whole text at once, and each list entry becomes one
            ' line of the box.
            m_Details.Lines = lines.ToArray
        End Sub

    End Class

End Namespace
