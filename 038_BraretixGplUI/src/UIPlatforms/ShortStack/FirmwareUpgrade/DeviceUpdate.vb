' Pushes a firmware file to each device selected in the wizard, one block at a time on a
' background worker, and records one result object per device in the wizard data. ShowPage reads
' the file from the wizard data and calls UpdateDevices, which sizes the progress bars and starts
' the worker. For each device, DoWork runs IsDeviceReadyForDownload (online state, model type,
' version, major-version rule) and then DownloadToDevice. Progress reports from the download drive
' the per-device bar and a moving-average estimate of remaining time on the UI thread. CanCancel
' only requests cancellation, and the worker's completion is what advances the wizard.
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Win.Wizard
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data

Namespace UIPlatforms.ShortStack.FirmwareUpgrade
    Public Class DeviceUpdate
        Implements IWizardPage

#Region "Private variables"
        ''' <summary>
        ''' Bytes per packet, which also sets the block count: a 10,000-byte file gives
        ''' Ceiling(10000 / 4500) = 3 blocks.
        ''' </summary>
        Private Const FileBlockSize As Integer = 4500
        ''' <summary>
        ''' Number of recent per-block durations averaged for the time estimate.
        ''' </summary>
        Private Const TicksDurationRecordSize As Integer = 10
        Private m_Wizard As WizardManager
        Private m_Application As GplApplication
        Private m_CurrentDevice As IDevice
        ''' <summary>
        ''' Devices finished so far; it is only incremented in UpdateTotalProgress on the UI thread.
        ''' </summary>
        Private m_DeviceCount As Integer
        ''' <summary>
        ''' Result for the device being processed, written by the worker loop and by the readiness
        ''' checks, then appended to DeviceUpdateInfo.
        ''' </summary>
        Private m_CurrentUpgradeFirmwareResults As UpgradeFirmwareResults
        Private m_NumberOfBlocks As Integer
        Private m_NumberOfDevices As Integer
        ''' <summary>
        ''' Timestamp of the last timing sample; it is reset after every estimate so each sample
        ''' measures only the time since the previous report.
        ''' </summary>
        Private m_DeviceUpgradeStartDate As DateTime
        Private m_LastTicksDurationComputed As Long
        ''' <summary>
        ''' A VB array bound is the upper index, so this holds 11 slots (0 to 10); the extra slot
        ''' receives the newest sample once the window is full.
        ''' </summary>
        Private m_TicksDurationComputedRecord() As Long = New Long(TicksDurationRecordSize) {}
        Private m_NumberOfTicksDuration As Integer
        Private m_LastTotalRemainingTimeComputed As TimeSpan
        Private m_FirmwareFile As FirmwareFile
        ''' <summary>
        ''' Initial per-block estimate in ticks of 100 ns, i.e. one second per block until real
        ''' samples arrive.
        ''' </summary>
        Private m_BlockTimeEstimate As Long = 10000000
        Private m_Log As NLog.Logger = NLog.LogManager.GetLogger(LoggerNameProvider.UpgradeFirmware)
        Private m_PageMapIcon As Image
#End Region

#Region "Public properties"

#Region "IWizardPage"

        Public Property Application As GplApplication
            Get
                Return m_Application
            End Get
            Set(value As GplApplication)
                m_Application = value
            End Set
        End Property

        Public Property Wizard() As WizardManager Implements IWizardPage.Wizard
            Get
                Return Me.m_Wizard
            End Get
            Set(ByVal Value As WizardManager)
                Me.m_Wizard = Value
            End Set
        End Property

        Public ReadOnly Property CanBeShown() As Boolean Implements IWizardPage.CanBeShown
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property ControlToDisplay() As Control Implements IWizardPage.ControlToDisplay
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property MapDescription() As String Implements IWizardPage.MapDescription
            Get
                Return "Upgrade devices"
            End Get
        End Property

        Public ReadOnly Property PageDescription() As String Implements IWizardPage.PageDescription
            Get
                Return "Upgrading selected devices"
            End Get
        End Property

        Public ReadOnly Property PageImage() As Image Implements IWizardPage.PageImage
            Get
                Return Nothing
            End Get
        End Property

        Public Property PageMapIcon() As Image Implements IWizardPage.PageMapIcon
            Get
                Return Nothing
            End Get
            Set(value As Image)
                Me.m_PageMapIcon = value
            End Set
        End Property

