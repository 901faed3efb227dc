' Runs a dialog that edits a VAV flow sensor resource and its pressure module resource, and sends
' air-flow balancing commands to the device. On load, the resources and UI platform set by the
' caller are used to build a balancing manager and look up four device network variables. Load
' also sets unit formats from the air-flow format and the project's measurement system, wires
' change handlers and binds the editors. While the device is online, those variables are polled
' for live display. Saving asks whether to overwrite the balancing configuration, saves both
' resources and pushes them to the device; closing cancels unsaved edits, stops polling, returns
' the device to normal operation and unhooks the handlers.
Imports Braretix.Gpl.UI.UIPlatforms.NeuronChip
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Configuration

Imports Braretix.Network.Win
Imports Braretix.Shared.Runtime
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Network.Win.Lon

Namespace UIPlatforms.NeuronChip
''' <summary>
''' A configuration form that configures the flow sensor configuration resource.
''' </summary>
''' <remarks></remarks>
Partial Public Class VavFlowSensorConfiguration

    ''' <summary>
    ''' Set by the caller before the form loads; Load and nearly every handler dereference it
    ''' without a null check.
    ''' </summary>
    Private m_FlowResource As NeuronChipVavFlowSensorResource
    ''' <summary>
    ''' Holds the zero-calibration flag and the filter setting; it is saved, cancelled and pushed to
    ''' the device alongside the flow resource.
    ''' </summary>
    Private m_PressureResource As NeuronChipVavPressureModuleResource
    Private m_UIPlatform As NeuronChipUIPlatform

    ''' <summary>
    ''' Polls the registered network variables for the live-value editors, but only when the device
    ''' was online at load.
    ''' </summary>
    Private m_NvMonitor As NetworkVariableMonitor
    ''' <summary>
    ''' The next four fields are device network variables found by programmatic name in
    ''' InitializeEditors; they must be assigned before Load binds the editors to them.
    ''' </summary>
    Private m_NvoDiffPressure As INetworkVariable
    Private m_NvoAirFLow As INetworkVariable
    Private m_NvoFLowSetpoint As INetworkVariable
    Private m_NvoDamperPos As INetworkVariable
    ''' <summary>
    ''' Created in Load from the device platform and the flow format; every calibration and goto
    ''' command, and the close path, go through it.
    ''' </summary>
    Private m_BalancingManager As NeuronChipVavBalancingManager
    ''' <summary>
    ''' This and the flow command node are built only when the air-flow format matches one of the
    ''' three formats handled in InitializeEditors, and are otherwise left as Nothing.
    ''' </summary>
    Private m_HiPointCalibration As Drf.ScalarTreeNode
    Private m_DamperPositionCommand As Drf.ScalarTreeNode
    Private m_FlowCommand As Drf.ScalarTreeNode

#Region " Properties "
    'The VAV flow sensor resource to configure.
    Public Property FlowResource() As NeuronChipVavFlowSensorResource
        Get
            Return m_FlowResource
        End Get
        Set(ByVal value As NeuronChipVavFlowSensorResource)
            m_FlowResource = value
        End Set
    End Property


    'The VAV pressure module ressouce to configure.
    Public Property PressureResource() As NeuronChipVavPressureModuleResource
        Get
            Return m_PressureResource
        End Get
        Set(ByVal value As NeuronChipVavPressureModuleResource)
            m_PressureResource = value
        End Set
    End Property

    ''' <summary>
    ''' Supplies the application, device platform, object server and project used throughout the
    ''' form; it must be set before Load.
    ''' </summary>
    Public Property UIPlatform() As NeuronChipUIPlatform
        Get
            Return m_UIPlatform
        End Get
        Set(ByVal value As NeuronChipUIPlatform)
            m_UIPlatform = value
        End Set
    End Property

#End Region

