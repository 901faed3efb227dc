Imports NLog
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Shared.Configuration
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Wizard

Namespace UIPlatforms.ShortStack.FirmwareUpgrade
''' <summary>
''' Wizard page that reads each device's firmware version back after the upgrade, compares it with
''' the uploaded file, and then moves on to the next page by itself.
''' </summary>
Public Class DeviceValidation
    Inherits UserControl
    Implements IWizardPage

    ''' <summary>
    ''' Last version value which is considered to be unknow
    ''' </summary>
    Private Shared NullVersion As New Version("0.0")

    ''' <summary>
    ''' Delay for the device to do it's initial boot up
    ''' </summary>
    ''' <remarks></remarks>
    Const MaxBootTime As Integer = 10

    Private m_Wizard As WizardManager

    Public Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property
#Region "IWizardPage Implementation"

#Region "Properties"
    ''' <summary>
    ''' Wizard hosting this page
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Property Wizard As Win.Wizard.WizardManager Implements IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(value As Win.Wizard.WizardManager)
            m_Wizard = value
        End Set
    End Property

    Public ReadOnly Property CanBeShown As Boolean Implements IWizardPage.CanBeShown
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property ControlToDisplay As Control Implements IWizardPage.ControlToDisplay
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Description shown in the page map
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property MapDescription As String Implements IWizardPage.MapDescription
        Get
            Return "Validate devices"
        End Get
    End Property

    Public ReadOnly Property PageDescription As String Implements IWizardPage.PageDescription
        Get
            Return "Validating selected devices"
        End Get
    End Property

    Public ReadOnly Property PageImage As System.Drawing.Image Implements IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    Private m_PageMapIcon As System.Drawing.Image
    Public Property PageMapIcon As System.Drawing.Image Implements IWizardPage.PageMapIcon
        Get
            Return Nothing
        End Get
        Set(value As System.Drawing.Image)
            m_PageMapIcon = value
        End Set
    End Property

#End Region

#Region "Methods"
    Public Function CanCancel() As Boolean Implements IWizardPage.CanCancel
        Return False
    End Function

    Public Function CanChangePage(direction As Win.Wizard.PageChangeDirection) As Boolean Implements IWizardPage.CanChangePage
        Return True
    End Function

    ''' <summary>
    ''' Back, Cancel, Finish and Help stay blocked, so the page is left only through GotoNext when
    ''' the worker completes. The firmware file must be set before PerformValidation starts the
    ''' worker, which reads it for every device.
    ''' </summary>
    Public Sub ShowPage() Implements IWizardPage.ShowPage
        'disable back button
        Me.Wizard.BlockControlButtons(ControlButtons.Previous Or ControlButtons.Cancel Or ControlButtons.[Next] Or ControlButtons.None)

        ' Get the firmware file from the wizard data
        m_FirmwareFile = Me.Wizard.GetData(Of UpgradeFirmwareWizardData).FirmwareFile

        ' Refresh and update the background UI immediately after responding to a user event
        Me.FindForm().Update()

        'launch validation
        PerformValidation()
    End Sub
#End Region
#End Region

#Region "Fields"
    Private m_Application As GplApplication
    Private m_UpdateInfo As UpgradeFirmwareResults
#End Region


