Namespace Controls
''' <summary>
''' Status-bar control showing whether a debug session is running, with a green or grey LED.
''' Panel must be assigned before Load.
''' </summary>
Public Class DebuggingStatus

    Private Const Debugging As String = "Debugging"
    Private Const NotDebugging As String = "Not Debugging"
    Private Const DebuggingToolTip As String = "A debug session is running"
    Private Const NotDebuggingToolTip As String = "No debug session is running"

    Public Property Application As GplApplication
        Get
            Return Me.m_Application
        End Get
        Set(value As GplApplication)
            Me.m_Application = value
        End Set
    End Property
    Private WithEvents m_Application As GplApplication
    Public Property Panel As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Get
            Return Me.m_Panel
        End Get
        Set(value As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel)
            Me.m_Panel = value
        End Set
    End Property
    Private m_Panel As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
    Private Sub DebuggingStatus_Load() Handles MyBase.Load
        Me.Panel.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        Me.ToolTip1.ToolTipTitle = "Debugging Status"
        Me.lblStatus.ForeColor = Infragistics.Win.Office2007ColorTable.Colors.StatusBarForeColor
        UpdateStatus()
    End Sub

    Private Sub DebuggingStatus_Disposed() Handles Me.Disposed
        Me.m_Application = Nothing
    End Sub

    Private Sub OnDebugSessionChanged(sender As Object, e As EventArgs) Handles m_Application.DebugSessionStarted, m_Application.DebugSessionFinished
        UpdateStatus()
    End Sub

    Public Sub UpdateStatus()
        Dim active As Boolean = Me.m_Application IsNot Nothing AndAlso Me.m_Application.DebugActive
        UpdateTextAndImage(active, If(active, Debugging, NotDebugging), If(active, DebuggingToolTip, NotDebuggingToolTip))
    End Sub
    Public Sub UpdateImage()
        UpdateStatus()
    End Sub
    Private Delegate Sub UpdateTextAndImageDelegate(active As Boolean, title As String, toolTiptext As String)
    Private Sub UpdateTextAndImage(active As Boolean, title As String, toolTiptext As String)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New UpdateTextAndImageDelegate(AddressOf UpdateTextAndImage), active, title, toolTiptext)
            Exit Sub
        End If
        Me.Panel.UltraStatusBar.BeginUpdate()
        Me.lblStatus.Text = title
        Me.ToolTip1.SetToolTip(Me.lblStatus, toolTiptext)
        Me.ToolTip1.SetToolTip(Me.pbStatus, toolTiptext)
        Me.pbStatus.Image = GplApplication.GetApplicationImage(If(active, "LedGreen", "LedGrey"))
        Me.Panel.Width = Me.Width
        Me.Panel.UltraStatusBar.EndUpdate()
    End Sub
    Private Sub StatusText_Resize(sender As System.Object, e As System.EventArgs) Handles lblStatus.Resize, lblStatus.TextChanged
        Me.Width = Me.pbStatus.Right + 1
        If Me.Panel IsNot Nothing Then Me.Panel.Width = Me.Width
    End Sub
End Class
End Namespace
