' Runs device synchronization on a BackgroundWorker and shows its progress as a wizard page.
' ShowPage resets the display and starts the worker. The worker synchronizes either the
' application's current device or each selected device, and each run goes through
' RunSynchronizationManager. That method attaches manager events to handlers, which marshal to the
' UI thread, update the progress bars and the log, and collect one DeviceSynchronizationResult per
' device. When the worker completes, the collected results are stored in the wizard data and the
' wizard moves to the next page; cancelling sets a flag the worker checks before each device.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data
Imports Braretix.Win.Wizard
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools.DateTimeTools

Namespace UIPlatforms.Synchronization
Public Class SynchronizationProgress
    Implements IWizardPage

#Region " Private variables "

    Private m_Application As GplApplication
    Private m_Wizard As WizardManager

    ''' <summary>
    ''' Set only in the worker's Finally block. Once it is true, ShowPage no longer restarts the run
    ''' and CanCancel advances the wizard instead of asking for confirmation.
    ''' </summary>
    Private m_ProcessDone As Boolean
    ''' <summary>
    ''' Set on the UI thread by CanCancel and read by DoWork before each device, so devices not yet
    ''' started get a cancelled result instead of being synchronized.
    ''' </summary>
    Private m_HasBeenCancelled As Boolean
    ''' <summary>
    ''' Filled by the finished handler, by the failure branches of SynchronizeDevice and by
    ''' CancelDeviceSynchronizationOnDevice, then handed to the wizard data in RunWorkerCompleted.
    ''' </summary>
    Private m_DeviceResults As New List(Of DeviceSynchronizationResult)
    ''' <summary>
    ''' Start time of the device being synchronized, set when the started handler runs and used both
    ''' for the result's start date and for the elapsed time in the remaining-time estimate.
    ''' </summary>
    Private m_LastSynchronizationStartDate As Date = Date.Now
    ''' <summary>
    ''' Duration of the last successful synchronization on an online device. It stays 0 until one
    ''' such device finishes, which keeps the remaining-time estimate from being computed.
    ''' </summary>
    Private m_LastTicksDurationComputed As Long
    ''' <summary>
    ''' Estimate for the devices still left, computed at the end of each device;
    ''' OnSynchronizationTaskRun subtracts the elapsed time from it.
    ''' </summary>
    Private m_LastTotalRemainingTimeComputed As TimeSpan

#End Region