#End Region

#End Region

#Region "Wizard page functions"

        ''' <summary>
        ''' Always returns False, so the wizard never cancels directly. On Yes it locks the buttons
        ''' and asks the worker to stop, and RunWorkerCompleted then moves the wizard on.
        ''' </summary>
        Public Function CanCancel() As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanCancel
            If (MessageBox.Show("Are you sure you want to cancel ?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes) Then
                Me.m_Wizard.BlockControlButtons(ControlButtons.All)
                Me.lblStatus.Text = "Status: Processing Upgrade Cancellation ..."
                Me.bgWorker.CancelAsync()
            End If
            Return False
        End Function

        Public Function CanChangePage(direction As PageChangeDirection) As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanChangePage
            Return True
        End Function

        ''' <summary>
        ''' Form.Update repaints the page before the worker starts.
        ''' </summary>
        Public Sub ShowPage() Implements Braretix.Win.Wizard.IWizardPage.ShowPage
            Me.m_Wizard.BlockControlButtons(ControlButtons.Cancel Or ControlButtons.[Next])

            m_FirmwareFile = m_Wizard.GetData(Of UpgradeFirmwareWizardData).FirmwareFile

            Me.FindForm.Update()

            UpdateDevices()
        End Sub

#End Region

#Region "Updating devices"

        Private Sub UpdateDevices()
            ' Dividing with / gives a Double, so Ceiling rounds a partial last block up to a whole
            ' block.
            m_NumberOfBlocks = CInt(Math.Ceiling(m_FirmwareFile.FileInfo.Length / FileBlockSize))
            m_DeviceUpgradeStartDate = DateTime.Now
            m_NumberOfDevices = Me.m_Wizard.GetData(Of UpgradeFirmwareWizardData).SelectedDevices.Count
            prgCurrentDevice.Maximum = m_NumberOfBlocks
            prgCurrentDevice.Value = 0
            prgTotalDevice.Maximum = m_NumberOfDevices
            prgTotalDevice.Value = 0

            lblDeviceUpdated.Text = String.Format("0 / {0}", m_NumberOfDevices)
            m_DeviceCount = 0
            lblStatus.Text = "Status: Upgrading device"

            m_Log.Trace("Starting upgrade firmware process...")
            m_Log.Trace("NumberOfDevices={0}, NumberOfBlocks={1}, FileBlockSize={2}", m_NumberOfDevices, m_NumberOfBlocks, FileBlockSize)

            ' Returns immediately; the device loop runs in bgWorker_DoWork on a worker thread.
            bgWorker.RunWorkerAsync()
        End Sub

        ''' <summary>
        ''' Runs on the worker thread and shares fields with the UI-thread handlers. Cancellation
        ''' doesn't break this loop; each remaining device still goes through the readiness checks
        ''' and then stops before its first packet.
        ''' </summary>
        Private Sub bgWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgWorker.DoWork
            For Each device As IDevice In Me.m_Wizard.GetData(Of UpgradeFirmwareWizardData).SelectedDevices
                m_CurrentDevice = device

                m_Log.Trace("Upgrading {0}...", m_CurrentDevice.Name)

                Try
                    ' Fetched before the result object is created, so it can be used for the reset
                    ' after a successful download.
                    Dim lonSrv = m_CurrentDevice.GetService(Of Lon.ILonService)

                    ' Initialize result object
                    m_CurrentUpgradeFirmwareResults = New UpgradeFirmwareResults(m_CurrentDevice, m_CurrentDevice.Path, m_CurrentDevice.Name, DateTime.Now)

                    ' Check device status
                    If (IsDeviceReadyForDownload()) Then

                        ' If device is ready for download 
                        If (DownloadToDevice()) Then
                            ' Update result object status
                            m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.Successful
                            m_CurrentUpgradeFirmwareResults.StatusDescription = "Firmware file successfully upgraded"

                            ' NeedReboot is only set at the end of IsDeviceReadyForDownload, so a
                            ' reset is sent only to a device that passed every check and received
                            ' all blocks.
                            If m_CurrentUpgradeFirmwareResults.NeedReboot Then
                                ' Reset device
                                m_Log.Trace("Sending a reset command to the device...")
                                lonSrv.Reset()
                            End If
                        End If
                    End If

                    m_CurrentUpgradeFirmwareResults.DateTimeEnded = DateTime.Now
                    Me.m_Wizard.GetData(Of UpgradeFirmwareWizardData).DeviceUpdateInfo.Add(m_CurrentUpgradeFirmwareResults)

                    ' Posts to the UI thread with BeginInvoke and doesn't wait, so the next device
                    ' starts while the UI is still updating.
                    UpdateTotalProgress(m_DeviceCount)
                Catch ex As Exception
                    ' Any exception from the checks, from a rethrown packet failure or from the
                    ' reset ends up here. The device is recorded as Failed with the exception
                    ' message, and the loop continues with the next device.
                    m_Log.Trace("Firmware file download failed" + Environment.NewLine + ex.ToString)

                    m_CurrentUpgradeFirmwareResults.DateTimeEnded = DateTime.Now
                    m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.Failed
                    m_CurrentUpgradeFirmwareResults.StatusDescription = "Firmware file download failed"
                    m_CurrentUpgradeFirmwareResults.AdditionnalInfo = ex.Message

                    ErrorManager.LogError(ex)
                    m_Wizard.GetData(Of UpgradeFirmwareWizardData).DeviceUpdateInfo.Add(m_CurrentUpgradeFirmwareResults)
                    UpdateTotalProgress(m_DeviceCount)
                End Try

            Next
        End Sub

        ''' <summary>
        ''' Runs once the device loop ends, whether all devices finished or cancellation stopped the
        ''' downloads.
        ''' </summary>
        Private Sub bgWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgWorker.RunWorkerCompleted
            Me.m_Wizard.GotoNext()
        End Sub

        ''' <summary>
        ''' Runs on the UI thread. ProgressPercentage carries the block number rather than a
        ''' percentage, which fits prgCurrentDevice.Maximum being the block count.
        ''' </summary>
        Private Sub bgWorker_ReportProgress(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles bgWorker.ProgressChanged
            UpdateDeviceProgress(e.ProgressPercentage, CStr(e.UserState))
        End Sub

        ''' <summary>
        ''' The percentage is rounded up, so 2 of 3 blocks shows Ceiling(66.67) = 67 %. The Sleep
        ''' then holds the calling thread, which is the UI thread here, for the given milliseconds.
        ''' </summary>
        Private Sub UpdateProgressBar(pgBar As ProgressBar, lblPercent As Label, value As Integer, time As Integer)
            pgBar.Value = value
            lblPercent.Text = String.Format("{0} %", Math.Ceiling(pgBar.Value / pgBar.Maximum * 100).ToString)
            lblPercent.Refresh()
            Threading.Thread.Sleep(time)
        End Sub

        ''' <summary>
        ''' UpdateBlockEstimate must run before UpdateDuration, because both reset
        ''' m_DeviceUpgradeStartDate and the estimate needs the elapsed time since the previous
        ''' report.
        ''' </summary>
        Private Sub UpdateDeviceProgress(deviceProgress As Integer, deviceName As String)
            UpdateProgressBar(prgCurrentDevice, lblDevicePercent, deviceProgress, 1000)
            UpdateBlockEstimate()
            UpdateDuration()
            lblCurrentDeviceName.Text = deviceName
            lblCurrentDeviceName.Refresh()
        End Sub

        ''' <summary>
        ''' Remaining time is the per-block estimate times the blocks still to send across all
        ''' devices. With 2 devices of 3 blocks, 0 devices done and block 2 reached, that is 6 - (0
        ''' * 3 + 2) = 4 blocks, or 4 s at the default estimate.
        ''' </summary>
        Private Sub UpdateDuration()
            m_LastTotalRemainingTimeComputed = New TimeSpan(m_BlockTimeEstimate * ((prgTotalDevice.Maximum * prgCurrentDevice.Maximum) - ((prgTotalDevice.Value * prgCurrentDevice.Maximum) + prgCurrentDevice.Value)))
            lblRemainingTime.Text = DateTimeTools.ConvertTimeSpanToText(m_LastTotalRemainingTimeComputed)
            lblRemainingTime.Refresh()
            m_DeviceUpgradeStartDate = DateTime.Now
        End Sub

        ''' <summary>
        ''' Keeps a moving average of the time between progress reports. The divisor is never zero,
        ''' because the count is incremented on the first sample before the division.
        ''' </summary>
        Private Sub UpdateBlockEstimate()
            m_LastTicksDurationComputed = DateTime.Now.Subtract(m_DeviceUpgradeStartDate).Ticks
            ' The count stops at TicksDurationRecordSize, so once full, every new sample goes into
            ' the last slot and the samples shift down to keep the latest ones.
            m_TicksDurationComputedRecord(m_NumberOfTicksDuration) = m_LastTicksDurationComputed

            If m_NumberOfTicksDuration < TicksDurationRecordSize Then
                m_NumberOfTicksDuration += 1
            Else
                ' Shifts slots 1 to 10 down to 0 to 9, so the summed range 0 to 9 holds the latest
                ' ten samples.
                Array.Copy(m_TicksDurationComputedRecord, 1, m_TicksDurationComputedRecord, 0, TicksDurationRecordSize)
            End If

            Dim sumOfTicksDuration As Long

            For index = 0 To m_NumberOfTicksDuration - 1
                sumOfTicksDuration += m_TicksDurationComputedRecord(index)
            Next

            ' For example, samples of 8 s and 12 s give a count of 2 and an estimate of 10 s per
            ' block, in ticks.
            m_BlockTimeEstimate = CLng(sumOfTicksDuration / m_NumberOfTicksDuration)

            m_DeviceUpgradeStartDate = DateTime.Now
        End Sub

        Private Delegate Sub UpdateTotalProgressDelegate(totalProgress As Integer)

        ''' <summary>
        ''' When called from the worker, it re-posts itself to the UI thread. The body ignores its
        ''' argument and works from m_DeviceCount.
        ''' </summary>
        Private Sub UpdateTotalProgress(totalProgress As Integer)
            If Me.InvokeRequired Then
                Me.BeginInvoke(New UpdateTotalProgressDelegate(AddressOf UpdateTotalProgress), New Object() {m_DeviceCount})
            Else
                ' Fills the device bar to its maximum, because failed or skipped devices never
                ' reported all their blocks.
                UpdateProgressBar(prgCurrentDevice, lblDevicePercent, m_NumberOfBlocks, 1000)
                m_DeviceCount += 1

                ' The status reads "Upgrade completed" once every selected device has been
                ' handled, or as soon as cancellation is pending.
                If (m_DeviceCount <> m_Wizard.GetData(Of UpgradeFirmwareWizardData).SelectedDevices.Count AndAlso Not bgWorker.CancellationPending) Then
                    gbUpdateProcess.Enabled = False
                    lblStatus.Text = "Status: Upgrading device"
                    lblStatus.Refresh()
                    gbUpdateProcess.Enabled = True
                Else
                    lblStatus.Text = "Status: Upgrade completed"
                    lblStatus.Refresh()
                End If

                lblDeviceUpdated.Text = String.Format("{0} / {1}", m_DeviceCount, m_NumberOfDevices)
                lblDeviceUpdated.Refresh()
                ' Runs while the total bar still shows the old count and the device bar is full,
                ' so the remaining blocks come out right. With 2 devices of 3 blocks, after the
                ' first device: 6 - (0 * 3 + 3) = 3.
                UpdateDuration()
                UpdateProgressBar(prgTotalDevice, lblTotalPercent, m_DeviceCount, 1000)
            End If
        End Sub

        ''' <summary>
        ''' Returns False only on cancellation; a packet failure is rethrown to DoWork instead.
        ''' </summary>
        Private Function DownloadToDevice() As Boolean
            Using fileStream = New IO.FileStream(m_FirmwareFile.FileInfo.FullName, IO.FileMode.Open, IO.FileAccess.Read)
                fileStream.Seek(0, IO.SeekOrigin.Begin)

                ' The loop never seeks between packets, so each packet starts wherever the
                ' previous SendFirmwarePacketToDevice call left the stream's position.
                For indexBlock As Integer = 0 To m_NumberOfBlocks - 1
                    Try
                        ' Checked before each packet, so cancellation takes effect between blocks
                        ' and not in the middle of one.
                        If bgWorker.CancellationPending Then
                            m_Log.Trace("Operation cancelled")

                            ' Update result object status
                            m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.Failed
                            m_CurrentUpgradeFirmwareResults.StatusDescription = "Operation cancelled"
                            m_CurrentUpgradeFirmwareResults.AdditionnalInfo = "Cancelled by user"
                            Return False
                        End If

                        m_Log.Trace("Sending packet {0} of {1} ({2} bytes)...", indexBlock + 1, m_NumberOfBlocks, FileBlockSize)

                        m_FirmwareFile.SendFirmwarePacketToDevice(fileStream, m_CurrentDevice, FileBlockSize)
                    Catch ex As Exception
                        m_Log.Trace("Sending packet failed" + Environment.NewLine + ex.ToString)
                        fileStream.Close()
                        Throw
                    Finally
                        If Not bgWorker.CancellationPending Then
                            bgWorker.ReportProgress(indexBlock + 1, m_CurrentDevice.Name)
                        End If
                    End Try
                Next
            End Using

            m_Log.Trace("File download completed")

            Return True
        End Function

        ''' <summary>
        ''' Firmware files whose model template type isn't None skip the device check. Otherwise the
        ''' device's model type must match the file's model type or one of its listed compatible
        ''' types, ignoring case. If the device platform isn't a ShortStackPlatform, CType throws
        ''' and DoWork records the device as Failed.
        ''' </summary>
        Private Function IsModelTypeCompatible() As Boolean
            m_Log.Trace("Verifying model type compatibility...")

            If (m_FirmwareFile.ModelTemplate.Type <> DeviceTemplateType.None) Then
                m_Log.Trace("OK (extension firmware file)")
                Return True
            End If

            Dim modelTypeAllowed As Boolean = False

            ' Verify the model type of the firmware file
            Using devicePlatform As ShortStackPlatform = CType(PlatformManager.GetDevicePlatform(Me.m_CurrentDevice, Me.Application.MainForm), ShortStackPlatform)
                Dim deviceModelType As String = devicePlatform.ReadModelTypeFromDevice()

                If (m_FirmwareFile.ModelType.Equals(deviceModelType, StringComparison.InvariantCultureIgnoreCase)) Then
                    m_Log.Trace("OK (DeviceModelType={0}, FirmwareFileModelType={1})", deviceModelType, m_FirmwareFile.ModelType)
                    modelTypeAllowed = True
                Else
                    For Each modelTypeVer In m_FirmwareFile.FirmwareUpgradeComponent.CompatibleDeviceModelTypes
                        If (modelTypeVer.Equals(deviceModelType, StringComparison.InvariantCultureIgnoreCase)) Then
                            m_Log.Trace("OK (DeviceModelType={0}, FirmwareFileCompatibleModelType={1})", deviceModelType, modelTypeVer)
                            modelTypeAllowed = True
                            Exit For
                        End If
                    Next
                End If
            End Using

            Return modelTypeAllowed
        End Function

        ''' <summary>
        ''' Reads the device's version for the file's component id and stores it as PreviousVersion.
        ''' An equal or newer device version counts as up to date, so file 2.1 against device 2.1 or
        ''' 2.3 returns True.
        ''' </summary>
        Private Function IsFirmwareVersionAlreadyUpToDate() As Boolean
            Dim firmwareUpToDate As Boolean = False
            m_Log.Trace("Reading device firmware version...")

            ' Verify the firmware version of the device
            Using devicePlatform As ShortStackPlatform = CType(PlatformManager.GetDevicePlatform(Me.m_CurrentDevice, Me.Application.MainForm), ShortStackPlatform)
                Dim deviceVersion As Version = devicePlatform.ReadVersionFromDevice(CByte(m_FirmwareFile.FirmwareUpgradeComponent.VersionId))

                ' Update result object with device version
                m_CurrentUpgradeFirmwareResults.PreviousVersion = deviceVersion
                m_Log.Trace("DeviceVersion=" + deviceVersion.ToString)
                m_Log.Trace("FirmwareFileVersion=" + m_FirmwareFile.Version.ToString)

                If (m_FirmwareFile.Version.CompareTo(deviceVersion) <= 0) Then
                    m_Log.Trace("Device already up-to-date")
                    firmwareUpToDate = True
                End If
            End Using

            Return firmwareUpToDate
        End Function

        ''' <summary>
        ''' Checks run in order: online state, model type, version, then the major-version rule.
        ''' Each failure stores its status and returns False, and DoWork then skips the download.
        ''' </summary>
        Private Function IsDeviceReadyForDownload() As Boolean
            Dim deviceLonSrv = m_CurrentDevice.GetService(Of Lon.ILonService)

            m_Log.Trace("Refreshing device state...")
            deviceLonSrv.RefreshState()

            m_Log.Trace("Device state is " + deviceLonSrv.State.ToString)

            If Not (deviceLonSrv.State = Lon.DeviceState.Online) Then
                ' Update result object status
                m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.Failed
                m_CurrentUpgradeFirmwareResults.StatusDescription = "Device not online"

                Return False
            End If

            If Not (IsModelTypeCompatible()) Then
                ' Update result object status
                m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.Failed
                m_CurrentUpgradeFirmwareResults.StatusDescription = "Wrong device type"

                Return False
            End If

            ' The version read runs even when ForceUpdate is set, because AndAlso evaluates it
            ' first; that read fills the PreviousVersion used by the next check.
            If (Me.IsFirmwareVersionAlreadyUpToDate() AndAlso Not Me.m_Wizard.GetData(Of UpgradeFirmwareWizardData).ForceUpdate) Then
                ' Update result object status
                m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.AlreadyUpToDate
                m_CurrentUpgradeFirmwareResults.StatusDescription = "Device already up-to-date"

                Return False
            End If

            ' Only files whose model template type is None are held to this rule. Device 1.5 with
            ' file 2.0 is refused, while device 2.0 with file 2.1 passes.
            If m_FirmwareFile.ModelTemplate.Type = DeviceTemplateType.None AndAlso ((m_CurrentUpgradeFirmwareResults.PreviousVersion IsNot Nothing AndAlso m_CurrentUpgradeFirmwareResults.PreviousVersion.Major = 1) AndAlso (m_FirmwareFile.Version.Major = 2)) Then
                ' Update result object status
                m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.Failed
                m_CurrentUpgradeFirmwareResults.StatusDescription = "Upgrade not allowed"
                m_CurrentUpgradeFirmwareResults.AdditionnalInfo = "Upgrading device from version 1.* to version 2.* is not allowed through the selected file. The operation must be done using a special upgrade file."
                m_Log.Trace(m_CurrentUpgradeFirmwareResults.AdditionnalInfo)
                Return False
            End If

            ' Tells DoWork to reset the device once all blocks have been sent.
            m_CurrentUpgradeFirmwareResults.NeedReboot = True

            Return True
        End Function

#End Region

    End Class
End Namespace
