' Shows a dialog with details of the ShortStack device held in Platform. Load sets the help path,
' shrinks the form to an offline layout when the device is not online, and swaps in any customized
' icons. Shown fills the compilation, backup, version, model and hardware identifier fields, but
' only for an online device. The device extension grid is queried the first time its tab is
' selected and again on each refresh, and it can be copied to the clipboard. Platform must be set
' before the form loads, because Load and Shown use it without a null check.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.ShortStack
Public Class DeviceInformation
    Private m_Platform As Model.Platforms.ShortStack.ShortStackPlatform
    ''' <summary>
    ''' Set once the extension tab has triggered its first query, so that selecting the tab again
    ''' does not query the device again. The refresh link ignores this flag.
    ''' </summary>
    Private m_DeviceExtensionsLoaded As Boolean

    Public Property Platform() As Model.Platforms.ShortStack.ShortStackPlatform
        Get
            Return Me.m_Platform
        End Get
        Set(ByVal value As Model.Platforms.ShortStack.ShortStackPlatform)
            Me.m_Platform = value
        End Set
    End Property

    Private Sub DeviceInformation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
        ' The offline layout is applied during Load, before the form is first drawn. The online
        ' details are read in Shown, after the form is visible.
        If Not Me.m_Platform.DeviceIsOnline Then
            Me.ShowOfflineInformation()
        End If

        UpdateImages()
    End Sub

    ''' <summary>
    ''' Updates the icons on the pages
    ''' </summary>
    Private Sub UpdateImages()
        ' Nothing is replaced unless both status images are customized. The refresh and copy icons
        ' are only swapped inside this branch too. Replaced bitmaps are collected and disposed at
        ' the end, after the new images are assigned, so no control is left holding a disposed
        ' image.
        If CustomizablePropertyManager.Exists(Me.GetType, "DeviceOnline") AndAlso _
           CustomizablePropertyManager.Exists(Me.GetType, "DeviceNotCommissionned") Then
            Dim m_ToDispose As New List(Of Bitmap)

            If CustomizablePropertyManager.Exists(Me.GetType, "RepeatHS") Then
                If Me.lblRefresh.Image IsNot Nothing Then
                    m_ToDispose.Add(CType(Me.lblRefresh.Image, Bitmap))
                End If
                Me.lblRefresh.Image = CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "RepeatHS"), Bitmap)
            End If

            'Change link icons
            If CustomizablePropertyManager.Exists(Me.GetType, "Copy") Then
                If Me.lblCopy.Image IsNot Nothing Then
                    m_ToDispose.Add(CType(Me.lblCopy.Image, Bitmap))
                End If
                Me.lblCopy.Image = CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "Copy"), Bitmap)
            End If

            Dim m_Images As New PowerList(Of Bitmap)
            m_Images.Add(CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "DeviceOnline"), Bitmap))
            m_Images.Add(CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "DeviceNotCommissionned"), Bitmap))

            ' The current list images are collected before Clear so they can be disposed with the
            ' others.
            For Each image As Bitmap In Me.m_ImageList.Images
                m_ToDispose.Add(image)
            Next
            Me.m_ImageList.Images.Clear()
            Me.m_ImageList.Images.AddRange(m_Images.ToArray)
            ' The key names match the insertion order above. RefreshDeviceExtensions takes index 0
            ' as the row icon, so DeviceOnline has to stay first.
            Me.m_ImageList.Images.SetKeyName(0, "DeviceOnline")
            Me.m_ImageList.Images.SetKeyName(1, "DeviceNotCommissionned")
            CustomizablePropertyManager.DisposeImages(m_ToDispose.ToArray)
        End If
    End Sub

    Private Sub DeviceInformation_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        If Me.m_Platform.DeviceIsOnline Then
            Me.ShowOnlineInformation()
        End If
    End Sub

    Private Sub ShowOfflineInformation()
        Me.grpCompilation.Visible = False
        Me.grpBackup.Visible = False
        Me.grpDeviceInfo.Height = ScalingHelper.ScaleHeight(60)
        Me.grpDeviceInfo.Top = ScalingHelper.ScaleY(16)
        Me.txtVersion.Visible = False
        Me.lblVersion.Visible = False
        ' Removes whichever tab sits at index 1, so the page hidden here depends on the tab order
        ' set in the designer.
        Me.tbDeviceInformation.TabPages.RemoveAt(1)

        Me.Height = ScalingHelper.ScaleHeight(200)
        Me.Text &= "  (Disconnected)"
        Me.txtModel.Text = Me.m_Platform.DeviceTemplate.ModelName
    End Sub

    Private Sub ShowOnlineInformation()
        Try
            Win.Controls.LayoutLogic.SuspendLayout(Me)

            ' DateTime.MinValue counts as no recorded date and is shown as N/A. Empty or null
            ' strings below are treated the same way.
            If Me.m_Platform.ProjectInformation.CompilationDate = DateTime.MinValue Then
                Me.txtCompilationDate.Text = "N/A"
            Else
                Me.txtCompilationDate.Text = CStr(Me.m_Platform.ProjectInformation.CompilationDate.ToLocalTime)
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
                Me.txtBackupDate.Text = CStr(Me.m_Platform.ProjectInformation.BackupDate.ToLocalTime)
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

            ' The version is refreshed from the device before DeviceVersion is read, so the field
            ' shows the value just fetched.
            Me.m_Platform.RefreshDeviceVersion()
            Me.txtVersion.Text = Me.m_Platform.DeviceVersion.ToString()

            Me.txtModel.Text = Me.m_Platform.DeviceTemplate.ModelName

            'Get hardware ID
            Dim id As String = Me.m_Platform.ReadHardwareIdentifierFromDevice
            If String.IsNullOrEmpty(id) Then
                Me.txtHardwareId.Text = "N/A"
            Else
                Me.txtHardwareId.Text = id
            End If
        Finally
            ' Layout is resumed even when a device read throws. The exception still propagates
            ' from Shown.
            Win.Controls.LayoutLogic.ResumeLayout(Me)
        End Try

    End Sub

    Private Sub tbDeviceInformation_Selecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles tbDeviceInformation.Selecting
        ' The flag is set before the query runs, so a query that throws is not retried by
        ' selecting the tab again. Only the refresh link runs it again.
        If tbDeviceInformation.SelectedTab.Name = "DeviceExtensions" Then
            If Not Me.m_DeviceExtensionsLoaded Then
                Me.m_DeviceExtensionsLoaded = True
                Me.RefreshDeviceExtensions()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both the link and its icon label rerun the device query directly.
    ''' </summary>
    Private Sub lnkRefresh_LinkClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.LinkClicked, lblRefresh.Click
        Me.RefreshDeviceExtensions()
    End Sub

    Private Sub lnkCopy_LinkClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCopy.LinkClicked, lblCopy.Click
        Win.Controls.LayoutLogic.SuspendLayout(Me.dgvExternalDevices)

        ' Column 0 holds the status icon, as added in RefreshDeviceExtensions. It is hidden so
        ' only the text columns are copied, then shown again.
        Me.dgvExternalDevices.Columns(0).Visible = False
        Me.dgvExternalDevices.SelectAll()
        ' GetClipboardContent copies only selected cells, which is why SelectAll comes first. It
        ' returns Nothing for an empty grid, and then an empty string is placed instead. The True
        ' argument keeps the data on the clipboard after the application exits.
        If Me.dgvExternalDevices.GetClipboardContent Is Nothing Then
            Clipboard.SetDataObject(String.Empty, True)
        Else
            Clipboard.SetDataObject(Me.dgvExternalDevices.GetClipboardContent, True)
        End If
        Me.dgvExternalDevices.ClearSelection()
        Me.dgvExternalDevices.Columns(0).Visible = True

        Win.Controls.LayoutLogic.ResumeLayout(Me.dgvExternalDevices)
    End Sub

    Private Sub dataGridView1_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles dgvExternalDevices.SortCompare
        ' Only the name column gets custom ordering; other columns fall back to the grid's default
        ' comparison. Null cells compare as empty strings. For example, two rows named "Pump" with
        ' numbers 3 and 1 compare equal by name, then 3.CompareTo(1) is 1, so the row numbered 1
        ' sorts first.
        If e.Column.Name = "dgvExternalDevicesNameColumn" Then
            Dim cell1Value As String = String.Empty
            Dim cell2Value As String = String.Empty

            If e.CellValue1 IsNot Nothing Then
                cell1Value = CStr(e.CellValue1)
            End If

            If e.CellValue2 IsNot Nothing Then
                cell2Value = CStr(e.CellValue2)
            End If
            e.SortResult = cell1Value.CompareTo(cell2Value)

            If e.SortResult = 0 Then
                Dim deviceNumber1 As Integer = Convert.ToInt32(Me.dgvExternalDevices.Rows(e.RowIndex1).Cells("dgvExternalDevicesNumberColumn").Value)
                Dim deviceNumber2 As Integer = Convert.ToInt32(Me.dgvExternalDevices.Rows(e.RowIndex2).Cells("dgvExternalDevicesNumberColumn").Value)

                e.SortResult = deviceNumber1.CompareTo(deviceNumber2)
            End If

            ' Handled tells the grid to use SortResult instead of its own comparison.
            e.Handled = True
        End If
    End Sub

    Private Sub RefreshDeviceExtensions()
        ' When the platform is missing or offline, nothing runs and the grid keeps its previous
        ' rows.
        If Not Me.Platform Is Nothing AndAlso Me.Platform.DeviceIsOnline Then
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Try
                Dim manager As New ShortStackDeviceExtensionInfoManager(Me.Platform)
                Dim infos As List(Of DeviceExtensionInfo) = manager.GetAllDeviceExtensionInfo()

                ' The grid is cleared before refilling so a refresh does not duplicate rows.
                Me.dgvExternalDevices.Rows.Clear()
                For Each info As DeviceExtensionInfo In infos
                    If info.IsDeviceAvailable Then
                        ' Extensions that report as unavailable are skipped. Values are in column
                        ' order: icon, name, index, hardware identifier, version.
                        Me.dgvExternalDevices.Rows.Add(Me.m_ImageList.Images(0), info.Name, info.Index, info.HardwareIdentifier, info.GetVersion().ToString)
                    End If
                Next
                ' The sort goes through the SortCompare handler above, and the header's sort arrow
                ' is then hidden.
                Me.dgvExternalDevices.Sort(Me.dgvExternalDevices.Columns("dgvExternalDevicesNameColumn"), System.ComponentModel.ListSortDirection.Ascending)
                Me.dgvExternalDevices.SortedColumn.HeaderCell.SortGlyphDirection = SortOrder.None
            Finally
                ' This runs in Finally, so the label and cursor are reset even when the query
                ' throws. The plural "s" is added only above one: 2 rows gives "2 online
                ' extensions detected", while 0 or 1 rows use the singular.
                Me.lblOnlineDevices.Text = String.Format("{0} online extension{1} detected", Me.dgvExternalDevices.Rows.Count, IIf(Me.dgvExternalDevices.Rows.Count > 1, "s", String.Empty))
                Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub
End Class
End Namespace
