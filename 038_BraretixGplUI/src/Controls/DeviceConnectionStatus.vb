' A status-bar user control that shows the selected device's name, a coloured LED and a tooltip
' describing the device connection state. Events raised by the application call UpdateStatus,
' which moves to the UI thread, classifies the state into the private enum through
' UpdateDeviceState, then redraws the label, LED and tooltips in
' UpdateDeviceConnectionStatusDisplay. The stored state is the only link between classifying and
' drawing, so GetLedImage and GetToolTip show whatever was last classified. Panel and Application
' must both be assigned before Load runs, because the first draw reads them without a null check.
Imports Braretix.Network.Data
Namespace Controls
Public Class DeviceConnectionStatus
    ''' <summary>
    ''' Each state maps to exactly one tooltip text and one LED colour below.
    ''' </summary>
    Private Enum DeviceConnectionState
        Online
        WorkOffline
        Disabled
        DisconnectedOrOffline
        AuthenticationFailed
        ConnectionError
        NoDeviceSelected
    End Enum

    Public Property Application As GplApplication
        Get
            Return Me.m_Application
        End Get
        Set(value As GplApplication)
            Me.m_Application = value
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below are attached to whatever instance is
    ''' assigned, and detached when the field is reassigned or cleared.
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
    ''' <summary>
    ''' Holds the last image GetLedImage produced; it is only written, never read, in this class.
    ''' </summary>
    Private m_Led As Bitmap
    Private m_DeviceConnectionState As DeviceConnectionState

    Private Sub DeviceConnectionStatus_Load() Handles MyBase.Load
        ' Starting at NoDeviceSelected makes the first draw show the grey LED and the "No Device
        ' Selected" tooltip before any real classification.
        Me.m_DeviceConnectionState = DeviceConnectionState.NoDeviceSelected
        UpdateDeviceConnectionStatusDisplay()
        Me.ToolTip1.ToolTipTitle = "Device Connection Status"
        Me.lblDeviceStatus.ForeColor = Infragistics.Win.Office2007ColorTable.Colors.StatusBarForeColor
        ' Passing Nothing means the TypeOf test in UpdateDeviceState cannot match, so a device
        ' that is neither online nor in work-offline mode is shown as DisconnectedOrOffline.
        UpdateStatus(Nothing)
    End Sub

    Private Sub DeviceConnectionStatus_Disposed() Handles Me.Disposed
        ' Clearing the WithEvents field unhooks all three application event handlers, so events no
        ' longer reach a disposed control.
        m_Application = Nothing
    End Sub

    Private Sub OnDevicePlatformChanged(sender As Object, e As System.EventArgs) Handles m_Application.DevicePlatformChanged
        UpdateStatus(e)
    End Sub

    ''' <summary>
    ''' Server state changes are routed here too, because a closed object server overrides every
    ''' device state in UpdateDeviceState.
    ''' </summary>
    Private Sub OnDeviceConnectionStateChanged(sender As Object, e As System.EventArgs) Handles m_Application.DeviceConnectionStateChanged, m_Application.ServerConnectionStateChanged
        UpdateStatus(e)
    End Sub

    Public Sub UpdateStatus(ByVal e As System.EventArgs)
        If Me.InvokeRequired Then
            ' Delegate this call to the UI thread (Windows Forms requirement)
            Me.BeginInvoke(New UpdateStatusDelegate(Sub() UpdateStatus(e)))
            Return
        End If

        UpdateDeviceState(e)
        UpdateDeviceConnectionStatusDisplay()
    End Sub


    Private Sub UpdateDeviceConnectionStatusDisplay()
        ' Bracketing the changes in BeginUpdate/EndUpdate lets the status bar repaint once instead
        ' of after each property change.
        Me.m_Panel.UltraStatusBar.BeginUpdate()
        Me.Panel.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic

        Me.lblDeviceStatus.Text = GetDeviceName()
        Me.pbStatusImage.Image = GetLedImage()

        Me.ToolTip1.SetToolTip(Me.lblDeviceStatus, GetToolTip())
        Me.ToolTip1.SetToolTip(Me.pbStatusImage, GetToolTip())

        Me.Panel.Width = Me.Width
        Me.m_Panel.UltraStatusBar.EndUpdate()
    End Sub

    Private Delegate Sub UpdateStatusDelegate()

    Private Sub UpdateDeviceState(e As EventArgs)
        If Me.m_Application.DevicePlatform IsNot Nothing Then
            ' Select Case True takes the first case that is true, so the order is a priority. For
            ' example, an online device behind a closed object server is still
            ' DisconnectedOrOffline, and an enabled device with work-offline set is WorkOffline
            ' even if it is disabled later in the list.
            Select Case True
                Case Not Me.m_Application.ObjectServer.IsOpen
                    Me.m_DeviceConnectionState = DeviceConnectionState.DisconnectedOrOffline
                Case Me.m_Application.DevicePlatform.DeviceIsOnline
                    Me.m_DeviceConnectionState = DeviceConnectionState.Online
                Case Me.m_Application.DevicePlatform.WorkOffline
                    Me.m_DeviceConnectionState = DeviceConnectionState.WorkOffline
                Case Not Me.m_Application.DevicePlatform.Device.IsEnabledForCommunication
                    Me.m_DeviceConnectionState = DeviceConnectionState.Disabled
                ' Only connection events carry the authentication and error flags; platform-change
                ' events and Nothing fall through to the final Else. If both flags are set,
                ' AuthenticationFailed wins because it is tested first.
                Case TypeOf e Is ConnectionStateChangedEventArgs
                    With DirectCast(e, ConnectionStateChangedEventArgs)
                        Select Case True
                            Case .AuthenticationFailed
                                Me.m_DeviceConnectionState = DeviceConnectionState.AuthenticationFailed
                            Case .IsOnError
                                Me.m_DeviceConnectionState = DeviceConnectionState.ConnectionError
                            Case Else
                                Me.m_DeviceConnectionState = DeviceConnectionState.DisconnectedOrOffline
                        End Select
                    End With
                Case Else
                    Me.m_DeviceConnectionState = DeviceConnectionState.DisconnectedOrOffline
            End Select
        Else
            Me.m_DeviceConnectionState = DeviceConnectionState.NoDeviceSelected
        End If
    End Sub

    Private Function GetLedImage() As Bitmap
        Dim bmpLed As Bitmap = Nothing

        ' Disabled and NoDeviceSelected fall to Else and get the grey LED.
        Select Case Me.m_DeviceConnectionState
            Case DeviceConnectionState.Online
                bmpLed = GplApplication.GetApplicationImage("LedGreen")
            Case DeviceConnectionState.WorkOffline
                bmpLed = GplApplication.GetApplicationImage("LedYellow")
            Case DeviceConnectionState.DisconnectedOrOffline,
                    DeviceConnectionState.AuthenticationFailed,
                    DeviceConnectionState.ConnectionError
                bmpLed = GplApplication.GetApplicationImage("LedRed")
            Case Else
                bmpLed = GplApplication.GetApplicationImage("LedGrey")
        End Select

        Me.m_Led = bmpLed
        Return bmpLed
    End Function
    Private Function GetToolTip() As String
        Select Case Me.m_DeviceConnectionState
            Case DeviceConnectionState.Disabled
                Return "The Device is disabled (requires commissioning)"
            Case DeviceConnectionState.NoDeviceSelected
                Return "No Device Selected"
            Case DeviceConnectionState.Online
                Return "Device is Online"
            Case DeviceConnectionState.WorkOffline
                Return "Work Offline is selected"
            Case DeviceConnectionState.DisconnectedOrOffline
                Return "Device is Disconnected or Offline"
            Case DeviceConnectionState.AuthenticationFailed
                Return "Authentication failed"
            Case DeviceConnectionState.ConnectionError
                Return "Connection error occured"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' The name depends only on the application, not on the classified state.
    ''' </summary>
    Private Function GetDeviceName()
        Dim deviceName As String
        If Me.m_Application.DevicePlatform Is Nothing Then
            deviceName = "No Device"
        Else
            ' Reference equality: the device counts as local when the object server is itself the
            ' device object.
            If Application.ObjectServer Is Application.DevicePlatform.Device Then
                deviceName = String.Format("{0} (Local Device)", Application.DevicePlatform.Device.Name)
            Else
                If Not String.IsNullOrEmpty(Me.m_Application.ObjectServer.Name) Then
                    ' Every occurrence of the server name is removed from the device path, then
                    ' doubled backslashes are collapsed; for example "Srv\Area\Dev" with server
                    ' "Srv" becomes "\Area\Dev".
                    deviceName = Me.m_Application.DevicePlatform.Device.Path.Replace(Me.m_Application.ObjectServer.Name, String.Empty).Replace("\\", "\")
                Else
                    deviceName = Application.DevicePlatform.Device.Name
                End If
            End If
        End If

        Return deviceName
    End Function

    ''' <summary>
    ''' Reloads the LED for the current stored state without reclassifying or touching the text and
    ''' tooltips.
    ''' </summary>
    Public Sub UpdateImage()
        Me.pbStatusImage.Image = GetLedImage()
    End Sub

    Private Sub StatusText_Resize(sender As System.Object, e As System.EventArgs) Handles lblDeviceStatus.Resize, lblDeviceStatus.TextChanged
        ' The control's width follows the picture box's right edge plus one pixel, and the panel
        ' is resized to match so the status bar reserves the same space.
        Me.Width = Me.pbStatusImage.Right + 1
        If Panel IsNot Nothing Then Panel.Width = Me.Width
    End Sub

End Class
End Namespace
