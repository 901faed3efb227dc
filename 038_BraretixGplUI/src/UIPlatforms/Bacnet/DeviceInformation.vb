' Displays details of one BACnet device platform: model, revision, version, MAC address, device
' instance, hardware identifier, compilation and backup records, and a grid of detected device
' extensions. Load adjusts the layout. For an offline device it shrinks the form and keeps only
' the model name. Shown then fills the online fields, so the device reads run once the window
' exists. The extensions grid is filled the first time its tab is selected, and the refresh and
' copy links can update or export it later. Platform must be set before the form loads, because
' Load and Shown use it without a null check.
Imports Braretix.Win.Controls

Namespace UIPlatforms.Bacnet
Public Class DeviceInformation
    Inherits Braretix.Win.Forms.ScalableForm

    Public Property Platform() As Model.Platforms.Bacnet.BacnetPlatform
        Get
            Return m_Platform
        End Get
        Set(ByVal value As Model.Platforms.Bacnet.BacnetPlatform)
            m_Platform = value
        End Set
    End Property

#Region "Private members"
    Private m_Platform As Model.Platforms.Bacnet.BacnetPlatform
    ''' <summary>
    ''' Set before the first extension query so that tab selection queries only once; later updates
    ''' come only from the refresh link or icon.
    ''' </summary>
    Private m_DeviceExtensionsLoaded As Boolean

#End Region

