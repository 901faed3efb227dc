' Shows information about the device behind an IPPlatform. When the platform reports the device
' online, the form fills compilation, network and identity fields from an
' IPDeviceInformationHelper and lists device extensions in a grid. When the device is offline, the
' layout shrinks to show the model name only. Platform must be set before the form loads, because
' its setter creates the helper that Load, the refresh links and the extension grid all read.
' Extensions are queried again when the extensions tab is first selected and on each refresh
' click.
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Win
Imports Braretix.Shared.UnManaged
Imports Braretix.Win.Controls

Partial Public Class BacnetIPDeviceInformation

#Region "Private Fields"

	Private m_Platform As IPPlatform
	Private m_DeviceInformationHelper As IPDeviceInformationHelper
	''' <summary>
	''' Set on the first selection of the extensions tab, so later selections reuse what is shown
	''' instead of querying the device again.
	''' </summary>
	Private m_DeviceExtensionsLoaded As Boolean

#End Region

#Region "Constructors & Destructor"

	Public Sub New()
		MyBase.New()

		Me.InitializeComponent()
	End Sub

#End Region


#Region "Properties"

	''' <summary>
	''' Get or set the platform
	''' </summary>
	Public Property Platform As IPPlatform
		Get
			Return m_Platform
		End Get
		Set(value As IPPlatform)
			m_Platform = value
			' A new helper is built on every assignment, so the form always reads data for the
			' platform it was last given.
			m_DeviceInformationHelper = New IPDeviceInformationHelper(m_Platform)
		End Set
	End Property

#End Region

#Region "Local Methods"

	Private Sub DeviceInformation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Set the name of the compiled help file and then display
		' help when F1 is pressed and this form has focus.
		Me.HelpProvider1.HelpNamespace = Braretix.Gpl.UI.GplApplication.GetHelpFileNamePath()

		' Images are swapped before the grid is filled, because DisplayDeviceExtensions reads
		' image index 0 from m_ImageList.
		Me.UpdateImages()

		If Me.Platform.DeviceIsOnline Then
			Me.ShowOnlineInformation()
		Else
			Me.ShowOfflineInformation()
		End If
	End Sub

	''' <summary>
	''' For each customizable image that exists, the current bitmap is collected and replaced. All
	''' old bitmaps are disposed together at the end, once no control still references them.
	''' </summary>
	Private Sub UpdateImages()
		Dim imagesToDispose As New List(Of Bitmap)

		If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(Me.GetType, "RepeatHS") Then
			If Me.lblRefresh.Image IsNot Nothing Then
				imagesToDispose.Add(CType(Me.lblRefresh.Image, Bitmap))
			End If
			Me.lblRefresh.Image = CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType, "RepeatHS"), Bitmap)
		End If
		If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(Me.GetType, "Copy") Then
			If Me.lblCopy.Image IsNot Nothing Then
				imagesToDispose.Add(CType(Me.lblCopy.Image, Bitmap))
			End If
			Me.lblCopy.Image = CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType, "Copy"), Bitmap)
		End If
		' The image list is replaced only when both images exist, so index 0 and index 1 always
		' hold a matching pair.
		If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(Me.GetType, "DeviceOnline") AndAlso Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(Me.GetType, "DeviceNotCommissionned") Then
			Dim newImages As New Braretix.Shared.Collections.PowerList(Of Bitmap)

			newImages.Add(CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType, "DeviceOnline"), Bitmap))
			newImages.Add(CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType, "DeviceNotCommissionned"), Bitmap))

			For Each i As Image In Me.m_ImageList.Images
				imagesToDispose.Add(CType(i, Bitmap))
			Next

			' Clearing first makes the new images land at indexes 0 and 1, which the SetKeyName
			' calls below depend on.
			Me.m_ImageList.Images.Clear()

			Me.m_ImageList.Images.AddRange(newImages.ToArray)
			Me.m_ImageList.Images.SetKeyName(0, "DeviceOnline")
			Me.m_ImageList.Images.SetKeyName(1, "DeviceNotCommissionned")
		End If
		Braretix.Shared.Runtime.CustomizablePropertyManager.DisposeImages(imagesToDispose.ToArray)
	End Sub

	Private Sub ShowOfflineInformation()
		Me.grpCompilation.Visible = False
		' Sizes are given as design values and passed through ScalingHelper, so the collapsed
		' layout follows the display scaling.
		Me.grpDeviceInfo.Height = ScalingHelper.ScaleHeight(60)
		Me.grpDeviceInfo.Top = ScalingHelper.ScaleY(16)
		' The model row moves up into the position of the hidden name row.
		Me.lblModel.Top = Me.lblName.Top
		Me.txtModelName.Top = Me.txtName.Top
		Me.lblName.Visible = False
		Me.txtName.Visible = False
		' The page at index 1 is removed by position, so this depends on the designer's tab order.
		Me.tbDeviceInformation.TabPages.RemoveAt(1)
		Me.Height = ScalingHelper.ScaleHeight(210)

		Me.Text += "  (Disconnected)"

		Me.txtModelName.Text = Me.Platform.DeviceTemplate.ModelName
	End Sub

	Private Sub ShowOnlineInformation()
		' Date.MinValue marks that no compilation is recorded and is shown as N/A.
		If Me.m_DeviceInformationHelper.LastCompilationDate = Date.MinValue Then
			Me.txtCompilationDate.Text = "N/A"
		Else
			Me.txtCompilationDate.Text = CStr(Me.m_DeviceInformationHelper.LastCompilationDate)
		End If
		If String.IsNullOrEmpty(Me.m_DeviceInformationHelper.LastCompilationUser) Then
			Me.txtCompilationUser.Text = "N/A"
		Else
			Me.txtCompilationUser.Text = Me.m_DeviceInformationHelper.LastCompilationUser
		End If
		If String.IsNullOrEmpty(Me.m_DeviceInformationHelper.LastCompilationComputerName) Then
			Me.txtCompilationComputer.Text = "N/A"
		Else
			Me.txtCompilationComputer.Text = Me.m_DeviceInformationHelper.LastCompilationComputerName
		End If

		If String.IsNullOrEmpty(Me.m_DeviceInformationHelper.DeviceName) Then
			Me.txtName.Text = "N/A"
		Else
			Me.txtName.Text = Me.m_DeviceInformationHelper.DeviceName
		End If
		If String.IsNullOrEmpty(Me.m_DeviceInformationHelper.DeviceModelName) Then
			Me.txtModelName.Text = "N/A"
		Else
			Me.txtModelName.Text = Me.m_DeviceInformationHelper.DeviceModelName
		End If
		If Me.m_DeviceInformationHelper.DeviceVersion Is Nothing Then
			Me.txtVersion.Text = "N/A"
		Else
			Me.txtVersion.Text = Me.m_DeviceInformationHelper.DeviceVersion.ToString
		End If
		If Me.m_DeviceInformationHelper.DeviceIPAddress Is Nothing Then
			Me.txtIPAddress.Text = "N/A"
		Else
			Me.txtIPAddress.Text = Me.m_DeviceInformationHelper.DeviceIPAddress.ToString
		End If
		If String.IsNullOrEmpty(Me.m_DeviceInformationHelper.DeviceMacAddress) Then
			Me.txtMacAddress.Text = "N/A"
		Else
			Me.txtMacAddress.Text = Me.m_DeviceInformationHelper.DeviceMacAddress
		End If
		If Me.m_DeviceInformationHelper.DevicePrimaryWiFiIPAddress Is Nothing Then
			Me.txtWiFiIPAddress.Text = "N/A"
		Else
			Me.txtWiFiIPAddress.Text = Me.m_DeviceInformationHelper.DevicePrimaryWiFiIPAddress.ToString
		End If
		If String.IsNullOrEmpty(Me.m_DeviceInformationHelper.DevicePrimaryWiFiMacAddress) Then
			Me.txtWiFiMacAddress.Text = "N/A"
		Else
			Me.txtWiFiMacAddress.Text = Me.m_DeviceInformationHelper.DevicePrimaryWiFiMacAddress
		End If
		' Integer.MinValue marks an unknown device instance.
		If Me.m_DeviceInformationHelper.DeviceInstance = Integer.MinValue Then
			Me.txtDeviceId.Text = "N/A"
		Else
			Me.txtDeviceId.Text = Me.m_DeviceInformationHelper.DeviceInstance.ToString
		End If
		If String.IsNullOrEmpty(Me.m_DeviceInformationHelper.HostId) Then
			Me.txtHostID.Text = "N/A"
		Else
			Me.txtHostID.Text = Me.m_DeviceInformationHelper.HostId
		End If

		' The extensions shown here come from the helper's current data; no refresh is requested.
		Me.DisplayDeviceExtensions()
	End Sub

	Private Sub tbDeviceInformation_Selecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles tbDeviceInformation.Selecting
		If Me.tbDeviceInformation.SelectedTab.Name = "DeviceExtensions" Then
			' The tab "Device Extensions" is getting selected
			If Me.m_DeviceExtensionsLoaded = False Then
				Me.m_DeviceExtensionsLoaded = True
				Me.lnkRefresh_LinkClicked(sender, EventArgs.Empty)
			End If
		End If
	End Sub

	Private Sub lnkRefresh_LinkClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.LinkClicked, lblRefresh.Click
		Try
			' The Finally block restores the cursor even when the refresh throws.
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

			Me.m_DeviceInformationHelper.RefreshDeviceInformation(True)
			Me.DisplayDeviceExtensions()
		Finally
			System.Windows.Forms.Cursor.Current = Cursors.Default
		End Try
	End Sub

	''' <summary>
	''' Column 0 holds the status image, so it is hidden while the selection is copied. This leaves
	''' only the text columns on the clipboard. LayoutLogic suspends and resumes the grid layout
	''' around the temporary change.
	''' </summary>
	Private Sub lnkCopy_LinkClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCopy.LinkClicked, lblCopy.Click
		' Suspend datagridview layout
		LayoutLogic.SuspendLayout(Me.dgvExternalDevices)

		' Hide first column
		Me.dgvExternalDevices.Columns(0).Visible = False

		' Select grid content
		Me.dgvExternalDevices.SelectAll()

		' GetClipboardContent returns Nothing when nothing is selected, for example when the grid
		' is empty. In that case an empty string is placed instead. Passing True keeps the data on
		' the clipboard after the application exits.
		If Me.dgvExternalDevices.GetClipboardContent Is Nothing Then

			System.Windows.Forms.Clipboard.SetDataObject(String.Empty, True)
		Else
			' Copy to clipboard
			System.Windows.Forms.Clipboard.SetDataObject(Me.dgvExternalDevices.GetClipboardContent, True)

		End If

		' Clear selection
		Me.dgvExternalDevices.ClearSelection()

		' Restore grid look
		Me.dgvExternalDevices.Columns(0).Visible = True

		' Resume datagridview layout
		LayoutLogic.ResumeLayout(Me.dgvExternalDevices)
	End Sub

	''' <summary>
	''' Rows are ordered by device name, with a null name treated as an empty string, using
	''' String.CompareTo. Other columns keep the default sort because Handled is set only for the
	''' name column.
	''' </summary>
	Private Sub dataGridView1_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles dgvExternalDevices.SortCompare
		' Try to sort based on the contents of the cell in the current column.
		If e.Column.Name = "dgvExternalDevicesNameColumn" Then
			' Get the text content of the name column cells

			Dim asciiDeviceName1 As String = String.Empty
			Dim asciiDeviceName2 As String = String.Empty

			If e.CellValue1 IsNot Nothing Then
				asciiDeviceName1 = CStr(e.CellValue1)
			End If

			If e.CellValue2 IsNot Nothing Then
				asciiDeviceName2 = CStr(e.CellValue2)
			End If

			e.SortResult = asciiDeviceName1.CompareTo(asciiDeviceName2)

			' Equal names fall back to the number column, compared as integers. For example, two
			' rows named "A" with numbers 3 and 1 sort as 1 then 3.
			If e.SortResult = 0 Then
				' Both device names are equal, compare device numbers

				Dim deviceNumber1 As Int32 = Convert.ToInt32(Me.dgvExternalDevices.Rows.Item(e.RowIndex1).Cells("dgvExternalDevicesNumberColumn").Value)
				Dim deviceNumber2 As Int32 = Convert.ToInt32(Me.dgvExternalDevices.Rows.Item(e.RowIndex2).Cells("dgvExternalDevicesNumberColumn").Value)

				e.SortResult = deviceNumber1.CompareTo(deviceNumber2)
			End If

			e.Handled = True
		End If
	End Sub

	Private Sub DisplayDeviceExtensions()
		' Nothing is drawn offline, so the grid and the count label keep whatever they already
		' show.
		If Me.Platform.DeviceIsOnline Then
			Try
				' The grid is rebuilt from scratch on each call, so repeated refreshes do not
				' duplicate rows.
				Me.dgvExternalDevices.Rows.Clear()

				For Each deviceExtensionInfo As Braretix.Network.Data.Services.DeviceExtensionInfo In Me.m_DeviceInformationHelper.DeviceExtensions
					Dim deviceExtensionVersionInfo As String = "N/A"

					If deviceExtensionInfo.Version IsNot Nothing Then
						' An extension with a Version is shown as "Version Rev ProductRevision",
						' for example "2.1 Rev 4". An extension without one is shown as N/A.
						deviceExtensionVersionInfo = String.Format("{0} Rev {1}", deviceExtensionInfo.Version, deviceExtensionInfo.ProductRevision)
					End If
					' Index is shown one-based, so an extension at Index 0 appears as number 1.
					Me.dgvExternalDevices.Rows.Add(New Object() {Me.m_ImageList.Images(0), Me.m_DeviceInformationHelper.GetDeviceExtensionName(deviceExtensionInfo), deviceExtensionInfo.Index + 1, deviceExtensionInfo.UniqueId, deviceExtensionVersionInfo})
				Next
			Finally
				' The count is written in Finally, so the label matches the rows actually added
				' even if adding a row throws partway. One row reads "1 online extension
				' detected", and two rows read "2 online extensions detected".
				Me.lblOnlineDevices.Text = String.Format("{0} online extension{1} detected", Me.dgvExternalDevices.Rows.Count, IIf(Me.dgvExternalDevices.Rows.Count > 1, "s", String.Empty))
			End Try
		End If
	End Sub

#End Region

End Class