#Region " Methods "
    ''' <summary>
    ''' The order matters: InitializeEditors must run before the binding lines, because it creates
    ''' the network variables and scalar nodes those editors bind to.
    ''' </summary>
    Private Sub VavFlowSensorConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        ' The balancing manager is created before any handler can fire, since the button handlers
        ' and FormClosed call it unconditionally.
        m_BalancingManager = New NeuronChipVavBalancingManager(m_UIPlatform.Application.DevicePlatform, m_FlowResource.Format)
        UpdateImages()
        InitializeEditors()

        AddHandler m_FlowResource.BalancingMode.ValueChanged, AddressOf OnBalancingModeChanged

        AddHandler m_FlowResource.DuctArea.ValueChanged, AddressOf OnDuctAreaChanged
        AddHandler m_FlowResource.PitotFactor.ValueChanged, AddressOf OnPitotFactorChanged
        AddHandler m_FlowResource.VVTMode.ValueChanged, AddressOf OnVVTModeChanged

        AddHandler m_PressureResource.ZeroCalibrationDone.ValueChanged, AddressOf ZeroCalibrationDoneChanged
        AddHandler m_FlowResource.KFactor.ValueChanged, AddressOf KfactorChanged

        'Bind the object panel.
        Me.objPanel.ObjectToBind = m_FlowResource

        veUseFilter.ObjectToBind = m_PressureResource.UseFilter

        veDifferentialPressure.ObjectToBind = m_NvoDiffPressure
        veAirFlow.ObjectToBind = m_NvoAirFLow
        veFlowSetpoint.ObjectToBind = m_NvoFLowSetpoint

        veDamperPosition.ObjectToBind = m_NvoDamperPos
        veHiPointCalibration.ObjectToBind = m_HiPointCalibration
        veDamperPositionCommand.ObjectToBind = m_DamperPositionCommand
        veFlowCommand.ObjectToBind = m_FlowCommand

        ' Runs after ZeroCalibrationDoneChanged is attached, so any ValueChanged this raises
        ' updates the indicator and its label.
        m_PressureResource.SynchronizeZeroCalibrationDone(m_UIPlatform.Application.DevicePlatform)

        ' Runs last, so when VVT mode is on, its disabled states override the enabled K-factor
        ' editor set earlier by UpdateBalancingTab.
        SetVVTInterface()
    End Sub
    ''' <summary>
    ''' Swaps in customized indicator images when a customization exists. The replaced images and
    ''' any bitmaps already on the two picture boxes are gathered first and disposed at the end,
    ''' after nothing references them.
    ''' </summary>
    Private Sub UpdateImages()
        Dim alImagesToRestore As List(Of Drawing.Bitmap) = New List(Of System.Drawing.Bitmap)
        If CustomizablePropertyManager.Exists(Me.GetType, "Images") = True Then
            For Each ImageItem As Drawing.Bitmap In ilCalibrationDone.Images
                alImagesToRestore.Add(ImageItem)
            Next
            ilCalibrationDone.Images.Clear()
            'Add the current images.
            ilCalibrationDone.Images.AddRange(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "Images"))
            ilCalibrationDone.Images.SetKeyName(0, "ball 4 red.ico")
            ilCalibrationDone.Images.SetKeyName(1, "ball 4 green.ico")

            If pbZeroCalibration.Image IsNot Nothing Then
                alImagesToRestore.Add(pbZeroCalibration.Image)
            End If
            pbZeroCalibration.Image = ilCalibrationDone.Images(0)
            If pbVavCalibration.Image IsNot Nothing Then
                alImagesToRestore.Add(pbVavCalibration.Image)
            End If
            pbVavCalibration.Image = ilCalibrationDone.Images(0)
        End If

        'Dispose the previously saved bitmaps.
        CustomizablePropertyManager.DisposeImages(alImagesToRestore.ToArray)
    End Sub
    ''' <summary>
    ''' Builds the unit-aware editor nodes and formats and starts live polling. Its results are read
    ''' by Load's binding code and by CalcKfactor, which branches on the air-flow format chosen
    ''' here.
    ''' </summary>
    Private Sub InitializeEditors()
        UpdateBalancingTab()
        Dim siDiffPressure As New Drf.UserNodeInfo
        siDiffPressure.SetSize(3)
        Dim siFlowSetpoint As New Drf.UserNodeInfo
        siFlowSetpoint.SetSize(2)

        m_NvMonitor = New NetworkVariableMonitor(m_UIPlatform.Application.ObjectServer)

        ' Each variable is looked up by programmatic name on the device. The three flow and
        ' pressure variables get a clone of the matching resource format, so a format change on
        ' the variable does not alter the resource's format object; the damper position keeps its
        ' own format.
        m_NvoDiffPressure = CType(CType(m_UIPlatform.Application.DevicePlatform, NeuronChipPlatform).Device.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoDiffPressure"), INetworkVariable)
        m_NvoDiffPressure.ChangeFormat(m_PressureResource.Format.Clone)
        m_NvoAirFLow = CType(CType(m_UIPlatform.Application.DevicePlatform, NeuronChipPlatform).Device.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoAirFlow"), INetworkVariable)
        m_NvoAirFLow.ChangeFormat(m_FlowResource.Format.Clone)
        m_NvoFLowSetpoint = CType(CType(m_UIPlatform.Application.DevicePlatform, NeuronChipPlatform).Device.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoFlowSetpoint"), INetworkVariable)
        m_NvoFLowSetpoint.ChangeFormat(m_FlowResource.Format.Clone)
        m_NvoDamperPos = CType(CType(m_UIPlatform.Application.DevicePlatform, NeuronChipPlatform).Device.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoDamperPos"), INetworkVariable)


        ' The hi-point calibration and flow command nodes below are built with this info, so they
        ' show air-flow units, not pressure units.
        siDiffPressure.SetCustomUnits(m_NvoAirFLow.Format.Units)

        ' The nominal flow and K-factor formats, and the upper limit of the raw range for the two
        ' flow-valued nodes, follow the device's air-flow format; an unmatched format leaves all
        ' four unchanged.
        If m_NvoAirFLow.Format.FormatName.Equals("SNVT_flow#SI") = True Then
            m_FlowResource.NominalAirFlow.ChangeFormat(New TypeFormatInfo("SCPTnomAirFlow#SI"))
            m_FlowResource.KFactor.ChangeFormat(New TypeFormatInfo("UCPTkfactor#SI", Drf.FileScope.Product, CType(m_UIPlatform.Application.DevicePlatform.Device, Braretix.Network.Data.Lon.LonDevice).ProgramId))
            m_HiPointCalibration = New Drf.ScalarTreeNode(Nothing, siDiffPressure, 0, 65535, 1, 0, 0)
            m_FlowCommand = New Drf.ScalarTreeNode(Nothing, siDiffPressure, 0, 65535, 1, 0, 0)
        ElseIf m_NvoAirFLow.Format.FormatName.Equals("UNVT_flow#SI_m3h") = True Then
            m_FlowResource.NominalAirFlow.ChangeFormat(New TypeFormatInfo("UCPTnomAirFlow#SI_m3h", CType(m_UIPlatform.Application.DevicePlatform.Device, Braretix.Network.Data.Lon.LonDevice).ProgramId))
            m_FlowResource.KFactor.ChangeFormat(New TypeFormatInfo("UCPTkfactor#SI_m3h", CType(m_UIPlatform.Application.DevicePlatform.Device, Braretix.Network.Data.Lon.LonDevice).ProgramId))

            m_HiPointCalibration = New Drf.ScalarTreeNode(Nothing, siDiffPressure, 0, 235926, 1, 0, 0)
            m_FlowCommand = New Drf.ScalarTreeNode(Nothing, siDiffPressure, 0, 235926, 1, 0, 0)
        ElseIf m_NvoAirFLow.Format.FormatName.Equals("SNVT_flow#US") = True Then
            m_FlowResource.NominalAirFlow.ChangeFormat(New TypeFormatInfo("SCPTnomAirFlow#US"))
            m_FlowResource.KFactor.ChangeFormat(New TypeFormatInfo("UCPTkfactor#US", Drf.FileScope.Product, CType(m_UIPlatform.Application.DevicePlatform.Device, Braretix.Network.Data.Lon.LonDevice).ProgramId))
            m_HiPointCalibration = New Drf.ScalarTreeNode(Nothing, siDiffPressure, 0, 138862, 1, 0, 0)
            m_FlowCommand = New Drf.ScalarTreeNode(Nothing, siDiffPressure, 0, 138862, 1, 0, 0)
        End If

        ' Duct area is shown in the project's measurement system, independent of the device's
        ' air-flow format; CalcKfactor converts between the two when they differ.
        If m_UIPlatform.Application.ProjectManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric Then
            m_FlowResource.DuctArea.ChangeFormat(New TypeFormatInfo("SNVT_area#SI"))
        Else
            m_FlowResource.DuctArea.ChangeFormat(New TypeFormatInfo("SNVT_area#US"))
        End If

        siFlowSetpoint.SetCustomUnits("%")
        m_DamperPositionCommand = New Drf.ScalarTreeNode(Nothing, siFlowSetpoint, 0, 10000, 1, -2, 0)

        ' Sets only the image. The label text is set by ZeroCalibrationDoneChanged.
        If CBool(m_PressureResource.ZeroCalibrationDone.Value) = True Then
            pbZeroCalibration.Image = ilCalibrationDone.Images(1)
        Else
            pbZeroCalibration.Image = ilCalibrationDone.Images(0)
        End If

        SetCalibrationIndicator()

        ' Variables are registered and polling started only when the device is online; offline,
        ' the live editors stay bound but are not refreshed.
        If m_UIPlatform.Application.DevicePlatform.DeviceIsOnline = True Then
            Me.m_NvMonitor.RegisterVariable(m_NvoDiffPressure)
            Me.m_NvMonitor.RegisterVariable(m_NvoAirFLow)
            Me.m_NvMonitor.RegisterVariable(m_NvoFLowSetpoint)
            Me.m_NvMonitor.RegisterVariable(m_NvoDamperPos)


            Me.m_NvMonitor.PollInterval = 1000
            Me.m_NvMonitor.StartMonitoring()
        End If
    End Sub

    ''' <summary>
    ''' Cancel discards any unsaved edits on the panel and the pressure resource, so closing without
    ''' OK or Apply leaves the resources as last saved.
    ''' </summary>
    Private Sub VavFlowSensorConfiguration_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        objPanel.Cancel()
        m_PressureResource.Cancel()

        ' A failure here is reported to the user while the device is online, and the handlers
        ' below are always removed.
        Try
            ' StopMonitoring is called even when monitoring was never started because the device
            ' was offline.
            m_NvMonitor.StopMonitoring()
            ' Takes the device out of any balancing state entered with the goto or calibration
            ' buttons.
            m_BalancingManager.NormalOperation()
        Catch ex As Exception
            If m_UIPlatform.Application.DevicePlatform.DeviceIsOnline Then
                MessageBox.Show(String.Format(My.Resources.UI_Strings.General_RequestedOperationErrorOccured, Environment.NewLine & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try

        ' Unhooks every handler added in Load, so later value changes on the resources no longer
        ' call into the closed form.
        RemoveHandler m_FlowResource.BalancingMode.ValueChanged, AddressOf OnBalancingModeChanged

        RemoveHandler m_FlowResource.DuctArea.ValueChanged, AddressOf OnDuctAreaChanged
        RemoveHandler m_FlowResource.PitotFactor.ValueChanged, AddressOf OnPitotFactorChanged
        RemoveHandler m_FlowResource.VVTMode.ValueChanged, AddressOf OnVVTModeChanged
        RemoveHandler m_PressureResource.ZeroCalibrationDone.ValueChanged, AddressOf ZeroCalibrationDoneChanged
        RemoveHandler m_FlowResource.KFactor.ValueChanged, AddressOf KfactorChanged
    End Sub

    ''' <summary>
    ''' The form stays open when saving is refused or fails, so the user can correct the input.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If SaveConfiguration() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Saves without closing; the result is ignored, because failures are already shown by
    ''' SaveConfiguration.
    ''' </summary>
    Private Sub btApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btApply.Click
        Me.SaveConfiguration()
    End Sub

    ''' <summary>
    ''' Returns True only when both resources were saved and configured without an exception. A
    ''' panel validation error returns False before any prompt, and Cancel at the prompt returns
    ''' False with nothing saved.
    ''' </summary>
    Private Function SaveConfiguration() As Boolean
        If objPanel.IsInError Then
            Return False
        End If

        ' The default button is No, which keeps the stored balancing values but still saves
        ' everything else.
        Dim result As DialogResult = System.Windows.Forms.MessageBox.Show("Do you want to overwrite the air flow balancing configuration?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        If result = System.Windows.Forms.DialogResult.Cancel Then
            Return False
        End If
        Try
            Me.Cursor = Cursors.WaitCursor
            ' On No, the nominal flow and K-factor editors drop their edits before the panel
            ' saves, so those two values keep their stored contents.
            If result = System.Windows.Forms.DialogResult.No Then
                veNominalFlow.Cancel()
                veKfactor.Cancel()
            End If
            objPanel.Save()
            m_PressureResource.Save()

            ' The Boolean is True only for Yes, telling ConfigureDevice whether to write the
            ' balancing configuration.
            m_FlowResource.ConfigureDevice(m_FlowResource.DevicePlatform, (result = System.Windows.Forms.DialogResult.Yes))
            m_PressureResource.ConfigureDeviceAsync(m_PressureResource.DevicePlatform)
            m_UIPlatform.Application.ProjectManager.Project.NotifyProjectChanged()
            SaveConfiguration = True
            ' Runs after the save because a saved K factor no longer counts as changed, which can
            ' turn the indicator to done.
            SetCalibrationIndicator()
        Catch ex As InvalidConfigurationException
            System.Windows.Forms.MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            SaveConfiguration = False
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(String.Format(My.Resources.UI_Strings.General_ConfigurationErrorOccured, vbCrLf & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            SaveConfiguration = False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    Private Sub InitializeScreen()
    End Sub

    ''' <summary>
    ''' Copies the given scaling, numeric format, minimum, maximum and custom units onto one value
    ''' editor.
    ''' </summary>
    Private Sub SetRangesForEditor(ByVal editor As Braretix.Network.Win.Lon.ValueEditor, ByVal scaling As Double, ByVal format As String, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal units As String)
        editor.NumericScaling = scaling
        editor.NumericFormat = format
        editor.MinimumValue = minValue
        editor.MaximumValue = maxValue
        editor.CustomUnits = units
    End Sub

    ''' <summary>
    ''' After the zero calibration, the flag is re-read from the device; a change reaches
    ''' ZeroCalibrationDoneChanged and updates the indicator.
    ''' </summary>
    Private Sub btnZeroPression_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZeroPression.Click
        Try
            m_BalancingManager.CalibrateZeroPression()
            m_PressureResource.SynchronizeZeroCalibrationDone(m_UIPlatform.Application.DevicePlatform)
        Catch ex As Exception
            MessageBox.Show(String.Format(My.Resources.UI_Strings.General_RequestedOperationErrorOccured, Environment.NewLine & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub OnBalancingModeChanged(sender As Object, e As EventArgs)
        UpdateBalancingTab()
    End Sub
    ''' <summary>
    ''' Balancing modes 0, 1 and 2 select tabs 0, 1 and 2; mode 0 also hides the tab control, and
    ''' any other value leaves the tabs unchanged. The K-factor editor is enabled for all three
    ''' modes.
    ''' </summary>
    Private Sub UpdateBalancingTab()
        If m_FlowResource.BalancingMode.Value = 0 Then
            Me.utcBalancingInterface.SelectedTab = Me.utcBalancingInterface.Tabs(0)
            Me.utcBalancingInterface.Visible = False
            Me.veKfactor.Enabled = True
        ElseIf m_FlowResource.BalancingMode.Value = 1 Then
            Me.utcBalancingInterface.Visible = True
            Me.utcBalancingInterface.SelectedTab = Me.utcBalancingInterface.Tabs(1)
            Me.veKfactor.Enabled = True
        ElseIf m_FlowResource.BalancingMode.Value = 2 Then
            Me.utcBalancingInterface.SelectedTab = Me.utcBalancingInterface.Tabs(2)
            Me.utcBalancingInterface.Visible = True
            Me.veKfactor.Enabled = True
        End If
        Braretix.Network.Win.ObjectBindingHelper.SetProgrammerVisibleUsingControlVisibility(Me.utcBalancingInterface)
    End Sub

    Private Sub OnDuctAreaChanged(sender As Object, e As EventArgs)
        CalcKfactor()

    End Sub

    Private Sub OnPitotFactorChanged(sender As Object, e As EventArgs)
        CalcKfactor()

    End Sub
    ''' <summary>
    ''' Derives the K factor from duct area and pitot factor and writes it into the K-factor editor
    ''' text, not the resource. Area is rounded to 2 decimals and the pitot factor to 5. Example (SI
    ''' flow, metric project): area 0.5 and pitot 0.81 give 1291*0.5/sqrt(0.81) = 645.5/0.9 ≈
    ''' 717.22; under UNVT_flow#SI_m3h that is multiplied by 3.6 to give about 2582.0.
    ''' </summary>
    Private Sub CalcKfactor()

        Dim area As Double = Math.Round(m_FlowResource.DuctArea.Value, 2)
        ' The US flow formula needs area in square feet, so a metric project's area is converted
        ' first. Example: 0.5 becomes 5.38195521, rounded to 5.38, which with pitot 1 gives
        ' 4005*5.38 = 21546.9.
        If m_NvoAirFLow.Format.FormatName.Equals("SNVT_flow#US") = True Then
            If m_UIPlatform.Application.ProjectManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric Then
                area = Math.Round(area * 10.76391042D, 2)
            End If
            veKfactor.Text = (4005 * area) / Math.Sqrt(Math.Round(m_FlowResource.PitotFactor.Value, 5))
        Else
            ' The SI branch needs area in square metres, so a US project's area is converted
            ' first. Example: 10 becomes 0.9290304, rounded to 0.93.
            If m_UIPlatform.Application.ProjectManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.US Then
                area = Math.Round(area * 0.09290304D, 2)
            End If

            Dim kfactor As Double = (1291 * area) / Math.Sqrt(Math.Round(m_FlowResource.PitotFactor.Value, 5))

            If m_NvoAirFLow.Format.FormatName.Equals("UNVT_flow#SI_m3h") = True Then
                kfactor = kfactor * 3.6

            End If
            veKfactor.Text = kfactor
        End If

    End Sub
    ''' <summary>
    ''' The calculator edits the same flow resource; a duct area change made there raises
    ''' OnDuctAreaChanged and recalculates the K factor here.
    ''' </summary>
    Private Sub btCalculateDuctArea_Click(sender As Object, e As EventArgs) Handles btCalculateDuctArea.Click
        Dim frm As New VavDuctAreaCalculator
        frm.UIPlatform = Me.m_UIPlatform
        frm.FlowResource = Me.m_FlowResource
        frm.ShowDialog()
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' The device computes the K factor during hi-point calibration, so it is read back afterwards
    ''' and saved only if the editor accepts it. An invalid value stays unsaved and the indicator
    ''' stays not done.
    ''' </summary>
    Private Sub btHipointCalibration_Click(sender As Object, e As EventArgs) Handles btHipointCalibration.Click
        Try
            m_BalancingManager.CalibrateHiPoint(veHiPointCalibration.Value)
            m_FlowResource.ReadKfactorFromDevice(m_UIPlatform.Application.DevicePlatform)
            veKfactor.ValidateValue()
            If veKfactor.IsInError = False Then
                m_FlowResource.KFactor.Save()
                SetCalibrationIndicator()
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format(My.Resources.UI_Strings.General_RequestedOperationErrorOccured, Environment.NewLine & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' After a confirmed reset, the zero flag and K factor are re-read from the device and the flow
    ''' resource is saved, so the form shows the reset state.
    ''' </summary>
    Private Sub btResetCalibration_Click1(sender As Object, e As EventArgs) Handles btResetCalibration.Click
        If MessageBox.Show(My.Resources.UI_Strings.VavFlowSensorConfiguration_btResetCalibration_Click1_ResetCalibration,
                           ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo,
                           MessageBoxIcon.Question) = DialogResult.Yes Then
            Try
                m_BalancingManager.ResetCalibration()
                m_PressureResource.SynchronizeZeroCalibrationDone(m_UIPlatform.Application.DevicePlatform)
                m_FlowResource.ReadKfactorFromDevice(m_UIPlatform.Application.DevicePlatform)
                m_FlowResource.Save()
                SetCalibrationIndicator()
            Catch ex As Exception
                MessageBox.Show(String.Format(My.Resources.UI_Strings.General_RequestedOperationErrorOccured,
                                              Environment.NewLine & ex.Message),
                                ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub btGotoFlow_Click(sender As Object, e As EventArgs) Handles btGotoFlow.Click
        Try
            ' Sends the raw value of the flow command editor, whose range was set in
            ' InitializeEditors.
            m_BalancingManager.GoToFlowSetpoint(veFlowCommand.Value)
        Catch ex As Exception
            MessageBox.Show(String.Format(My.Resources.UI_Strings.General_RequestedOperationErrorOccured, Environment.NewLine & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btGotoPosition_Click(sender As Object, e As EventArgs) Handles btGotoPosition.Click
        Try
            ' Sends the raw damper command, limited to 0 to 10000 by the node built in
            ' InitializeEditors.
            m_BalancingManager.GoToDamperPosition(veDamperPositionCommand.Value)
        Catch ex As Exception

            MessageBox.Show(String.Format(My.Resources.UI_Strings.General_RequestedOperationErrorOccured, Environment.NewLine & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btNormalOperation_Click(sender As Object, e As EventArgs) Handles btNormalOperation.Click
        Try
            m_BalancingManager.NormalOperation()
        Catch ex As Exception
            MessageBox.Show(String.Format(My.Resources.UI_Strings.General_RequestedOperationErrorOccured, Environment.NewLine & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub OnVVTModeChanged(sender As Object, e As EventArgs)
        SetVVTInterface()
    End Sub
    ''' <summary>
    ''' When VVT mode is on, the balancing mode, the balancing tabs, the K-factor editor and the
    ''' reset button are disabled. They are enabled again when it is turned off.
    ''' </summary>
    Private Sub SetVVTInterface()

        Dim enable As Boolean = True
        If m_FlowResource.VVTMode.Value Then
            enable = False
        End If

        Me.veBalancingMode.Enabled = enable
        Me.utcBalancingInterface.Enabled = enable
        Me.veKfactor.Enabled = enable
        Me.btResetCalibration.Enabled = enable

    End Sub
    ''' <summary>
    ''' Index 1 of the image list is the done image and index 0 the not-done image; the label text
    ''' is set to match.
    ''' </summary>
    Private Sub ZeroCalibrationDoneChanged(ByVal sender As Object, ByVal e As EventArgs)
        If CBool(m_PressureResource.ZeroCalibrationDone.Value) = True Then
            pbZeroCalibration.Image = ilCalibrationDone.Images(1)
            lbZeroCalibrationDone.Text = "Zero calibration done"
        Else
            pbZeroCalibration.Image = ilCalibrationDone.Images(0)
            lbZeroCalibrationDone.Text = "Zero calibration not done"

        End If
    End Sub
    Private Sub KfactorChanged(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
    ''' <summary>
    ''' Shows done only when the K-factor value tests true and has no unsaved change, so an edited
    ''' but unsaved K factor shows not done until it is saved.
    ''' </summary>
    Private Sub SetCalibrationIndicator()
        If m_FlowResource.KFactor.Value And Not m_FlowResource.KFactor.IsValueChanged Then
            pbVavCalibration.Image = ilCalibrationDone.Images(1)
            lbCalibration.Text = "Calibration done"
        Else
            pbVavCalibration.Image = ilCalibrationDone.Images(0)
            lbCalibration.Text = "Calibration not done"
        End If

    End Sub
#End Region


End Class
End Namespace
