' A firmware-upgrade wizard page that checks each device after its upgrade. Once shown, it locks
' the wizard buttons and starts a background worker that reads the version each successfully
' upgraded device now reports, and marks the result failed when that version differs from the
' firmware file's. After each device the worker reports progress unless cancellation is pending,
' and the UI-thread handler advances the counter, labels and progress bar. When the worker
' finishes, the wizard moves to the next page. ShowPage must load the firmware file before the
' worker starts, because every version check compares against it.
Imports System.ComponentModel
Imports System.Threading
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Imports Braretix.Shared.Configuration
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Wizard
Imports NLog

Namespace UIPlatforms.Bacnet.FirmwareUpgrade
Public Class DeviceValidation
    Inherits UserControl
    Implements IWizardPage

    ''' <summary>
    ''' The first version read waits until this many seconds after the upgrade ended, to give the
    ''' device time to boot.
    ''' </summary>
    Private Const MaxBootTime As Integer = 10 'seconds
    ''' <summary>
    ''' Sentinel for "no version read yet": both polling loops in GetNewDeviceVersion keep reading
    ''' while the result still equals it.
    ''' </summary>
    Private Shared ReadOnly NullVersion As New Version("0.0")
    Private m_Wizard As WizardManager
    Private m_Application As GplApplication
    ''' <summary>
    ''' This field is the loop variable of DoWork's For Each, so GetDeviceVersionFromPlatform reads
    ''' the current device from it.
    ''' </summary>
    Private m_UpdateInfo As UpgradeFirmwareResults
    ''' <summary>
    ''' Only the progress handler on the UI thread increments this. DoWork passes m_DeviceCount + 1
    ''' to ReportProgress, but the handler ignores that value.
    ''' </summary>
    Private m_DeviceCount As Integer
    Private m_FirmwareFile As FirmwareFile
    Private m_PlatformCfg As PlatformConfigurationSection
    Private ReadOnly m_Log As Logger = LogManager.GetLogger(LoggerNameProvider.UpgradeFirmware)
    Private m_PageMapIcon As Image


    Public Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    Public Property Wizard() As WizardManager Implements IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(ByVal value As WizardManager)
            m_Wizard = value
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
            Return "Validate devices"
        End Get
    End Property

    Public ReadOnly Property PageDescription() As String Implements IWizardPage.PageDescription
        Get
            Return "Validating selected devices"
        End Get
    End Property

    Public ReadOnly Property PageImage() As Image Implements IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    Public Property PageMapIcon As Image Implements IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(ByVal value As Image)
            m_PageMapIcon = value
        End Set
    End Property

    Private ReadOnly Property PlatformCfg As PlatformConfigurationSection
        Get
            ' The configuration section is loaded on first use and cached for the rest of the
            ' page's life.
            If m_PlatformCfg Is Nothing Then m_PlatformCfg = ConfigurationTools.GetSection(Of PlatformConfigurationSection)()
            Return m_PlatformCfg
        End Get
    End Property

    Public Function CanCancel() As Boolean Implements IWizardPage.CanCancel
        ' Validation cannot be interrupted from the wizard, which matches the Cancel button being
        ' blocked in ShowPage.
        Return False
    End Function

    Public Function CanChangePage(ByVal direction As PageChangeDirection) As Boolean Implements IWizardPage.CanChangePage
        Return True
    End Function

    Public Sub ShowPage() Implements IWizardPage.ShowPage
        ' The buttons are blocked so the user cannot leave mid-validation. Completion advances the
        ' wizard itself through GotoNext.
        m_Wizard.BlockControlButtons(ControlButtons.Next Or ControlButtons.Previous Or ControlButtons.Cancel)
        m_FirmwareFile = m_Wizard.GetData(Of UpgradeFirmwareWizardData)().FirmwareFile
        ' The form is repainted before the worker starts, so the page appears at once.
        Me.FindForm.Update()
        BeginReadingDevices()
    End Sub


    Private Sub BeginReadingDevices()
        ' The progress bar's maximum comes from SelectedDevices, while DoWork walks
        ' DeviceUpdateInfo. The progress handler declares completion when its counter reaches this
        ' maximum.
        Dim deviceCount = m_Wizard.GetData(Of UpgradeFirmwareWizardData)().SelectedDevices.Count
        lblDeviceVerified.Text = String.Format("Device verified: 0 / {0}", deviceCount)
        lblStatus.Text = "Status: Device validation in progress..."
        Me.progressVerificationDevice.Maximum = deviceCount
        Me.bgwValidation.RunWorkerAsync()
    End Sub

    Private Sub bgwValidation_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwValidation.DoWork
        ' Each result object is updated in place, so later wizard pages see the final status,
        ' version and messages.
        For Each m_UpdateInfo In m_Wizard.GetData(Of UpgradeFirmwareWizardData)().DeviceUpdateInfo
            m_Log.Trace("Starting {0} device validation...", m_UpdateInfo.DeviceName)
            m_Log.Trace("UpgradeStatus={0}", m_UpdateInfo.DeviceStatus.ToString())
            Try
                ' Only devices whose upgrade succeeded are queried. All others keep their previous
                ' version as the after-upgrade version.
                If m_UpdateInfo.DeviceStatus = UpgradeStatus.Successful Then
                    m_UpdateInfo.AfterUpgradeVersion = GetNewDeviceVersion(m_UpdateInfo)
                    ' Any mismatch fails the device. This includes 0.0, which GetNewDeviceVersion
                    ' returns when the device never answered with a version.
                    If m_FirmwareFile.Version.CompareTo(m_UpdateInfo.AfterUpgradeVersion) <> 0 Then
                        m_Log.Trace("Downloaded firmware version = {0} Last known device version = {1}", m_FirmwareFile.Version.ToString(), m_UpdateInfo.AfterUpgradeVersion.ToString())
                        m_UpdateInfo.DeviceStatus = UpgradeStatus.Failed
                        m_UpdateInfo.StatusDescription = "Firmware failed to download"
                    Else
                        ' Extension templates pass validation but get a note that the file is
                        ' stored on the device and is applied only once the extension is
                        ' connected.
                        If m_FirmwareFile.ModelTemplate.Type = DeviceTemplateType.Extension Then
                            m_UpdateInfo.AdditionnalInfo = "The " & m_FirmwareFile.ModelTemplate.ModelName & " upgrade file is stored on the " & m_UpdateInfo.DeviceName & "." & Environment.NewLine & _
                                "Only when the " & m_FirmwareFile.ModelTemplate.ModelName & " is connected to the " & m_UpdateInfo.DeviceName & " is it upgraded with this file."
                            m_Log.Trace(m_UpdateInfo.AdditionnalInfo)
                        End If
                    End If
                Else
                    m_UpdateInfo.AfterUpgradeVersion = m_UpdateInfo.PreviousVersion
                End If

            Catch ex As FieldBusTransactionException
                m_Log.Trace("Firmware validation failed" & Environment.NewLine & ex.ToString())
                m_UpdateInfo.DeviceStatus = UpgradeStatus.Failed
                m_UpdateInfo.StatusDescription = "Firmware validation failed during reboot"
                ' A custom error whose first parameter is 1 is reported as a bad-CRC file and is
                ' not passed to ErrorManager. Other field-bus errors are logged there.
                If (ex.ErrorClass = ErrorClass.CustomError AndAlso ex.ErrorCode = ErrorCode.Custom1 AndAlso CType(ex.CustomError, ConfirmedPrivateTransferErrorResponse).ErrorParameters(0) = 1) Then
                    m_UpdateInfo.AdditionnalInfo = ex.Message & " Firmware file has a bad CRC"
                Else
                    ErrorManager.LogError(ex)
                End If
            Catch ex As Exception
                m_Log.Trace("Firmware validation failed" & Environment.NewLine & ex.ToString())
                m_UpdateInfo.DeviceStatus = UpgradeStatus.Failed
                m_UpdateInfo.StatusDescription = "Firmware validation failed during reboot"
                m_UpdateInfo.AdditionnalInfo = ex.Message
                ErrorManager.LogError(ex)
            Finally
                ' Progress is reported only while no cancellation is pending.
                If Not bgwValidation.CancellationPending Then
                    bgwValidation.ReportProgress(m_DeviceCount + 1)
                End If
            End Try
        Next
    End Sub

    Private Sub bgwValidation_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwValidation.RunWorkerCompleted
        Me.m_Wizard.GotoNext()
    End Sub


    Private Sub bgwValidation_Progress(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwValidation.ProgressChanged
        ' The counter advances by one per report, whatever value the report carried.
        m_DeviceCount += 1
        lblDeviceVerified.Text = String.Format("Device verified: {0} / {1}", m_DeviceCount, Me.progressVerificationDevice.Maximum)
        lblDeviceVerified.Update()
        ' For example, with 3 selected devices the third report switches the status text to
        ' completed.
        If m_DeviceCount >= Me.progressVerificationDevice.Maximum Then
            lblStatus.Text = "Status: Device validation completed"
            lblStatus.Parent.Refresh()
        End If
        ' The UI thread pauses for one second after each device's progress update.
        UpdateCurrentDeviceProgress(m_DeviceCount, 1000)
    End Sub

    Private Sub UpdateCurrentDeviceProgress(ByVal value As Integer, ByVal time As Integer)
        progressVerificationDevice.Value = value
        ' The percentage is rounded up. For example, 2 of 3 devices gives 66.67, shown as 67 %.
        lblCurrentPercent.Text = String.Format("{0} %", System.Math.Ceiling(CDbl(Me.progressVerificationDevice.Value) / CDbl(m_Wizard.GetData(Of UpgradeFirmwareWizardData)().SelectedDevices.Count) * 100.0R))
        lblCurrentPercent.Update()
        System.Threading.Thread.Sleep(time)
    End Sub

    Private Function GetNewDeviceVersion(ByVal info As UpgradeFirmwareResults) As Version

        Dim updatedFirmwareVersion As Version = NullVersion

        m_Log.Trace("Getting updated firmware version from device...")

        If info.NeedReboot Then
            ' Both times are measured from when the upgrade ended, not from now, so time already
            ' spent on other devices counts toward the wait.
            Dim timeToStartReadVersion = info.DateTimeEnded.AddSeconds(MaxBootTime)
            ' This is the deadline for the polling loop below, taken from the platform
            ' configuration.
            Dim timeStartVersion = info.DateTimeEnded.AddSeconds(PlatformCfg.MaxFwUpgradeValidationTime)
            Dim additionalTimeForDelta As Integer = 0

            If m_FirmwareFile.ModelTemplate.Type = DeviceTemplateType.Device Then
                'we add an additional delay (30 sec. per 300000 bytes of firmware file)
                'to make sure that delta firmware file is applied when we start 
                'validating the device 
                '(to avoid downloading the same delta FW more than once)

                additionalTimeForDelta = CInt(m_FirmwareFile.FirmwareSize * 30L / 300000)
                ' For example, a 600000-byte file adds 600000 * 30 / 300000 = 60 seconds before
                ' the first read.
                timeToStartReadVersion = timeToStartReadVersion.AddSeconds(additionalTimeForDelta)
            End If

            ' Sleeping happens only if the start time is still ahead. Math.Max keeps the sleep
            ' from going negative if that moment passes between the check and the subtraction.
            If Date.Now < timeToStartReadVersion Then
                Dim sleepMilliSeconds = timeToStartReadVersion.Subtract(Date.Now).TotalMilliseconds
                m_Log.Trace("Sleeping thread for {0} sec. prior to reading the version...", Math.Max(0, sleepMilliSeconds) / 1000)
                System.Threading.Thread.Sleep(CInt(Math.Max(0, sleepMilliSeconds)))
            End If

            ' Reads repeat back to back with no delay until a non-zero version arrives or the
            ' configured deadline passes.
            While (Date.Now < timeStartVersion) AndAlso updatedFirmwareVersion.CompareTo(NullVersion) = 0
                m_Log.Trace("Reading version from device...")
                updatedFirmwareVersion = GetDeviceVersionFromPlatform(info)
                m_Log.Trace("Device version is " & updatedFirmwareVersion.ToString)
            End While
        End If

        ' These three reads run for any device still at 0.0, whether or not it needed a reboot. If
        ' all of them fail, 0.0 is returned.
        Dim retry As Integer = 3
        While retry > 0 AndAlso updatedFirmwareVersion.CompareTo(NullVersion) = 0
            m_Log.Trace("Retrying...")
            updatedFirmwareVersion = GetDeviceVersionFromPlatform(info)
            m_Log.Trace("Device version is " & updatedFirmwareVersion.ToString)
            retry -= 1
        End While

        Return updatedFirmwareVersion
    End Function


    Private Function GetDeviceVersionFromPlatform(ByVal info As UpgradeFirmwareResults) As Version
        ' The info argument is not used. The device comes from m_UpdateInfo, which is the same
        ' object the caller passes while DoWork is iterating.
        Return m_Wizard.GetData(Of UpgradeFirmwareWizardData).GetDeviceVersion(m_UpdateInfo.Device)
    End Function

End Class
End Namespace
