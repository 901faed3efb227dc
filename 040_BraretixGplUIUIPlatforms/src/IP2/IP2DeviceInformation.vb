' Shows an IP2 controller's information as name/value rows in a two-column list. On load it checks
' whether the device is online. If it is, it builds an IP2DeviceInformationHelper on Platform,
' refreshes the device and compilation data, and then adds one row for each value read. Platform
' must be set before the form is shown, because OnLoad uses it directly.
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Shared.Runtime

Namespace IP2

    ''' <summary>
    ''' Device information dialog of an IP2 controller: what IP2DeviceInformationHelper reads from
    ''' the device (identity, versions, last compilation), shown while the device is online.
    ''' </summary>
    Public Class IP2DeviceInformation
        Inherits Form

        Private ReadOnly m_InformationList As New ListView()

        Public Property Platform As IP2Platform

        Public Sub New()
            Me.Text = "Device Information - " & ApplicationInformation.ApplicationName
            Me.Size = New Size(520, 360)
            Me.StartPosition = FormStartPosition.CenterParent
            m_InformationList.Dock = DockStyle.Fill
            m_InformationList.View = View.Details
            m_InformationList.Columns.Add("Information", 180)
            m_InformationList.Columns.Add("Value", 300)
            Me.Controls.Add(m_InformationList)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            m_InformationList.Items.Clear()
            ' An offline device gets a single explanatory row, and the helper is never created, so
            ' nothing is read from the device.
            If Not Platform.DeviceIsOnline Then
                AddInformation("Device", "The device is offline.")
                Return
            End If

            Dim helper As New IP2DeviceInformationHelper(Platform)
            ' Both refreshes run before any property is read, so every row shows freshly fetched
            ' data.
            helper.RefreshDeviceInformation()
            helper.RefreshCompilationInformation()
            AddInformation("Device Name", helper.DeviceName)
            AddInformation("Model", helper.DeviceModelName)
            AddInformation("Device Instance", helper.DeviceInstance.ToString())
            AddInformation("Host ID", helper.HostId)
            AddInformation("OS Version", helper.OsVersion)
            AddInformation("Framework Version", helper.FrameworkVersion)
            AddInformation("Last Compilation Date", helper.LastCompilationDate.ToString())
            AddInformation("Last Compilation User", helper.LastCompilationUser)
            AddInformation("Last Compilation Computer", helper.LastCompilationComputerName)
        End Sub

        ''' <summary>
        ''' Each row pairs a label with its value, filling the Information and Value columns in that
        ''' order.
        ''' </summary>
        Private Sub AddInformation(name As String, value As String)
            m_InformationList.Items.Add(New ListViewItem(New String() {name, value}))
        End Sub

    End Class

End Namespace