#Region "Form"
    Private Sub DeviceInformation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Initialize help namespace
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        ' The offline layout is applied in Load, so the window first appears already at its
        ' reduced size.
        If Not Me.m_Platform.DeviceIsOnline Then
            ShowOfflineInformation()
        End If

        UpdateImages()
    End Sub

    ''' <summary>
    ''' Each image is replaced only when its customizable property exists. Replaced images are
    ''' gathered and disposed only after the controls hold the new ones, so no control is left
    ''' showing a disposed bitmap.
    ''' </summary>
    Private Sub UpdateImages()
        Dim previousImages As New List(Of Bitmap)
        If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(Me.GetType(), "RepeatHS") Then
            If lblRefresh.Image IsNot Nothing Then
                previousImages.Add(CType(lblRefresh.Image, System.Drawing.Bitmap))
            End If
            lblRefresh.Image = CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "RepeatHS"), Image)
        End If
        If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(Me.GetType(), "Copy") Then
            If lblCopy.Image IsNot Nothing Then
                previousImages.Add(CType(lblCopy.Image, System.Drawing.Bitmap))
            End If
            lblCopy.Image = CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "Copy"), Image)
        End If
        ' Both keys must exist, because the list is rebuilt as a pair. Add order fixes index 0 as
        ' "DeviceOnline", which RefreshDeviceExtensions uses for each grid row.
        If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(Me.GetType(), "DeviceOnline") AndAlso _
            Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(Me.GetType(), "DeviceNotCommissionned") Then
            Dim newImages As New Braretix.Shared.Collections.PowerList(Of Bitmap)

            newImages.Add(CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "DeviceOnline"), System.Drawing.Bitmap))
            newImages.Add(CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "DeviceNotCommissionned"), System.Drawing.Bitmap))

            ' The old images are captured before Clear so they can still be disposed below.
            For Each img As Bitmap In m_ImageList.Images
                previousImages.Add(img)
            Next

            m_ImageList.Images.Clear()
            m_ImageList.Images.AddRange(newImages.ToArray)
            m_ImageList.Images.SetKeyName(0, "DeviceOnline")
            m_ImageList.Images.SetKeyName(1, "DeviceNotCommissionned")
        End If
        ' If no customizable property exists, the array is empty and nothing is disposed.
        Braretix.Shared.Runtime.CustomizablePropertyManager.DisposeImages(previousImages.ToArray)
    End Sub

    Private Sub DeviceInformation_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The online fields are filled here rather than in Load because they need live reads from
        ' the device.
        If Me.m_Platform.DeviceIsOnline Then
            ShowOnlineInformation()
        End If
    End Sub

#End Region

#Region "Offline"
    Private Sub ShowOfflineInformation()
        Me.grpCompilation.Visible = False
        Me.grpBackup.Visible = False
        ' ScalingHelper converts design-size values to the current scaling, so 60 and 200 keep
        ' their proportions at any DPI.
        Me.grpDeviceInfo.Height = Me.ScalingHelper.ScaleHeight(60)
        Me.grpDeviceInfo.Top = Me.ScalingHelper.ScaleY(16)
        Me.txtVersion.Visible = False
        Me.lblVersion.Visible = False
        ' Removes the tab page at index 1, leaving the offline form with one fewer tab.
        Me.tbDeviceInformation.TabPages.RemoveAt(1)
        Me.Height = Me.ScalingHelper.ScaleHeight(200)

        ' update title
        Me.Text = Me.Text + "  (Disconnected)"

        Me.txtModelName.Text = Me.m_Platform.DeviceTemplate.ModelName
    End Sub

#End Region

#Region "Online"
    ''' <summary>
    ''' Every field falls back to "N/A" when its value is empty or equals the DateTime.MinValue
    ''' sentinel. Layout is resumed in Finally, so a throwing device read still leaves the form laid
    ''' out. Such exceptions are not caught here.
    ''' </summary>
    Private Sub ShowOnlineInformation()
        Try
            LayoutLogic.SuspendLayout(Me)
            ' DateTime.MinValue marks "no compilation recorded"; any other value is converted to
            ' local time and implicitly turned into text.
            If Me.m_Platform.ProjectInformation.CompilationDate = DateTime.MinValue Then
                Me.txtCompilationDate.Text = "N/A"
            Else
                Me.txtCompilationDate.Text = Me.m_Platform.ProjectInformation.CompilationDate.ToLocalTime
            End If
            If String.IsNullOrEmpty(Me.m_Platform.ProjectInformation.CompilationUser) Then
                Me.txtCompilationUser.Text = "N/A"
            Else
                Me.txtCompilationUser.Text = Me.m_Platform.ProjectInformation.CompilationUser
            End If
            If String.IsNullOrEmpty(Me.m_Platform.ProjectInformation.CompilationComputerName) Then
                Me.txtCompilationComputer.Text = "N/A"
            Else
                Me.txtCompilationComputer.Text = Me.m_Platform.ProjectInformation.CompilationComputerName
            End If
            If Me.m_Platform.ProjectInformation.BackupDate = DateTime.MinValue Then
                Me.txtBackupDate.Text = "N/A"
            Else
                Me.txtBackupDate.Text = Me.m_Platform.ProjectInformation.BackupDate.ToLocalTime
            End If
            If String.IsNullOrEmpty(Me.m_Platform.ProjectInformation.BackupUser) Then
                Me.txtBackupUser.Text = "N/A"
            Else
                Me.txtBackupUser.Text = Me.m_Platform.ProjectInformation.BackupUser
            End If
            If String.IsNullOrEmpty(Me.m_Platform.ProjectInformation.BackupComputerName) Then
                Me.txtBackupComputer.Text = "N/A"
            Else
                Me.txtBackupComputer.Text = Me.m_Platform.ProjectInformation.BackupComputerName
            End If

            ' A failed revision read yields "Unknown" rather than an exception, giving text such
            ' as "<model> Rev Unknown".
            Me.txtModelName.Text = Me.m_Platform.DeviceTemplate.ModelName + " " + Me.GetFormattedProductRevision
            ' Refreshes the version from the device before it is read, so the field shows the
            ' current value and not a cached one.
            Me.m_Platform.RefreshDeviceVersion()
            If String.IsNullOrEmpty(Me.m_Platform.DeviceVersion.ToString) Then
                Me.txtVersion.Text = "N/A"
            Else
                Me.txtVersion.Text = Me.m_Platform.DeviceVersion.ToString
            End If
            If String.IsNullOrEmpty(Me.m_Platform.DeviceMacAddress) Then
                Me.txtMacAddress.Text = "N/A"
            Else
                Me.txtMacAddress.Text = Me.m_Platform.DeviceMacAddress
            End If

            ' The device instance comes from the IBacnetService attached to the device's network
            ' object.
            Dim deviceId As String = DirectCast(Me.m_Platform.Device, Network.Data.INetworkObject).GetService(Of Network.Data.Bacnet.Services.IBacnetService).DeviceInstance.ToString
            If String.IsNullOrEmpty(deviceId) Then
                Me.txtDeviceId.Text = "N/A"
            Else
                Me.txtDeviceId.Text = deviceId
            End If

            Dim hardwareId As String = Me.m_Platform.ReadHardwareIdentifierFromDevice()
            If String.IsNullOrEmpty(hardwareId) Then
                Me.txtHardwareId.Text = "N/A"
            Else
                Me.txtHardwareId.Text = hardwareId
            End If
        Finally
            LayoutLogic.ResumeLayout(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Any exception from the read is turned into Nothing, so a device that cannot report a
    ''' revision still shows the form.
    ''' </summary>
    Private Function GetProductRevision() As Integer?
        Try
            Return Model.Platforms.Bacnet.ProductRevisionHelper.ReadDeviceProductRevision(Me.m_Platform.Device)

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function GetFormattedProductRevision() As String
        Dim revision As Integer? = GetProductRevision()
        ' A revision of 4 gives "Rev 4", and no value gives "Rev Unknown".
        Return String.Format("Rev {0}", If(revision.HasValue, revision.Value, "Unknown"))
    End Function

    Private Sub tbDeviceInformation_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles tbDeviceInformation.Selecting
        ' The flag is set before the refresh, so if the refresh fails, the tab does not retry it
        ' on later selections.
        If tbDeviceInformation.SelectedTab.Name = "DeviceExtensions" AndAlso Not m_DeviceExtensionsLoaded Then
            m_DeviceExtensionsLoaded = True
            RefreshDeviceExtensions()
        End If
    End Sub

    ''' <summary>
    ''' The link and the icon share this handler. Each click clears the grid and queries it again
    ''' from the device.
    ''' </summary>
    Private Sub lnkRefresh_LinkClicked(sender As Object, e As EventArgs) Handles lnkRefresh.LinkClicked, lblRefresh.Click
        RefreshDeviceExtensions()
    End Sub

    Private Sub lnkCopy_LinkClicked(sender As Object, e As EventArgs) Handles lnkCopy.LinkClicked, lblCopy.Click
        ' Column 0 holds the status icon and is hidden during the copy, so the clipboard gets only
        ' the text columns. The column comes back afterwards and the selection is cleared.
        LayoutLogic.SuspendLayout(dgvExternalDevices)
        dgvExternalDevices.Columns(0).Visible = False
        dgvExternalDevices.SelectAll()
        ' With no rows there is no clipboard content. An empty string is placed instead so the
        ' previous clipboard data is still replaced; True keeps the data after the application
        ' exits.
        If dgvExternalDevices.GetClipboardContent() Is Nothing Then
            Clipboard.SetDataObject(String.Empty, True)
        Else
            Clipboard.SetDataObject(dgvExternalDevices.GetClipboardContent(), True)
        End If
        dgvExternalDevices.ClearSelection()
        dgvExternalDevices.Columns(0).Visible = True
        LayoutLogic.ResumeLayout(dgvExternalDevices)
    End Sub

    ''' <summary>
    ''' Only the name column gets custom ordering. Other columns leave Handled False and use the
    ''' built-in comparer.
    ''' </summary>
    Private Sub dataGridView1_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles dgvExternalDevices.SortCompare
        If e.Column.Name = "dgvExternalDevicesNameColumn" Then
            ' Try to sort based on the "Name" column.
            Dim name1 As String = String.Empty
            Dim name2 As String = String.Empty
            If e.CellValue1 IsNot Nothing Then
                name1 = CStr(e.CellValue1)
            End If
            If e.CellValue2 IsNot Nothing Then
                name2 = CStr(e.CellValue2)
            End If

            ' The comparison is a plain string CompareTo, so it follows the current culture's
            ' rules.
            e.SortResult = name1.CompareTo(name2)

            ' If the Names are equal, use the Number column to break the tie.
            If e.SortResult = 0 Then
                ' Convert.ToInt32 turns an empty cell into 0. Two rows both named "Sensor" with
                ' numbers 2 and 1 therefore sort as 1 then 2.
                Dim number1 As Integer = Convert.ToInt32(dgvExternalDevices.Rows(e.RowIndex1).Cells("dgvExternalDevicesNumberColumn").Value)
                Dim number2 As Integer = Convert.ToInt32(dgvExternalDevices.Rows(e.RowIndex2).Cells("dgvExternalDevicesNumberColumn").Value)

                ' Sort on the "Number" column.
                e.SortResult = number1.CompareTo(number2)
            End If

            ' Mark the event as handled, so that the built-in comparer will
            ' not be used.
            e.Handled = True

        End If
    End Sub

    ''' <summary>
    ''' Returns without touching the grid when there is no platform or the device is offline. Only
    ''' available extensions become rows, and each gets the "DeviceOnline" image at index 0.
    ''' </summary>
    Private Sub RefreshDeviceExtensions()
        If Me.Platform Is Nothing OrElse Not Me.Platform.DeviceIsOnline Then
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim bacPlatform As Model.Platforms.Bacnet.BacnetPlatform = Me.Platform
            Dim extManager As New Model.Platforms.Bacnet.BacnetDeviceExtensionInfoManager(bacPlatform)
            Dim deviceExtensions As List(Of Model.Platforms.Common.DeviceExtensionInfo) = extManager.GetAllDeviceExtensionInfo()

            dgvExternalDevices.Rows.Clear()
            For Each extensionInfo In deviceExtensions
                If extensionInfo.IsDeviceAvailable Then
                    dgvExternalDevices.Rows.Add(m_ImageList.Images(0), extensionInfo.Name, extensionInfo.Index, extensionInfo.HardwareIdentifier, extensionInfo.GetVersion.ToString)
                End If
            Next

            ' Sorting by the name column goes through the SortCompare handler, so names tie-break
            ' on number. The glyph is then cleared so the header shows no arrow.
            dgvExternalDevices.Sort(dgvExternalDevices.Columns("dgvExternalDevicesNameColumn"), System.ComponentModel.ListSortDirection.Ascending)
            dgvExternalDevices.SortedColumn.HeaderCell.SortGlyphDirection = SortOrder.None
        Catch exFieldBus As Network.Data.Bacnet.BcpProtocol.FieldBus.FieldBusTransactionException
            ' Firmware version used to read this property is wrong, do not crash.
            MessageBox.Show("The current device firmware does not support this feature.", Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Only field-bus transaction failures are reported and logged here; any other
            ' exception propagates to the caller.
            Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(exFieldBus)
        Finally
            ' The count comes from the rows in the grid. One row gives "1 online extension
            ' detected", three give "3 online extensions detected", and zero gives "0 online
            ' extension detected".
            lblOnlineDevices.Text = String.Format("{0} online extension{1} detected", dgvExternalDevices.Rows.Count, IIf(dgvExternalDevices.Rows.Count > 1, "s", String.Empty))
            Cursor.Current = Cursors.Default
        End Try
    End Sub

#End Region

End Class
End Namespace