#Region "Helper Methods"
    Private m_DeviceCount As Integer
    Private m_FirmwareFile As FirmwareFile

    Private m_PlatformCfg As PlatformConfigurationSection
    ''' <summary>
    ''' Read from configuration once and cached for the following devices.
    ''' </summary>
    Private ReadOnly Property PlatformCfg As PlatformConfigurationSection
        Get
            If (m_PlatformCfg Is Nothing) Then
                m_PlatformCfg = ConfigurationTools.GetSection(Of PlatformConfigurationSection)()
            End If

            Return m_PlatformCfg
        End Get
    End Property

    ''' <summary>
    ''' Initialize and perform device validation
    ''' </summary>
    ''' <remarks>
    ''' Only devices currently flagged for upgrade (status is Pending or skipped) will be verified
    ''' </remarks>
    Private Sub PerformValidation()
        'update label
        Dim nbrDevicesToVerify As Integer = Me.Wizard.GetData(Of UpgradeFirmwareWizardData).SelectedDevices.Count
        lblDeviceVerified.Text = String.Format("Device verified: 0 / {0}", nbrDevicesToVerify)
        lblStatus.Text = "Status: Device validation in progress..."

        'update progress bar
        progressVerificationDevice.Maximum = nbrDevicesToVerify

        'launch validation
        bgwValidation.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and touches no controls; progress reaches the UI only through
    ''' ReportProgress.
    ''' </summary>
    Private Sub bgwValidation_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwValidation.DoWork
        'get update informations from data manager
        Dim updateInfos As List(Of UpgradeFirmwareResults) = Me.Wizard.GetData(Of UpgradeFirmwareWizardData).DeviceUpdateInfo

        ' The loop variable is the field m_UpdateInfo, so the field always holds the entry being
        ' checked. Each entry is changed in place in the wizard data list.
        For Each m_UpdateInfo In updateInfos
            'get new firmware version from the device
            m_Log.Trace("Starting {0} device validation...", m_UpdateInfo.DeviceName)
            m_Log.Trace("UpgradeStatus={0}", m_UpdateInfo.DeviceStatus.ToString())

            Try
                ' Only Pending devices are read back. Any other status takes PreviousVersion as
                ' its after-upgrade version with no device access.
                If m_UpdateInfo.DeviceStatus = UpgradeStatus.Pending Then
                    m_UpdateInfo.AfterUpgradeVersion = Me.GetNewDeviceVersion(m_UpdateInfo)

                    'check versions to see if they match
                    If m_FirmwareFile.Version.CompareTo(m_UpdateInfo.AfterUpgradeVersion) <> 0 Then
                        ' A mismatch includes a device that never answered, whose version stays
                        ' 0.0.
                        m_Log.Trace("Downloaded firmware version = {0} Last known device version = {1}", m_FirmwareFile.Version.ToString(), m_UpdateInfo.AfterUpgradeVersion.ToString())
                        m_UpdateInfo.DeviceStatus = UpgradeStatus.Failed
                        m_UpdateInfo.StatusDescription = "Firmware failed to download"
                    ElseIf (m_FirmwareFile.ModelTemplate.Type = DeviceTemplateType.Extension) Then
                        'Note: BTL only processor always returns isUpgraded regardless if slave device was upgraded or not.
                        'Therefore we need to warn user that the upgrade going through BTL processor is not confirmed.
                        m_UpdateInfo.AdditionnalInfo = "The " & m_FirmwareFile.ModelTemplate.ModelName & " upgrade file is stored on the " & m_UpdateInfo.DeviceName & "." & Environment.NewLine & "Only when the " & m_FirmwareFile.ModelTemplate.ModelName & " is connected to the " & m_UpdateInfo.DeviceName & " is it upgraded with this file."
                        ' A matching version on a slave-device file leaves DeviceStatus as it was;
                        ' only this note is added and logged.
                        m_Log.Trace(m_UpdateInfo.AdditionnalInfo)
                    End If
                Else
                    ' Device already uploaded, so current version is the last version
                    m_UpdateInfo.AfterUpgradeVersion = m_UpdateInfo.PreviousVersion
                End If

            Catch ex As Network.Data.Lon.NetworkException
                ' This path keeps AdditionnalInfo as it was. The general catch below replaces it
                ' with the exception message.
                m_Log.Trace("Firmware validation failed" & Environment.NewLine & ex.ToString())
                m_UpdateInfo.DeviceStatus = UpgradeStatus.Failed
                m_UpdateInfo.StatusDescription = "Firmware validation failed during reboot"
                ErrorManager.LogError(ex)
            Catch ex As Exception
                m_Log.Trace("Firmware validation failed" & Environment.NewLine & ex.ToString())
                m_UpdateInfo.DeviceStatus = UpgradeStatus.Failed
                m_UpdateInfo.StatusDescription = "Firmware validation failed during reboot"
                m_UpdateInfo.AdditionnalInfo = ex.Message
                ErrorManager.LogError(ex)
            Finally
                ' Each report moves the count by one, because the handler counts reports and
                ' ignores the value passed. No report is sent once cancellation is pending.
                If (bgwValidation.CancellationPending = False) Then
                    bgwValidation.ReportProgress(m_DeviceCount + 1)
                End If
            End Try
        Next

    End Sub


    ''' <summary>
    ''' Always moves on, whatever statuses were recorded. Per-device failures are caught in DoWork
    ''' and stored in the results.
    ''' </summary>
    Private Sub bgwValidation_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwValidation.RunWorkerCompleted
        'move to next page
        Me.Wizard.GotoNext()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread; m_DeviceCount changes only here, one per report.
    ''' </summary>
    Private Sub bgwValidation_Progress(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwValidation.ProgressChanged
        'update devices verified
        m_DeviceCount += 1
        lblDeviceVerified.Text = String.Format("Device verified: {0} / {1}", m_DeviceCount, progressVerificationDevice.Maximum)
        lblDeviceVerified.Update()

        ' Updating status label text
        If m_DeviceCount >= progressVerificationDevice.Maximum Then
            lblStatus.Text = "Status: Device validation completed"
            lblStatus.Parent.Refresh()
        End If

        ' Sleeps the UI thread for one second after each device, so each count stays on screen
        ' before the next report or GotoNext is handled.
        UpdateCurrentDeviceProgress(m_DeviceCount, 1000)
    End Sub


    ''' <summary>
    ''' Update the current device upload progress bar
    ''' </summary>
    ''' <param name="value">number of devices verified</param>
    ''' <param name="time">Delay in milliseconds after the update</param>
    ''' <remarks></remarks>
    Private Sub UpdateCurrentDeviceProgress(value As Integer, time As Integer)
        ' Value must stay within Maximum, which is SelectedDevices.Count. More DeviceUpdateInfo
        ' entries than selected devices would make this assignment throw.
        progressVerificationDevice.Value = value
        ' Example: 2 of 3 devices gives 2 / 3 * 100 = 66.67, shown as 67 %.
        lblCurrentPercent.Text = String.Format("{0} %", Math.Ceiling(progressVerificationDevice.Value / Me.Wizard.GetData(Of UpgradeFirmwareWizardData).SelectedDevices.Count * 100))
        lblCurrentPercent.Update()
        System.Threading.Thread.Sleep(time)
    End Sub

    ''' <summary>
    ''' Read device version from device
    ''' </summary>
    ''' <param name="info"></param>
    ''' <remarks></remarks>
    Private Function GetNewDeviceVersion(info As UpgradeFirmwareResults) As Version
        Dim deviceVersion As Version = NullVersion
        m_Log.Trace("Getting updated firmware version from device...")
        Dim nNumberOfRetriesLeft As Integer
        ' Reads wait until MaxBootTime seconds after DateTimeEnded and stop at
        ' MaxFwUpgradeValidationTime seconds after it. If the hub extra time pushes the wait past
        ' that end, the timed loop never runs and only the three retries below remain.
        If info.NeedReboot Then
            ' Waiting for the device to reboot
            Dim dtWaitEndTime = info.DateTimeEnded.AddSeconds(MaxBootTime)

            ' Validation end time should depend of the firmware file size: the larger the file, the longer it takes to validate
            ' For an 1 MB file - it takes about 30 sec but with different machines the performance can differ. 
            ' So it's not accurate. Preserving 1-minute delay for an 1MB file - otherwise for a small file,
            ' the validation need to reach MaxFwUpgradeValidationTime before stopping the process
            Dim dtEndTime As DateTime = info.DateTimeEnded.AddSeconds(PlatformCfg.MaxFwUpgradeValidationTime)

            If (m_FirmwareFile.ModelTemplate.Type = DeviceTemplateType.Device) Then
                ' Only RFC hub models validating the file with CRC. Therefore the time depends on the file size

                ' Wait extra 30 sec. per 300 KB of the updated file size
                Dim nExtraTime As Integer = CInt(m_FirmwareFile.FirmwareSize * 30 / 300000)
                ' Example: a FirmwareSize of 600000 adds 600000 * 30 / 300000 = 60 seconds, so
                ' reads start 70 seconds after DateTimeEnded.
                dtWaitEndTime = dtWaitEndTime.AddSeconds(nExtraTime)
            End If

            ' Do not try to read the version until delay extra MaxBootTime has passed. 
            '   By then device is known to be UP but some other initialization work may not be done yet
            '   (LON Neuron chip for example)
            If (DateTime.Now < dtWaitEndTime) Then
                ' Math.Max keeps the sleep at zero or more. The wait end can pass between the
                ' check above and this subtraction, and Thread.Sleep rejects negative values other
                ' than -1, which waits forever.
                Dim nWaitCount = dtWaitEndTime.Subtract(DateTime.Now).TotalMilliseconds
                m_Log.Trace("Sleeping thread for {0} sec. prior to reading the version...", Math.Max(0, nWaitCount) / 1000)
                Threading.Thread.Sleep(Math.Max(0, nWaitCount))
            End If

            ' Reads back to back with no pause until a version other than 0.0 comes back or the
            ' end time passes.
            Do While (DateTime.Now < dtEndTime AndAlso deviceVersion.CompareTo(NullVersion) = 0)
                m_Log.Trace("Reading version from device...")
                deviceVersion = GetDeviceVersionFromPlatform(info)
                m_Log.Trace("Device version is " & deviceVersion.ToString())
            Loop
        End If

        ' Runs for every device, rebooted or not, and is skipped once a version was read. If all
        ' three reads still give 0.0, that value is returned and compared with the file version.
        nNumberOfRetriesLeft = 3
        Do While (0 < nNumberOfRetriesLeft AndAlso deviceVersion.CompareTo(NullVersion) = 0)
            m_Log.Trace("Retrying...")
            deviceVersion = GetDeviceVersionFromPlatform(info)
            m_Log.Trace("Device version is " & deviceVersion.ToString())
            nNumberOfRetriesLeft -= 1
        Loop
        Return deviceVersion
    End Function

    ''' <summary>
    ''' Get firmware version using platform
    ''' </summary>
    ''' <param name="info"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDeviceVersionFromPlatform(info As UpgradeFirmwareResults) As Version
        ' Every exception is swallowed here, so a failed read returns NullVersion and the caller's
        ' loops retry it instead of failing the device.
        Dim deviceVersion As Version = NullVersion
        'get updated device info
        Try
            Using pl As ShortStackPlatform = CType(PlatformManager.GetDevicePlatform(info.Device, Application.MainForm), ShortStackPlatform)
                deviceVersion = pl.ReadVersionFromDevice(m_FirmwareFile.FirmwareUpgradeComponent.VersionId)
            End Using
        Catch ex As Exception

        End Try

        Return deviceVersion
    End Function

#End Region


#Region "Variables"
    Private m_Log As Logger = NLog.LogManager.GetLogger(LoggerNameProvider.UpgradeFirmware)
#End Region

End Class
End Namespace
