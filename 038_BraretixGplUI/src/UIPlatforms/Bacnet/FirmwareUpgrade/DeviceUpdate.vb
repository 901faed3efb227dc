' Uploads a firmware file to each device selected in the wizard and records one result per device
' in the wizard data. A BackgroundWorker walks the devices and sets the shared fields
' m_CurrentDevice and m_CurrentUpgradeFirmwareResults, which the check and download helpers read.
' For each device the worker checks readiness, sends the file in fixed-size blocks and may then
' request a cold restart. Block progress comes back to the UI thread through ProgressChanged, and
' per-device completion comes back through BeginInvoke. Those UI handlers update the progress bars
' and a remaining-time estimate built from measured block durations. ShowPage starts the run, and
' the worker's completion moves the wizard to the next page.
Imports System.IO
Imports NLog
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Win.Wizard
Imports Braretix.Gpl.Model.Logging

Namespace UIPlatforms.Bacnet.FirmwareUpgrade
Public Class DeviceUpdate
    Implements IWizardPage
    ''' <summary>
    ''' Bytes per packet sent to the device, and the divisor for the block count: a 10000-byte file
    ''' gives Ceiling(10000 / 4500) = 3 blocks.
    ''' </summary>
    Private Const FileBlockSize As Integer = 4500
    ''' <summary>
    ''' Size of the rolling window of block durations that is averaged into m_BlockTimeEstimate.
    ''' </summary>
    Private Const TicksDurationRecordSize As Integer = 10
    Private Delegate Sub UpdateTotalProgressDelegate(totalProgress As Integer)
    Private m_Wizard As WizardManager
    Private m_Application As GplApplication
    Private m_CurrentDevice As IDevice
    Private m_DeviceCount As Integer
    Private m_CurrentUpgradeFirmwareResults As UpgradeFirmwareResults
    Private m_NumberOfBlocks As Integer
    Private m_NumberOfDevices As Integer
    Private m_DeviceUpgradeStartDate As Date
    Private m_LastTicksDurationComputed As Long
    ''' <summary>
    ''' In VB the bound given is the upper index, so the array has 11 slots (0 to 10). The extra
    ''' slot holds the newest sample just before the window shifts.
    ''' </summary>
    Private m_TicksDurationComputedRecord(TicksDurationRecordSize) As Long
    Private m_NumberOfTicksDuration As Integer
    Private m_LastTotalRemainingTimeComputed As TimeSpan
    Private m_FirmwareFile As FirmwareFile
    ''' <summary>
    ''' Duration in ticks of 100 ns. It is used for the remaining-time display until the first block
    ''' has been measured.
    ''' </summary>
    Private m_BlockTimeEstimate As Long = 10000000 '1 sec
    Private m_Log As Logger = LogManager.GetLogger(LoggerNameProvider.UpgradeFirmware)
    Private m_PageMapIcon As Image


    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    Property Wizard() As WizardManager Implements IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(ByVal value As WizardManager)
            m_Wizard = value
        End Set
    End Property

    ReadOnly Property CanBeShown() As Boolean Implements IWizardPage.CanBeShown
        Get
            Return True
        End Get
    End Property

    ReadOnly Property ControlToDisplay() As Control Implements IWizardPage.ControlToDisplay
        Get
            Return Me
        End Get
    End Property

    ReadOnly Property MapDescription() As String Implements IWizardPage.MapDescription
        Get
            Return "Upgrade devices"
        End Get
    End Property

    ReadOnly Property PageDescription() As String Implements IWizardPage.PageDescription
        Get
            Return "Upgrading selected devices"
        End Get
    End Property

    ReadOnly Property PageImage() As System.Drawing.Image Implements IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    Public Property PageMapIcon() As System.Drawing.Image Implements IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(ByVal value As System.Drawing.Image)
            m_PageMapIcon = value
        End Set
    End Property

    Public Function CanCancel() As Boolean Implements IWizardPage.CanCancel

        ' Only asks for cancellation. On Yes the worker is signalled and the buttons are locked.
        ' The method returns False so the wizard does not leave now; the page changes later in
        ' RunWorkerCompleted, once the worker has stopped.
        If MessageBox.Show("Are you sure you want to cancel ?", ApplicationInformation.ApplicationName, _
         MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            m_Wizard.BlockControlButtons(ControlButtons.All)
            lblStatus.Text = "Status: Processing Upgrade Cancellation ..."
            bgWorker.CancelAsync()
        End If
        Return False

    End Function

    Public Function CanChangePage(ByVal direction As PageChangeDirection) As Boolean Implements IWizardPage.CanChangePage

        Return True

    End Function

    Public Sub ShowPage() Implements IWizardPage.ShowPage

        ' Navigation stays locked during the upgrade, because only the worker's completion is
        ' meant to move the wizard on.
        m_Wizard.BlockControlButtons(ControlButtons.Previous Or ControlButtons.Next)

        m_FirmwareFile = m_Wizard.GetData(Of UpgradeFirmwareWizardData)().FirmwareFile
        FindForm.Update()

        UpdateDevices()

    End Sub

    Private Sub UpdateDevices()


        '---------------------------------------------------------
        ' Retrieve informations and initialize estimate variables
        '---------------------------------------------------------

        m_NumberOfBlocks = CInt(Math.Ceiling(m_FirmwareFile.FileInfo.Length / FileBlockSize))
        ' Reference time for the first block duration measured by UpdateBlockEstimate.
        ' UpdateBlockEstimate and UpdateDuration both reset it after each measurement.
        m_DeviceUpgradeStartDate = Date.Now

        m_NumberOfDevices = m_Wizard.GetData(Of UpgradeFirmwareWizardData)().SelectedDevices.Count
        ' The per-device bar counts blocks, not percent, because ReportProgress sends the 1-based
        ' block number as its value.
        prgCurrentDevice.Maximum = m_NumberOfBlocks
        prgCurrentDevice.Value = 0
        prgTotalDevice.Maximum = m_NumberOfDevices
        prgTotalDevice.Value = 0
        lblDeviceUpdated.Text = String.Format("0 / {0}", m_NumberOfDevices)
        ' Incremented only on the UI thread in UpdateTotalProgress. It drives the status text, the
        ' device counter and the total bar.
        m_DeviceCount = 0
        lblStatus.Text = "Status: Upgrading device"

        m_Log.Trace("Starting upgrade firmware process...")
        m_Log.Trace("NumberOfDevices={0}, NumberOfBlocks={1}, FileBlockSize={2}", m_NumberOfDevices, m_NumberOfBlocks, FileBlockSize)

        '---------------------------------------------------------
        'Start Background worker
        '---------------------------------------------------------
        bgWorker.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Each device's failure is caught inside the loop, so later devices
    ''' are still processed. Cancellation is not tested here. After a cancel, each later device that
    ''' passes the readiness checks stops at DownloadToDevice's first block with a cancelled result,
    ''' so every device still gets an entry.
    ''' </summary>
    Private Sub bgWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgWorker.DoWork


        ' The loop variable is the field itself, so the helper methods can read the current
        ' device.
        For Each m_CurrentDevice In m_Wizard.GetData(Of UpgradeFirmwareWizardData)().SelectedDevices


            m_Log.Trace("Upgrading {0}...", m_CurrentDevice.Name)


            Try

                ' A fresh result object per device, stamped with the start time. Its status is
                ' filled in by whichever check or download step decides the outcome.
                m_CurrentUpgradeFirmwareResults = New UpgradeFirmwareResults(m_CurrentDevice, m_CurrentDevice.Path, m_CurrentDevice.Name, Date.Now)

                If IsDeviceReadyForDownload() Then
                    ' A False return here means the user cancelled; DownloadToDevice has already
                    ' written the cancelled status.
                    If DownloadToDevice() Then

                        m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.Successful
                        m_CurrentUpgradeFirmwareResults.StatusDescription = "Firmware file successfully upgraded"

                        ' NeedReboot is set only when every readiness check passes, so in practice
                        ' each successful download is followed by a cold-start reinitialization.
                        If m_CurrentUpgradeFirmwareResults.NeedReboot Then
                            Try
                                m_Log.Trace("Sending a reset command to the device...")
                                ' A BcpTransactionException is ignored because the device may drop
                                ' the link while restarting. Any other exception reaches the outer
                                ' Catch and overwrites the Successful status with Failed.
                                m_CurrentDevice.GetService(Of IBacnetService).Reinitialize(ReinitializationState.ColdStart, "1234")
                            Catch exception As BcpProtocol.v3.BcpTransactionException

                                ' When the device reset the connection can disapear
                                ' and thus triggers an exception.

                            End Try
                        End If

                    End If
                End If

                'Add the results to the list
                m_CurrentUpgradeFirmwareResults.DateTimeEnded = Date.Now
                m_Wizard.GetData(Of UpgradeFirmwareWizardData)().DeviceUpdateInfo.Add(m_CurrentUpgradeFirmwareResults)
                ' Called from the worker thread. UpdateTotalProgress posts itself to the UI thread
                ' with BeginInvoke, so the loop goes on to the next device without waiting.
                UpdateTotalProgress(m_DeviceCount)

            Catch ex As Exception
                ' Each result object is still added to DeviceUpdateInfo, so every selected device
                ' that reaches this point is listed with Failed and the exception message.
                m_Log.Trace("Firmware file download failed" & Environment.NewLine & ex.ToString)

                m_CurrentUpgradeFirmwareResults.DateTimeEnded = Date.Now
                m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.Failed
                m_CurrentUpgradeFirmwareResults.StatusDescription = "Firmware file download failed"
                m_CurrentUpgradeFirmwareResults.AdditionnalInfo = ex.Message
                ErrorManager.LogError(ex)

                'Add the results to the list
                m_Wizard.GetData(Of UpgradeFirmwareWizardData)().DeviceUpdateInfo.Add(m_CurrentUpgradeFirmwareResults)
                UpdateTotalProgress(m_DeviceCount)
            End Try
        Next

    End Sub

    Private Sub bgWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgWorker.RunWorkerCompleted
        ' Runs on the UI thread after DoWork returns, whether all devices were handled or the user
        ' cancelled.
        m_Wizard.GotoNext()
    End Sub

    Private Sub bgWorker_ReportProgress(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgWorker.ProgressChanged
        ' ProgressPercentage carries the block number, not a percentage, and UserState carries the
        ' device name.
        UpdateDeviceProgress(e.ProgressPercentage, CStr(e.UserState))
    End Sub

    ''' <summary>
    ''' The label percentage is rounded up from value / maximum: 2 of 3 blocks gives 66.67, shown as
    ''' 67 %. The Sleep pauses the calling thread, which is the UI thread for every caller in this
    ''' class.
    ''' </summary>
    Private Sub UpdateProgressBar(ByVal pgBar As ProgressBar, ByVal lblPercent As Label, ByVal value As Integer, ByVal time As Integer)
        pgBar.Value = value
        lblPercent.Text = String.Format("{0} %", Math.Ceiling(pgBar.Value / pgBar.Maximum * 100).ToString())
        lblPercent.Refresh()
        Threading.Thread.Sleep(time)
    End Sub

    Private Sub UpdateDeviceProgress(ByVal deviceProgress As Integer, ByVal deviceName As String)
        ' Order matters. UpdateBlockEstimate measures the time since the last reset, which
        ' includes the pause above, and then UpdateDuration uses the new average.
        UpdateProgressBar(prgCurrentDevice, lblDevicePercent, deviceProgress, 1000)
        UpdateBlockEstimate()
        UpdateDuration()

        lblCurrentDeviceName.Text = deviceName
        lblCurrentDeviceName.Refresh()

    End Sub

    Private Sub UpdateDuration()
        ' Remaining time is the average block time multiplied by the blocks left across all
        ' devices. With 3 devices of 4 blocks, 1 device done and 2 blocks sent, 12 - (4 + 2) = 6
        ' blocks remain, which is 6 s at the default estimate.
        m_LastTotalRemainingTimeComputed = New TimeSpan(m_BlockTimeEstimate * (prgTotalDevice.Maximum * prgCurrentDevice.Maximum - (prgTotalDevice.Value * prgCurrentDevice.Maximum + prgCurrentDevice.Value)))
        lblRemainingTime.Text = DateTimeTools.ConvertTimeSpanToText(m_LastTotalRemainingTimeComputed)
        lblRemainingTime.Refresh()
        ' Resets the timing reference, so the next measured block also starts after a device
        ' completes.
        m_DeviceUpgradeStartDate = Date.Now
    End Sub

    Private Sub UpdateBlockEstimate()
        ' The sample is the interval between two consecutive progress handlers on the UI thread,
        ' not the network time alone.
        m_LastTicksDurationComputed = Date.Now.Subtract(m_DeviceUpgradeStartDate).Ticks
        m_TicksDurationComputedRecord(m_NumberOfTicksDuration) = m_LastTicksDurationComputed
        ' The window fills up to 10 samples. After that, each new sample goes into slot 10, and
        ' slots 1 to 10 are shifted down so the oldest sample is dropped. The average always
        ' covers the latest samples at most 10.
        If (m_NumberOfTicksDuration < TicksDurationRecordSize) Then
            m_NumberOfTicksDuration += 1
        Else
            Array.Copy(m_TicksDurationComputedRecord, 1, m_TicksDurationComputedRecord, 0, TicksDurationRecordSize)
        End If
        Dim iTotal As Long
        For index As Integer = 0 To m_NumberOfTicksDuration - 1
            iTotal += m_TicksDurationComputedRecord(index)
        Next
        ' The count is at least 1 here, because it is incremented before the first average is
        ' taken.
        m_BlockTimeEstimate = CLng(iTotal / m_NumberOfTicksDuration)

        m_DeviceUpgradeStartDate = Date.Now
    End Sub

    Private Sub UpdateTotalProgress(ByVal totalProgress As Integer)
        ' Worker-thread calls are re-posted to the UI thread. The argument passed is not used by
        ' the UI branch, which reads m_DeviceCount directly.
        If (InvokeRequired) Then

            BeginInvoke(New UpdateTotalProgressDelegate(AddressOf UpdateTotalProgress), m_DeviceCount)

        Else

            ' The device bar is forced to full for every finished device, even one that failed or
            ' was skipped before any block was sent.
            UpdateProgressBar(prgCurrentDevice, lblDevicePercent, m_NumberOfBlocks, 1000)
            m_DeviceCount += 1

            ' "Upgrade completed" is shown after the last device, or as soon as cancellation is
            ' pending.
            If (m_DeviceCount <> m_Wizard.GetData(Of UpgradeFirmwareWizardData)().SelectedDevices.Count AndAlso Not bgWorker.CancellationPending) Then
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

            UpdateDuration()
            ' The total bar counts finished devices, against its maximum of m_NumberOfDevices.
            UpdateProgressBar(prgTotalDevice, lblTotalPercent, m_DeviceCount, 1000)

        End If
    End Sub

    Private Function DownloadToDevice() As Boolean
        'Download the selected file to the representative device.

        Using dlFileStream As New FileStream(m_FirmwareFile.FileInfo.FullName, FileMode.Open, FileAccess.Read)
            dlFileStream.Seek(0, SeekOrigin.Begin)

            ' Exactly m_NumberOfBlocks sends are made. The stream is not repositioned here between
            ' calls, so each block is read from wherever the previous send left the position.
            For i As Integer = 0 To m_NumberOfBlocks - 1

                Try
                    ' Cancellation is tested only between blocks, so a block already in progress
                    ' is always finished first.
                    If (bgWorker.CancellationPending) Then
                        m_Log.Trace("Operation cancelled")
                        m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.Failed
                        m_CurrentUpgradeFirmwareResults.StatusDescription = "Operation cancelled"
                        m_CurrentUpgradeFirmwareResults.AdditionnalInfo = "Cancelled by user"
                        Return False
                    Else
                        m_Log.Trace("Sending packet {0} of {1} ({2} bytes)...", i + 1, m_NumberOfBlocks, FileBlockSize)
                        m_FirmwareFile.SendFirmwarePacketToDevice(dlFileStream, m_CurrentDevice, FileBlockSize)
                    End If
                Catch ex As Exception

                    m_Log.Trace("Sending packet failed" & Environment.NewLine & ex.ToString)
                    dlFileStream.Close()
                    ' Rethrown so DoWork's Catch records the device as Failed and moves on to the
                    ' next device.
                    Throw

                Finally
                    ' The Finally also runs on the cancelled Return and after a failed send. It
                    ' reports progress in every case except when a cancellation is pending.
                    If Not bgWorker.CancellationPending Then
                        bgWorker.ReportProgress(i + 1, m_CurrentDevice.Name)
                    End If
                End Try

            Next
        End Using

        m_Log.Trace("File download completed")

        Return True

    End Function

    Private Function IsModelTypeCompatible() As Boolean

        m_Log.Trace("Verifying model type compatibility...")

        ' Extension firmware files, with a template type other than None, skip the model check.
        If m_FirmwareFile.ModelTemplate.Type <> DeviceTemplateType.None Then
            m_Log.Trace("OK (extension firmware file)")
            Return True
        End If

        ' The file must have been built for this device's model type.
        ' If the connection is already open, this will not slow down much the operation

        Dim isCompatible As Boolean = False

        ' The platform is disposed as soon as the model type has been read from the device.
        Using platform As BacnetPlatform = PlatformManager.GetDevicePlatform(m_CurrentDevice, Application.MainForm)

            ' For the device first
            Dim deviceModelType As String = platform.ReadModelTypeFromDevice()


            ' The device is accepted if its model type matches the file's own model type, or any
            ' entry in the file's compatible list. Both comparisons ignore case.
            If m_FirmwareFile.ModelType.Equals(deviceModelType, StringComparison.InvariantCultureIgnoreCase) Then
                m_Log.Trace("OK (DeviceModelType={0}, FirmwareFileModelType={1})", deviceModelType, m_FirmwareFile.ModelType)
                isCompatible = True
            Else

                ' Then each item of the list (comparison is case insensitive)
                For Each compatibleDeviceModelType As String In m_FirmwareFile.FirmwareUpgradeComponent.CompatibleDeviceModelTypes
                    If compatibleDeviceModelType.Equals(deviceModelType, StringComparison.InvariantCultureIgnoreCase) Then
                        m_Log.Trace("OK (DeviceModelType={0}, FirmwareFileCompatibleModelType={1})", deviceModelType, compatibleDeviceModelType)
                        isCompatible = True
                        Exit For
                    End If
                Next

            End If
        End Using

        Return isCompatible

    End Function

    ''' <summary>
    ''' Both revisions are returned ByRef so the caller can build its error text. For extension
    ''' files the device revision stays at -1, because the helper is never called.
    ''' </summary>
    Private Function IsProductRevisionCompatible(ByRef firmwareProductRevision As Integer, ByRef deviceProductRevision As Integer) As Boolean

        firmwareProductRevision = m_FirmwareFile.ProductRevision
        deviceProductRevision = -1

        m_Log.Trace("Verifying product revision compatibility...")

        If m_FirmwareFile.ModelTemplate.Type <> DeviceTemplateType.None Then
            m_Log.Trace("OK (extension firmware file)")
            Return True
        End If

        If Not ProductRevisionHelper.IsProductRevisionCompatibleWithDevice(m_FirmwareFile, m_CurrentDevice, deviceProductRevision) Then
            m_Log.Trace("Error (DeviceProductRevision={0}, FirmwareFileProductRevision={1})", deviceProductRevision, firmwareProductRevision)
            Return False
        Else
            m_Log.Trace("OK (DeviceProductRevision={0}, FirmwareFileProductRevision={1})", deviceProductRevision, firmwareProductRevision)
            Return True
        End If

    End Function

    Private Function IsFirmwareVersionAlreadyUpToDate() As Boolean

        m_Log.Trace("Reading device firmware version...")
        Dim isFirmwareVersionAlreadyUpdateToDate As Boolean = False

        Dim deviceVersion As Version = m_Wizard.GetData(Of UpgradeFirmwareWizardData)().GetDeviceVersion(m_CurrentDevice)
        ' The device version is stored as PreviousVersion here. The major-version rule in
        ' IsDeviceReadyForDownload reads it from this field.
        m_CurrentUpgradeFirmwareResults.PreviousVersion = deviceVersion

        m_Log.Trace("DeviceVersion=" & deviceVersion.ToString())
        m_Log.Trace("FirmwareFileVersion=" & m_FirmwareFile.Version.ToString())

        ' A file version equal to or older than the device's counts as up to date. File 2.0
        ' against device 2.1 is skipped unless ForceUpdate is set.
        If (m_FirmwareFile.Version.CompareTo(deviceVersion)) <= 0 Then
            m_Log.Trace("Device already up-to-date")
            isFirmwareVersionAlreadyUpdateToDate = True

        End If

        Return isFirmwareVersionAlreadyUpdateToDate
    End Function

    ''' <summary>
    ''' The checks run in order: online, model type, product revision, version, then the 1.x to 2.x
    ''' rule. The first check that fails sets the result and returns False.
    ''' </summary>
    Private Function IsDeviceReadyForDownload() As Boolean
        'Get the bacnet service and subscribe to its events
        Dim service As IBacnetService = m_CurrentDevice.GetService(Of IBacnetService)()

        m_Log.Trace("Refreshing device state...")
        ' The state is refreshed before it is read, so the online test uses the device's current
        ' status.
        service.RefreshState()
        m_Log.Trace("Device state is " & service.State.ToString)

        'Check if the device status is Online
        If service.State <> DeviceStatus.Online Then
            m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.Failed
            m_CurrentUpgradeFirmwareResults.StatusDescription = "Device not online"
            Return False
        ElseIf Not IsModelTypeCompatible() Then
            m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.Failed
            m_CurrentUpgradeFirmwareResults.StatusDescription = "Wrong device type"
            Return False
        Else

            Dim fileProductRevision As Integer
            Dim deviceProductRevision As Integer

            ' The version check below runs only after this one passes. Its call comes before the
            ' ForceUpdate test in AndAlso, so PreviousVersion is recorded even on a forced update.
            If Not IsProductRevisionCompatible(fileProductRevision, deviceProductRevision) Then

                m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.Failed
                m_CurrentUpgradeFirmwareResults.StatusDescription = "Incompatible product revision"
                ' The device revision appears twice on purpose: once as the device's revision, and
                ' once as the revision the required file must target.
                m_CurrentUpgradeFirmwareResults.AdditionnalInfo = String.Format("The selected firmware file is exclusively intended to be used with revision {0} devices. This device is a revision {1}. A firmware file compatible with revision {2} devices must be used.", fileProductRevision, deviceProductRevision, deviceProductRevision)

                Return False

            ElseIf IsFirmwareVersionAlreadyUpToDate() AndAlso Not m_Wizard.GetData(Of UpgradeFirmwareWizardData)().ForceUpdate Then

                m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.AlreadyUpToDate
                m_CurrentUpgradeFirmwareResults.StatusDescription = "Device already up-to-date"
                Return False

            ElseIf m_FirmwareFile.ModelTemplate.Type = DeviceTemplateType.None AndAlso
                Not m_CurrentUpgradeFirmwareResults.PreviousVersion Is Nothing AndAlso
                m_CurrentUpgradeFirmwareResults.PreviousVersion.Major = 1 AndAlso
                m_FirmwareFile.Version.Major = 2 Then

                ' This comes after the up-to-date branch, so ForceUpdate does not bypass it. A
                ' device at 1.5 with a non-extension 2.0 file is refused here.
                m_CurrentUpgradeFirmwareResults.DeviceStatus = UpgradeStatus.Failed
                m_CurrentUpgradeFirmwareResults.StatusDescription = "Upgrade not allowed"
                m_CurrentUpgradeFirmwareResults.AdditionnalInfo = "Upgrading device from version 1.* to version 2.* is not allowed through the selected file. The operation must be done using a special upgrade file."
                m_Log.Trace(m_CurrentUpgradeFirmwareResults.AdditionnalInfo)

                Return False

            Else

                ' This is the only path that returns True. The flag makes DoWork send a cold-start
                ' reinitialization after a successful download.
                m_CurrentUpgradeFirmwareResults.NeedReboot = True

                Return True

            End If

        End If

        Return False
    End Function

End Class
End Namespace
