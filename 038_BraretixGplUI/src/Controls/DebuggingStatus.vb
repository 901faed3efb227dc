' Shows the debug state in a status-bar panel as a label followed by a 16x16 LED image, placed
' side by side in a flow layout that never wraps. Load sets the panel to size itself and gives the
' label the status bar's text colour, then refreshes. After that, Application's
' DebugSessionStarted and DebugSessionFinished events drive UpdateStatus, which sets the text,
' tool tips, LED and panel width inside one status-bar update. Panel must be assigned before Load,
' because Load and UpdateStatus use it without a null check.
Namespace Controls
''' <summary>
''' Status-bar control showing whether a debug session is running, with a green or grey LED.
''' Panel must be assigned before Load.
''' </summary>
Public Class DebuggingStatus
    Inherits UserControl

    ''' <summary>
    ''' Declared WithEvents so the Handles clause below binds to it; assigning a new value moves the
    ''' handlers to that object.
    ''' </summary>
    Public WithEvents Application As GplApplication
    Public Property Panel As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel

    Private ReadOnly lblStatus As New Braretix.Win.Controls.Label() With {.AutoSize = True, .Margin = New Padding(0), .Padding = New Padding(0, 2, 0, 0), .Text = "Not Debugging", .UseMnemonic = False}
    Private ReadOnly pbStatus As New PictureBox() With {.Margin = New Padding(0), .Padding = New Padding(0, 1, 0, 0), .Size = New Size(16, 16)}
    Private ReadOnly ToolTip1 As New ToolTip() With {.ToolTipTitle = "Debugging Status"}

    Public Sub New()
        Dim layout As New FlowLayoutPanel() With {.AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Margin = New Padding(0), .WrapContents = False}
        layout.Controls.AddRange({lblStatus, pbStatus})
        Controls.Add(layout)
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        BackColor = Color.Transparent
        Padding = New Padding(0, 1, 0, 0)
        ' The label's Resize and TextChanged both recompute the width, so switching between the
        ' two texts resizes the panel.
        AddHandler lblStatus.Resize, AddressOf StatusText_Resize
        AddHandler lblStatus.TextChanged, AddressOf StatusText_Resize
    End Sub

    Private Sub DebuggingStatus_Load() Handles MyBase.Load
        Panel.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        lblStatus.ForeColor = Infragistics.Win.Office2007ColorTable.Colors.StatusBarForeColor
        UpdateStatus()
    End Sub

    Private Sub DebuggingStatus_Disposed() Handles Me.Disposed
        ' Setting the WithEvents field to Nothing unhooks both debug-session handlers, so a
        ' finished session no longer calls into a disposed control.
        Application = Nothing
        ToolTip1.Dispose()
    End Sub

    Private Sub OnDebugSessionChanged(sender As Object, e As EventArgs) Handles Application.DebugSessionStarted, Application.DebugSessionFinished
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' Shows "Debugging" with a green LED while the application's debug session runs, else "Not Debugging" with a grey one;
    ''' called from another thread, it queues itself on the control's thread.
    ''' </summary>
    Public Sub UpdateStatus()
        ' BeginInvoke queues the call on the control's thread and returns at once, so a background
        ' caller does not wait for the refresh.
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf UpdateStatus))
            Return
        End If
        ' With no application assigned, the state shows as "Not Debugging".
        Dim active As Boolean = Application IsNot Nothing AndAlso Application.DebugActive
        ' Text, tool tips, image and width change between BeginUpdate and EndUpdate, so the status
        ' bar redraws once.
        Panel.UltraStatusBar.BeginUpdate()
        lblStatus.Text = If(active, "Debugging", "Not Debugging")
        ' Both the label and the LED get the same tip, so hovering over either one shows it.
        For Each part As Control In {lblStatus, pbStatus}
            ToolTip1.SetToolTip(part, If(active, "A debug session is running", "No debug session is running"))
        Next
        pbStatus.Image = GplApplication.GetApplicationImage(If(active, "LedGreen", "LedGrey"))
        Panel.Width = Width
        Panel.UltraStatusBar.EndUpdate()
    End Sub

    Public Sub UpdateImage()
        UpdateStatus()
    End Sub

    Private Sub StatusText_Resize(sender As Object, e As EventArgs)
        ' The width follows the LED's right edge plus one pixel; for example, an LED whose Right
        ' is 95 gives a Width of 96.
        Width = pbStatus.Right + 1
        ' The label's events can fire before Panel is assigned, which is why it is checked here.
        If Panel IsNot Nothing Then Panel.Width = Width
    End Sub
End Class
End Namespace