#Region " IWizardPage implementation "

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
            Return "Progress"
        End Get
    End Property

    Public ReadOnly Property PageDescription() As String Implements IWizardPage.PageDescription
        Get
            Return "Device synchronization progress"
        End Get
    End Property

    Public ReadOnly Property PageImage() As System.Drawing.Image Implements IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    Private m_PageMapIcon As Drawing.Image

    Public Property PageMapIcon() As Drawing.Image Implements IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(value As Drawing.Image)
            m_PageMapIcon = value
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

    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    Public Sub ShowPage() Implements IWizardPage.ShowPage
        ' The guard keeps a return to this page after completion from starting a second run.
        If Not m_ProcessDone Then
            m_DeviceResults.Clear()

            If m_Wizard.GetData(Of WizardData)().SendToMultipleDevices Then
                ' The total bar counts devices: one step per SynchronizationFinished event.
                prgTotal.Maximum = m_Wizard.GetData(Of WizardData)().SelectedDevices.Count
            Else
                prgTotal.Visible = False
                lblCurrentDevice.Visible = False
                lblTotalPercent.Visible = False
            End If

            lblCurrentDevice.Text = String.Empty
            lblCurrentOperation.Text = String.Empty
            ' The initial text shows 0 done out of the device count, for example "Done: 0/3 (0%)".
            lblTotalPercent.Text = String.Format("Done: {0}/{1} ({2:0%})", 0, prgTotal.Maximum, 0)
            lblDeviceProgress.Text = "0%"
            rtbProcess.Text = String.Empty

            ' Forces a repaint of the reset labels before the worker starts sending events.
            Me.FindForm.Update()
            ' Previous and Next stay blocked until RunWorkerCompleted unblocks Next and Cancel.
            Wizard.BlockControlButtons(ControlButtons.Previous Or ControlButtons.[Next])

            BackgroundWorker1.RunWorkerAsync()
        End If
    End Sub

    Public Function CanCancel() As Boolean Implements IWizardPage.CanCancel
        ' Once the run is done, Cancel acts as Next and lets the wizard cancel proceed.
        If m_ProcessDone Then
            Wizard.GotoNext()
            Return True
        ElseIf MessageBox.Show("Are you sure you want to cancel the synchronization process?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes AndAlso Not m_ProcessDone Then
            ' Returns False so the wizard does not close right away; the worker winds down, and
            ' RunWorkerCompleted then moves to the results page.
            Wizard.RaiseCloseEventOnCancel = False
            Wizard.BlockControlButtons(ControlButtons.All)
            ' CancelAsync sets CancellationPending, which OnSynchronizationTaskRunning copies into
            ' e.Cancel for the task about to run.
            BackgroundWorker1.CancelAsync()
            m_HasBeenCancelled = True
            Return False
        Else
            Return False
        End If
    End Function

    Public Function CanChangePage(ByVal direction As PageChangeDirection) As Boolean Implements IWizardPage.CanChangePage
        Return True
    End Function

#End Region

#Region " Other handlers "

    Private Sub lnkShowDetails_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkShowDetails.LinkClicked
        ' The link text names the action the next click will perform, so it is set from the state
        ' before the toggle.
        If rtbProcess.Visible Then
            lnkShowDetails.Text = "Show details"
        Else
            lnkShowDetails.Text = "Hide details"
        End If
        rtbProcess.Visible = Not rtbProcess.Visible
    End Sub

#End Region

#Region " Synchronization manager event handlers "

    Private Sub OnSynchronizationProcessStarted(ByVal sender As Object, ByVal e As EventArgs)
        If Me.InvokeRequired Then
            ' BeginInvoke does not wait, so the worker continues while the UI thread applies these
            ' updates.
            Me.FindForm.BeginInvoke(New EventHandler(AddressOf OnSynchronizationProcessStarted), sender, e)
            Return
        End If
        Dim manager As SynchronizationManager = DirectCast(sender, SynchronizationManager)

        prgDevice.Value = 0
        ' One device-bar step per task; OnSynchronizationTaskRun adds one as each task completes.
        prgDevice.Maximum = manager.Tasks.Count

        lblCurrentDevice.Text = "Current device: " & manager.Platform.Device.Path
        lblDeviceProgress.Text = String.Format("{0:0%}", 0)

        ' Setting SelectionFont before AppendText makes only this line bold; resetting it
        ' afterwards returns later lines to the normal font.
        rtbProcess.SelectionFont = New Font(rtbProcess.Font, FontStyle.Bold)
        rtbProcess.AppendText(String.Format("[{0:yyyy-MM-dd HH:mm:ss}]  Starting synchronization on device: {1}{2}", Date.Now, manager.Platform.Device.Path, Environment.NewLine))
        rtbProcess.SelectionFont = rtbProcess.Font

        rtbProcess.ScrollToCaret() 'because "SelectionStart" property not working

        ' Taken when the handler actually runs on the UI thread, which can be slightly after the
        ' manager raised the event.
        m_LastSynchronizationStartDate = Date.Now
    End Sub

    Private Sub OnSynchronizationProcessFinished(ByVal sender As Object, ByVal e As EventArgs)
        If Me.InvokeRequired Then
            ' Invoke, unlike the other handlers, blocks the worker until the result is recorded.
            ' This handler is also called directly from the worker when Run throws.
            Me.FindForm.Invoke(New EventHandler(AddressOf OnSynchronizationProcessFinished), sender, e)
            Return
        End If

        Dim manager As SynchronizationManager = DirectCast(sender, SynchronizationManager)

        prgTotal.Value += 1

        ' For example, the second device out of five gives "Done: 2/5 (40%)".
        lblTotalPercent.Text = String.Format("Done: {0}/{1} ({2:0%})", prgTotal.Value, prgTotal.Maximum, prgTotal.Value / prgTotal.Maximum)

        'save the result of the synchronization
        Dim deviceResult As New DeviceSynchronizationResult()
        deviceResult.Device = manager.Platform.Device
        deviceResult.SynchronizationStartDate = m_LastSynchronizationStartDate
        deviceResult.SynchronizationEndDate = Date.Now

        ' The device result is built from each task's RunResult; its success, cancel and error
        ' state come from these.
        For Each task In manager.Tasks
            deviceResult.SynchronizationTaskResults.Add(task.RunResult)
        Next

        If deviceResult.SynchronizationSucceeded Then
            If manager.Platform.DeviceIsOnline Then
                ' Only online devices update the duration estimate; other successful devices leave
                ' the previous value in place.
                m_LastTicksDurationComputed = Date.Now.Subtract(m_LastSynchronizationStartDate).Ticks
            End If
            ' Statistics are displayed only when the manager produced a successful compilation
            ' result.
            If manager.CompilationResult IsNot Nothing AndAlso manager.CompilationResult.CompilationSucceeded Then
                m_Application.DisplayStats(manager.CompilationResult)
            End If
            rtbProcess.SelectionColor = Color.Green
            rtbProcess.AppendText(String.Format("[{0:yyyy-MM-dd HH:mm:ss}]  Synchronization done{1}", Date.Now, Environment.NewLine))
            rtbProcess.SelectionColor = SystemColors.WindowText
        ElseIf deviceResult.HasBeenCancelled Then
            rtbProcess.SelectionColor = Color.Red
            rtbProcess.AppendText(String.Format("--> [{0:yyyy-MM-dd HH:mm:ss}]  Synchronization cancelled{1}", Date.Now, Environment.NewLine))
            rtbProcess.SelectionColor = SystemColors.WindowText
        Else
            rtbProcess.SelectionColor = Color.Red
            rtbProcess.AppendText(String.Format("--> [{0:yyyy-MM-dd HH:mm:ss}]  Error occured: {1}{2}", Date.Now, deviceResult.ErrorMessage, Environment.NewLine))
            rtbProcess.SelectionColor = SystemColors.WindowText
        End If

        ' Three blank lines separate the log of one device from the next.
        rtbProcess.AppendText(Environment.NewLine)
        rtbProcess.AppendText(Environment.NewLine)
        rtbProcess.AppendText(Environment.NewLine)
        rtbProcess.ScrollToCaret()

        ' The estimate uses only the last measured device duration. For example, 30 seconds with
        ' Maximum 5 and Value 2 gives 3 × 30 = 90 seconds for the remaining devices.
        If m_Wizard.GetData(Of WizardData)().SendToMultipleDevices AndAlso prgTotal.Maximum > 1 AndAlso m_LastTicksDurationComputed > 0 Then
            m_LastTotalRemainingTimeComputed = New TimeSpan(m_LastTicksDurationComputed * (prgTotal.Maximum - prgTotal.Value))
            lblTimeRemaining.Text = ConvertTimeSpanToText(m_LastTotalRemainingTimeComputed)
            pblTimeRemaining.Visible = True
        End If

        m_DeviceResults.Add(deviceResult)
    End Sub

    Private Sub OnSynchronizationTaskRunning(sender As Object, e As SynchronizationTaskRunningEventArgs)
        ' Set before marshalling, because the manager reads e.Cancel on the worker thread right
        ' after raising the event; the BeginInvoke call only refreshes the UI.
        e.Cancel = BackgroundWorker1.CancellationPending
        If Me.InvokeRequired Then
            Me.FindForm.BeginInvoke(New SynchronizationManager.SynchronizationTaskRunningEventHandler(AddressOf OnSynchronizationTaskRunning), sender, e)
            Return
        End If

        ' When cancellation is pending, the task name is neither shown nor logged.
        If Not e.Cancel Then
            lblCurrentOperation.Text = e.SynchronizationTask.TaskName

            rtbProcess.AppendText(String.Format("[{0:yyyy-MM-dd HH:mm:ss}]  {1}{2}", DateTime.Now, e.SynchronizationTask.TaskName, Environment.NewLine))
            rtbProcess.ScrollToCaret()
        End If
    End Sub

    Private Sub OnSynchronizationTaskRun(ByVal sender As Object, ByVal e As SynchronizationTaskRunEventArgs)
        If Me.InvokeRequired Then
            Me.FindForm.BeginInvoke(New SynchronizationManager.SynchronizationTaskRunEventHandler(AddressOf OnSynchronizationTaskRun), sender, e)
            Return
        End If

        prgDevice.Value += 1

        ' For example, 3 completed tasks out of 4 gives "75%".
        lblDeviceProgress.Text = String.Format("{0:0%}", prgDevice.Value / prgDevice.Maximum)

        If prgTotal.Maximum > 1 AndAlso m_LastTicksDurationComputed > 0 Then
            ' Counts down from the last estimate by the time elapsed since the current device
            ' started. For example, 90 s minus 20 s shows 70 s, and a negative result is clamped
            ' to zero.
            Dim nextRemainingTimeSpan = m_LastTotalRemainingTimeComputed.Subtract(Date.Now.Subtract(m_LastSynchronizationStartDate))
            If nextRemainingTimeSpan.TotalSeconds > 0 Then
                lblTimeRemaining.Text = ConvertTimeSpanToText(nextRemainingTimeSpan)
            Else
                lblTimeRemaining.Text = ConvertTimeSpanToText(TimeSpan.Zero)
            End If
        End If

    End Sub

#End Region

#Region " Synchronize "

    Private Sub SynchronizeCurrentDevice()
        ' Single-device mode always uses the application's own platform together with the open
        ' project's resource manager.
        Dim manager As SynchronizationManager = Wizard.GetData(Of WizardData)().SynchronizationManagerCreator.CreateSynchronizationManager(Application.DevicePlatform)
        manager.SetResourceManager(m_Application.ProjectManager.Project.ResourceManager)

        RunSynchronizationManager(manager)
    End Sub

    Private Sub SynchronizeDevice(device As IDevice)
        Dim devicePlatform As Platform
        Dim disposePlatformAndProjectAtEnd As Boolean
        ' The application's platform is reused for its own device; any other device gets a freshly
        ' created platform that is disposed in the Finally block.
        If device Is m_Application.DevicePlatform.Device Then
            devicePlatform = m_Application.DevicePlatform
        Else
            devicePlatform = PlatformManager.GetDevicePlatform(device, m_Application.MainForm)
            If devicePlatform IsNot Nothing Then
                UIPlatformManager.InitializeDevicePlatform(devicePlatform)
            End If
            disposePlatformAndProjectAtEnd = True
        End If
        ' An unsupported device gets an error result, and no manager events are raised for it.
        If devicePlatform Is Nothing Then
            Dim result As New DeviceSynchronizationResult()
            result.Device = device
            result.ErrorMessage = String.Format("Not supported device: {0}", device.Path)
            m_DeviceResults.Add(result)
            Return
        End If

        Dim wizardData = m_Wizard.GetData(Of WizardData)()
        Dim deviceProject As Project = Nothing
        Try
            ' Only an upload from a device other than the current one, in multi-device mode, loads
            ' that device's project from the server. Every other case uses the application's open
            ' project.
            If wizardData.SendToMultipleDevices AndAlso wizardData.SynchronizationDirection = SynchronizationDirection.UploadFromDevice AndAlso (Not device Is m_Application.DevicePlatform.Device) Then
                Using New ProjectResolutionContextInjectionScope(New ProjectResolutionContext(ProjectResolutionMode.Server))
                    deviceProject = devicePlatform.GetProjectFromServer()
                End Using
                If deviceProject IsNot Nothing Then deviceProject.SetDevicePlatform(devicePlatform)
            Else
                deviceProject = m_Application.ProjectManager.Project
            End If
            If deviceProject IsNot Nothing Then
                Dim manager = wizardData.SynchronizationManagerCreator.CreateSynchronizationManager(devicePlatform)
                manager.SetResourceManager(deviceProject.ResourceManager)

                RunSynchronizationManager(manager)
                ' Read back because SaveProject may have replaced the manager's resource manager,
                ' so the Finally block disposes the project actually in use.
                deviceProject = manager.ResourceManager.Project
            Else
                Dim result As New DeviceSynchronizationResult()
                result.Device = device
                result.ErrorMessage = String.Format("No project found for device: {0}", device.Path)
                m_DeviceResults.Add(result)
            End If

        Finally
            If disposePlatformAndProjectAtEnd Then
                ' The application's open project is never disposed here, even for a temporary
                ' platform.
                If deviceProject IsNot Nothing AndAlso deviceProject IsNot m_Application.ProjectManager.Project Then
                    deviceProject.Dispose()
                End If
                devicePlatform.Dispose()
            End If
        End Try
    End Sub

    Private Sub RunSynchronizationManager(manager As SynchronizationManager)
        ' Handlers are attached for this run only and removed in the Finally block whatever the
        ' outcome, so a manager never keeps calling into this page.
        AddHandler manager.SynchronizationStarted, AddressOf OnSynchronizationProcessStarted
        AddHandler manager.SynchronizationFinished, AddressOf OnSynchronizationProcessFinished
        AddHandler manager.SynchronizationTaskRun, AddressOf OnSynchronizationTaskRun
        AddHandler manager.SynchronizationTaskRunning, AddressOf OnSynchronizationTaskRunning

        Dim wizardData As WizardData = Wizard.GetData(Of WizardData)()

        manager.Direction = wizardData.SynchronizationDirection

        ' For communication-enabled devices, every Boolean parameter is first reset to False, so
        ' only the options set in the wizard stay on. Wizard parameters whose name the manager
        ' lacks are ignored.
        If manager.Platform.Device.IsEnabledForCommunication Then
            For Each parameter In manager.Parameters
                If parameter.ValueType Is GetType(Boolean) Then
                    parameter.Value = False
                End If
            Next

            For Each parameter In wizardData.SynchronizationParameters
                If manager.Parameters.Item(parameter.Name) IsNot Nothing Then
                    manager.Parameters.Item(parameter.Name).Value = parameter.Value
                End If
            Next
        End If

        If Not manager.ManagesProjectCompilation Then
            ' Without its own compilation handling, the manager receives the wizard's CompileCode
            ' parameter object.
            manager.Parameters.Add(m_Wizard.GetData(Of WizardData)().SynchronizationParameters("CompileCode"))
        End If

        ' Tasks are initialized after the direction and parameters are set; the save and compile
        ' tasks are added around the initialized list.
        manager.InitializeTasks()

        If Not manager.ManagesProjectSave Then
            ' On upload, saving runs last, after the device data is read; otherwise, if
            ' ShowInDatabase is supported, saving is inserted as the first task.
            If wizardData.SynchronizationDirection = SynchronizationDirection.UploadFromDevice Then
                manager.Tasks.Add(New SynchronizationTaskInfo("Save project to database", AddressOf SaveProject))
            ElseIf manager.IsParameterOptionSupported(SynchronizationParameterOption.ShowInDatabase) Then
                manager.Tasks.Insert(0, New SynchronizationTaskInfo("Save project to database", AddressOf SaveProject))
            End If
        End If


        If Not manager.ManagesProjectCompilation AndAlso CBool(m_Wizard.GetData(Of WizardData)().SynchronizationParameters("CompileCode").Value) Then
            ' Appended after any save task, so compilation runs last.
            manager.Tasks.Add(New SynchronizationTaskInfo("Compile code and send it to device", AddressOf CompileProject))
        End If

        Try
            manager.Run()
        Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex)
            ' After a failure inside Run, the finished handler is called directly, so the device
            ' still gets a logged result and the total bar still advances.
            OnSynchronizationProcessFinished(manager, EventArgs.Empty)
        Finally
            RemoveHandler manager.SynchronizationStarted, AddressOf OnSynchronizationProcessStarted
            RemoveHandler manager.SynchronizationFinished, AddressOf OnSynchronizationProcessFinished
            RemoveHandler manager.SynchronizationTaskRun, AddressOf OnSynchronizationTaskRun
            RemoveHandler manager.SynchronizationTaskRunning, AddressOf OnSynchronizationTaskRunning
        End Try


    End Sub

    Private Sub CompileProject(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        ' The application's own platform compiles through the application; other platforms compile
        ' the manager's project directly and send the output to the device.
        If manager.Platform Is m_Application.DevicePlatform Then
            If Not m_Application.CompileProject(True) Then
                ' The compiler output is stored in the task result before throwing, so the failed
                ' task carries the details.
                syncTask.RunResult.Data = m_Application.DevicePlatform.Compiler.Output
                Throw New Exception("Compilation failed.")
            End If
        Else
            Try
                manager.Platform.Compiler.CompileProject(manager.ResourceManager.Project)
                If manager.Platform.Compiler.Output.CompilationSucceeded Then
                    manager.Platform.CreateOutputSender().SendCompilationOutputToDevice(manager.Platform.Compiler.Output, manager.Platform, manager.ResourceManager.Project)
                    ' Success is checked again after sending, since sending the output to the
                    ' device can change the compiler output's state.
                    If Not manager.Platform.Compiler.Output.CompilationSucceeded Then
                        syncTask.RunResult.Data = manager.Platform.Compiler.Output
                        Throw New Exception("Compilation failed.")
                    End If
                Else
                    syncTask.RunResult.Data = manager.Platform.Compiler.Output
                    Throw New Exception("Compilation failed.")
                End If
            Catch ex As Exception
                ' Every exception in the branch, including the ones thrown above, lands here and
                ' is replaced by a generic message, with the compiler output attached.
                syncTask.RunResult.Data = manager.Platform.Compiler.Output          'to help developer debugging
                Throw New Exception("Compilation failed.")
            End Try
        End If
    End Sub

    Private Sub SaveProject(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        Dim project As Project
        ' The two branches pass different flag values to SaveProject depending on whether the
        ' platform is the application's own.
        If manager.Platform Is Application.DevicePlatform Then
            project = manager.Platform.SaveProject(manager.ResourceManager.Project, False, True)
        Else
            project = manager.Platform.SaveProject(manager.ResourceManager.Project, True, False)
        End If


        If project IsNot Nothing Then
            ' Later tasks, and the read-back in SynchronizeDevice, then work on the project
            ' returned by the save.
            manager.SetResourceManager(project.ResourceManager)
        End If
    End Sub

#End Region

#Region " Background worker "

    ''' <summary>
    ''' Runs on the worker thread; every UI update from here goes through the marshalling handlers.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            If m_Wizard.GetData(Of WizardData)().SendToMultipleDevices Then
                For Each device In m_Wizard.GetData(Of WizardData)().SelectedDevices
                    ' The cancel flag is checked before each device, so a cancel stops the
                    ' remaining devices but not the one in progress.
                    If Not m_HasBeenCancelled Then
                        SynchronizeDevice(device)
                    Else
                        CancelDeviceSynchronizationOnDevice(device)
                    End If
                Next
            Else
                If Not m_HasBeenCancelled Then
                    SynchronizeCurrentDevice()
                Else
                    CancelDeviceSynchronizationOnDevice(Application.DevicePlatform.Device)
                End If
            End If

        Catch ex As Exception
            ErrorManager.LogError(ex)
        Finally
            ' Set even when an exception was logged, so CanCancel can then leave the page.
            m_ProcessDone = True
        End Try
    End Sub

#End Region

#Region " Cancel synchronization "

    ''' <summary>
    ''' Builds a zero-length result holding one task result marked CancelledByUser, so a device
    ''' skipped after cancel still appears in the results.
    ''' </summary>
    Private Sub CancelDeviceSynchronizationOnDevice(device As IDevice)
        Dim deviceResult As New DeviceSynchronizationResult()
        deviceResult.Device = device
        deviceResult.SynchronizationStartDate = Date.Now
        deviceResult.SynchronizationEndDate = Date.Now
        deviceResult.SynchronizationTaskResults.Add(New SynchronizationTaskResult())
        deviceResult.SynchronizationTaskResults(0).CancelledByUser = True
        m_DeviceResults.Add(deviceResult)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after the worker ends, whether it finished normally or was cancelled,
    ''' and passes the collected results to the next page.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Wizard.UnblockControlButtons(ControlButtons.[Next] Or ControlButtons.Cancel)
        Wizard.GetData(Of WizardData)().DeviceResults = m_DeviceResults
        Wizard.GotoNext()
    End Sub

#End Region

End Class
End Namespace
