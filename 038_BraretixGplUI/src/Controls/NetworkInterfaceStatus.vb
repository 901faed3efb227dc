' Shows, in a status-bar panel, the name and management mode of the network interface attached to
' the LNS network that owns the current device platform's device. When there is no such network,
' it hides both itself and the panel. Each DevicePlatformChanged event from the application
' triggers a refresh, which is first moved onto the UI thread. The control's width follows the
' label's right edge, and the panel width is copied from the control. Panel must be set before
' Load and before any UpdateStatus call, because both use it without a null check.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon.Lns


Namespace Controls
Public Class NetworkInterfaceStatus
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new application moves the DevicePlatformChanged
    ''' handler from the old application to the new one.
    ''' </summary>
    Private WithEvents m_Application As GplApplication
    Public Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property

    Private m_Panel As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
    Public Property Panel As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Get
            Return m_Panel
        End Get
        Set(value As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel)
            m_Panel = value
        End Set
    End Property

    Private Sub NetworkInterfaceStatus_Load() Handles MyBase.Load
        Panel.Width = Me.Width
        Me.lblStatus.ForeColor = Infragistics.Win.Office2007ColorTable.Colors.StatusBarForeColor
        Me.lblStatus.AutoSize = True
    End Sub


    Private Sub NetworkInterfaceStatus_Disposed() Handles Me.Disposed
        ' Clearing the WithEvents field detaches the handler, so the application stops calling
        ' into a disposed control.
        m_Application = Nothing
    End Sub

    Private Sub OnDevicePlatformChanged(sender As Object, e As EventArgs) Handles m_Application.DevicePlatformChanged
        UpdateStatus()
    End Sub

    Public Sub UpdateStatus()
        If Me.InvokeRequired Then
            ' The event can be raised off the UI thread. BeginInvoke queues this same method on
            ' the UI thread without waiting for it, and that queued call does the actual work.
            Me.BeginInvoke(New UpdateStatusDelegate(AddressOf UpdateStatus))
            Return
        End If
        Dim hasStatus As Boolean = False
        ' hasStatus stays False when there is no application, no device platform, or no LnsNetwork
        ' owner, and in that case the control and the panel are both hidden.
        If Application IsNot Nothing AndAlso Application.DevicePlatform IsNot Nothing Then
            Dim nw As LnsNetwork = Application.DevicePlatform.Device.GetOwnerOfType(Of LnsNetwork)()
            If nw IsNot Nothing Then
                If nw.NetworkInterface Is Nothing Then
                    Me.lblStatus.Text = "Unattached"

                Else
                    Me.lblStatus.Text = nw.NetworkInterface.Name
                    With Me.lblStatus
                        ' The label text becomes the interface name, then " / ", then the name of
                        ' the management mode value.
                        .Text += " / " + nw.ManagementMode.ToString()
                    End With
                End If
                Panel.Width = Me.Width
                hasStatus = True
            End If
        End If
        Visible = hasStatus
        Panel.Visible = hasStatus
    End Sub

    Private Delegate Sub UpdateStatusDelegate()


    Private Sub StatusText_Resize(sender As Object, e As System.EventArgs) Handles lblStatus.Resize
        ' The label auto-sizes, so every text change resizes it. The control then matches the
        ' label's right edge, and the panel follows if it is already assigned.
        Width = lblStatus.Right
        If Panel IsNot Nothing Then
            Panel.Width = Me.Width
        End If

    End Sub
End Class
End Namespace
