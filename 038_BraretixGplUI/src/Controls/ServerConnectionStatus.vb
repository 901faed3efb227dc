' A status-bar user control that shows the object server's connection name with a green or red LED
' and a tooltip. Load and UpdateStatus read the object server directly, while server connection
' events take the name and state from the event's network object. Every path ends in
' UpdateTextAndImage, which moves to the UI thread, sets text, tooltips and image, and records the
' colour in the picture box's Tag so UpdateImage can redraw it. Panel must be assigned before Load
' because Load sets its sizing mode without a null check.
Namespace Controls
Public Class ServerConnectionStatus

    Private Const NoServer As String = "No Server"
    Private Const NoServerConnected As String = "No server currently connected"
    Private Const ServerConnected As String = "Server is connected"
    Private Const ServerDisconnected As String = "Server is disconnected"

    Public Property Application As GplApplication
        Get
            Return Me.m_Application
        End Get
        Set(value As GplApplication)
            Me.m_Application = value
        End Set
    End Property
    ''' <summary>
    ''' WithEvents, so the Handles clause follows the assigned instance; Disposed clears it to
    ''' unhook the handler.
    ''' </summary>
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
    Private Sub ServerConnectionStatus_Load() Handles MyBase.Load
        Me.Panel.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        Me.ToolTip1.ToolTipTitle = "Server Connection Status"
        Me.lblStatus.ForeColor = Infragistics.Win.Office2007ColorTable.Colors.StatusBarForeColor
        UpdateStatus()
    End Sub

    Private Sub ServerConnectionStatus_Disposed() Handles Me.Disposed
        Me.m_Application = Nothing
    End Sub

    Private Sub OnServerConnectionStateChanged(sender As Object, e As Braretix.Network.Data.ConnectionStateChangedEventArgs) Handles m_Application.ServerConnectionStateChanged

        ' A missing object server or an event without a network object is shown as no server at
        ' all.
        If m_Application.ObjectServer Is Nothing OrElse e.NetworkObject Is Nothing Then
            UpdateTextAndImage(False, NoServer, NoServerConnected)
            Return
        End If

        ' If we have an open connection, update the server connection status
        Dim connection = e.NetworkObject.GetService(Of Braretix.Network.Data.Services.IConnectionService)()
        ' The displayed name comes from the connection service of the object that raised the
        ' event, and e.Connected alone decides the colour.
        If e.Connected Then
            UpdateTextAndImage(True, connection.ConnectionDisplayName, ServerConnected)
        Else
            UpdateTextAndImage(False, connection.ConnectionDisplayName, ServerDisconnected)
        End If
    End Sub

    Public Sub UpdateStatus()
        ' Unlike the event path, a missing application is tolerated here and shown as no server.
        If Me.m_Application IsNot Nothing AndAlso Me.m_Application.ObjectServer IsNot Nothing Then
            UpdateTextAndImage(Me.m_Application.ObjectServer.IsOpen, Me.m_Application.ObjectServer.ConnectionDisplayName, If(Me.m_Application.ObjectServer.IsOpen, ServerConnected, ServerDisconnected))
        Else
            UpdateTextAndImage(False, NoServer, NoServerConnected)
        End If
    End Sub
    Public Sub UpdateImage()
        ' Redraws from the control's own state: current text, current tooltip, and Tag for the
        ' colour. Tag "Green" gives green; "Red", or an empty Tag before any update, gives red.
        UpdateTextAndImage(Not String.IsNullOrEmpty(pbStatus.Tag) AndAlso Not pbStatus.Tag.ToString.Equals("Red"), Me.lblStatus.Text, Me.ToolTip1.GetToolTip(Me.lblStatus))
    End Sub
    Private Delegate Sub UpdateTextAndImageDelegate(connected As Boolean, title As String, toolTiptext As String)
    Private Sub UpdateTextAndImage(connected As Boolean, title As String, toolTiptext As String)
        If Me.InvokeRequired Then
            ' BeginInvoke queues the call with its three arguments and returns at once; the same
            ' method then runs again on the UI thread.
            Me.BeginInvoke(New UpdateTextAndImageDelegate(AddressOf UpdateTextAndImage), connected, title, toolTiptext)
            Exit Sub
        End If
        Me.Panel.UltraStatusBar.BeginUpdate()
        Me.lblStatus.Text = title
        Me.ToolTip1.SetToolTip(Me.lblStatus, toolTiptext)
        Me.ToolTip1.SetToolTip(Me.pbStatus, toolTiptext)
        If connected Then
            Me.pbStatus.Image = GplApplication.GetApplicationImage("LedGreen")
            ' Tag remembers the colour, since the image itself cannot be compared later by
            ' UpdateImage.
            Me.pbStatus.Tag = "Green"
        Else
            Me.pbStatus.Image = GplApplication.GetApplicationImage("LedRed")
            Me.pbStatus.Tag = "Red"
        End If
        Me.Panel.Width = Me.Width
        Me.Panel.UltraStatusBar.EndUpdate()
    End Sub
    Private Sub StatusText_Resize(sender As System.Object, e As System.EventArgs) Handles lblStatus.Resize, lblStatus.TextChanged
        ' Width follows the picture box's right edge plus one pixel, and the panel is kept at the
        ' same width.
        Me.Width = Me.pbStatus.Right + 1
        If Me.Panel IsNot Nothing Then Me.Panel.Width = Me.Width
    End Sub
End Class
End Namespace
