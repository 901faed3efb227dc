Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VavFlowSensorConfiguration
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim SharedControlPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VavFlowSensorConfiguration))
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim ValueEditorItem1 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem2 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem3 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Me.utpKfactor = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.UltraTabPageControl5 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.btCalculateDuctArea = New System.Windows.Forms.Button()
        Me.veDuctArea = New Braretix.Network.Win.Lon.ValueEditor()
        Me.vePitotFactor = New Braretix.Network.Win.Lon.ValueEditor()
        Me.UltraTabPageControl6 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.btHipointCalibration = New System.Windows.Forms.Button()
        Me.veHiPointCalibration = New Braretix.Network.Win.Lon.ValueEditor()
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.btGotoFlow = New System.Windows.Forms.Button()
        Me.veUseFilter = New Braretix.Network.Win.Lon.BitFieldEditor()
        Me.veAirFlow = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFlowSetpoint = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFlowCommand = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veDifferentialPressure = New Braretix.Network.Win.Lon.ValueEditor()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.btGotoPosition = New System.Windows.Forms.Button()
        Me.veDamperPositionCommand = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veDamperPosition = New Braretix.Network.Win.Lon.ValueEditor()
        Me.gbZeroCalibration = New System.Windows.Forms.GroupBox()
        Me.lbZeroCalibrationDone = New System.Windows.Forms.Label()
        Me.pbZeroCalibration = New System.Windows.Forms.PictureBox()
        Me.btnZeroPression = New System.Windows.Forms.Button()
        Me.gbConfiguration = New System.Windows.Forms.GroupBox()
        Me.bfeVVTMode = New Braretix.Network.Win.Lon.BitFieldEditor()
        Me.btNormalOperation = New System.Windows.Forms.Button()
        Me.btResetCalibration = New System.Windows.Forms.Button()
        Me.FlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.utcBalancingInterface = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lbCalibration = New System.Windows.Forms.Label()
        Me.pbVavCalibration = New System.Windows.Forms.PictureBox()
        Me.veKfactor = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veNominalFlow = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veBalancingMode = New Braretix.Network.Win.Lon.ValueEditor()
        Me.UltraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.veFlowSetpointMinSendTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFlowSetpointMaxSendTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.veAirFlowMinSendTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veAirFlowMaxSendTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.veDiffPressureMinSendTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veDiffPressureMaxSendTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.objPanel = New Braretix.Network.Win.ObjectPanel()
        Me.tabResourcesViewer = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.ValueEditor1 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.ValueEditor2 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btApply = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ilCalibrationDone = New System.Windows.Forms.ImageList(Me.components)
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        SharedControlPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.UltraTabPageControl5.SuspendLayout()
        CType(Me.veDuctArea, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vePitotFactor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl6.SuspendLayout()
        CType(Me.veHiPointCalibration, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl2.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.veUseFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veAirFlow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFlowSetpoint, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFlowCommand, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veDifferentialPressure, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        CType(Me.veDamperPositionCommand, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veDamperPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbZeroCalibration.SuspendLayout()
        CType(Me.pbZeroCalibration, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbConfiguration.SuspendLayout()
        CType(Me.bfeVVTMode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.utcBalancingInterface, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utcBalancingInterface.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.pbVavCalibration, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veKfactor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veNominalFlow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veBalancingMode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl3.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.veFlowSetpointMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFlowSetpointMaxSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.veAirFlowMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veAirFlowMaxSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.veDiffPressureMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veDiffPressureMaxSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.objPanel.SuspendLayout()
        CType(Me.tabResourcesViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabResourcesViewer.SuspendLayout()
        CType(Me.ValueEditor1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ValueEditor2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraTabSharedControl1
        '
        SharedControlPage1.Location = New System.Drawing.Point(-10000, -10000)
        SharedControlPage1.Name = "UltraTabSharedControl1"
        SharedControlPage1.Size = New System.Drawing.Size(526, 53)
        '
        'utpKfactor
        '
        Me.utpKfactor.Location = New System.Drawing.Point(-10000, -10000)
        Me.utpKfactor.Name = "utpKfactor"
        Me.utpKfactor.Size = New System.Drawing.Size(526, 53)
        '
        'UltraTabPageControl5
        '
        Me.UltraTabPageControl5.Controls.Add(Me.btCalculateDuctArea)
        Me.UltraTabPageControl5.Controls.Add(Me.veDuctArea)
        Me.UltraTabPageControl5.Controls.Add(Me.vePitotFactor)
        Me.UltraTabPageControl5.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl5.Name = "UltraTabPageControl5"
        Me.UltraTabPageControl5.Size = New System.Drawing.Size(526, 53)
        '
        'btCalculateDuctArea
        '
        Me.btCalculateDuctArea.Location = New System.Drawing.Point(373, 27)
        Me.btCalculateDuctArea.Name = "btCalculateDuctArea"
        Me.btCalculateDuctArea.Size = New System.Drawing.Size(136, 23)
        Me.btCalculateDuctArea.TabIndex = 2
        Me.btCalculateDuctArea.Text = "Calculate duct area..."
        Me.btCalculateDuctArea.UseVisualStyleBackColor = True
        '
        'veDuctArea
        '
        Me.veDuctArea.AllowComboEditing = False
        Me.veDuctArea.EditorLeft = 110
        Me.veDuctArea.EditorSize = New System.Drawing.Size(70, 20)
        Me.veDuctArea.FieldName = "Duct area"
        Me.veDuctArea.Location = New System.Drawing.Point(-4, 31)
        Me.veDuctArea.MinimumValue = 0.0R
        Me.veDuctArea.Name = "veDuctArea"
        Me.veDuctArea.NumericFormat = "0.##"
        Me.veDuctArea.ObjectQuery = "DuctArea"
        Me.veDuctArea.Size = New System.Drawing.Size(332, 22)
        Me.veDuctArea.TabIndex = 1
        '
        'vePitotFactor
        '
        Me.vePitotFactor.AllowComboEditing = False
        Me.vePitotFactor.EditorLeft = 110
        Me.vePitotFactor.EditorSize = New System.Drawing.Size(70, 20)
        Me.vePitotFactor.FieldName = "Pitot factor"
        Me.vePitotFactor.Location = New System.Drawing.Point(-4, 3)
        Me.vePitotFactor.MaximumValue = 10.0R
        Me.vePitotFactor.MinimumValue = 0.00001R
        Me.vePitotFactor.Name = "vePitotFactor"
        Me.vePitotFactor.NumericFormat = "0.#####"
        Me.vePitotFactor.ObjectQuery = "PitotFactor"
        Me.vePitotFactor.Size = New System.Drawing.Size(362, 22)
        Me.vePitotFactor.TabIndex = 0
        Me.vePitotFactor.UnitsVisible = False
        '
        'UltraTabPageControl6
        '
        Me.UltraTabPageControl6.Controls.Add(Me.btHipointCalibration)
        Me.UltraTabPageControl6.Controls.Add(Me.veHiPointCalibration)
        Me.UltraTabPageControl6.Location = New System.Drawing.Point(0, 0)
        Me.UltraTabPageControl6.Name = "UltraTabPageControl6"
        Me.UltraTabPageControl6.Size = New System.Drawing.Size(526, 53)
        '
        'btHipointCalibration
        '
        Me.btHipointCalibration.Location = New System.Drawing.Point(0, 27)
        Me.btHipointCalibration.Name = "btHipointCalibration"
        Me.btHipointCalibration.Size = New System.Drawing.Size(136, 23)
        Me.btHipointCalibration.TabIndex = 5
        Me.btHipointCalibration.Text = "Calibrate"
        Me.btHipointCalibration.UseVisualStyleBackColor = True
        '
        'veHiPointCalibration
        '
        Me.veHiPointCalibration.AllowComboEditing = False
        Me.veHiPointCalibration.EditorLeft = 110
        Me.veHiPointCalibration.EditorSize = New System.Drawing.Size(70, 20)
        Me.veHiPointCalibration.FieldName = "Hi point calibration:"
        Me.veHiPointCalibration.InheritObject = False
        Me.veHiPointCalibration.Location = New System.Drawing.Point(-4, 3)
        Me.veHiPointCalibration.Name = "veHiPointCalibration"
        Me.veHiPointCalibration.ObjectQuery = Nothing
        Me.veHiPointCalibration.Size = New System.Drawing.Size(354, 22)
        Me.veHiPointCalibration.TabIndex = 4
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.GroupBox5)
        Me.UltraTabPageControl2.Controls.Add(Me.GroupBox4)
        Me.UltraTabPageControl2.Controls.Add(Me.gbZeroCalibration)
        Me.UltraTabPageControl2.Controls.Add(Me.gbConfiguration)
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(1, 23)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Padding = New System.Windows.Forms.Padding(8)
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(566, 541)
        '
        'GroupBox5
        '
        Me.GroupBox5.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox5.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox5.Controls.Add(Me.btGotoFlow)
        Me.GroupBox5.Controls.Add(Me.veUseFilter)
        Me.GroupBox5.Controls.Add(Me.veAirFlow)
        Me.GroupBox5.Controls.Add(Me.veFlowSetpoint)
        Me.GroupBox5.Controls.Add(Me.veFlowCommand)
        Me.GroupBox5.Controls.Add(Me.veDifferentialPressure)
        Me.GroupBox5.Location = New System.Drawing.Point(8, 308)
        Me.GroupBox5.Margin = New System.Windows.Forms.Padding(8)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Padding = New System.Windows.Forms.Padding(8)
        Me.GroupBox5.Size = New System.Drawing.Size(548, 128)
        Me.GroupBox5.TabIndex = 2
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Flow Controls"
        '
        'btGotoFlow
        '
        Me.btGotoFlow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btGotoFlow.Location = New System.Drawing.Point(384, 76)
        Me.btGotoFlow.Margin = New System.Windows.Forms.Padding(8)
        Me.btGotoFlow.Name = "btGotoFlow"
        Me.btGotoFlow.Size = New System.Drawing.Size(136, 23)
        Me.btGotoFlow.TabIndex = 4
        Me.btGotoFlow.Text = "Goto Flow"
        Me.btGotoFlow.UseVisualStyleBackColor = True
        '
        'veUseFilter
        '
        Me.veUseFilter.AutoSize = True
        Me.veUseFilter.EditorLeft = 5
        Me.veUseFilter.FieldNameVisible = False
        Me.veUseFilter.InheritObject = False
        Me.veUseFilter.LabelOn = "Use filter on differential pressure"
        Me.veUseFilter.Location = New System.Drawing.Point(342, 21)
        Me.veUseFilter.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veUseFilter.Name = "veUseFilter"
        Me.veUseFilter.ObjectQuery = Nothing
        Me.veUseFilter.Size = New System.Drawing.Size(184, 22)
        Me.veUseFilter.TabIndex = 1
        '
        'veAirFlow
        '
        Me.veAirFlow.AllowComboEditing = False
        Me.veAirFlow.EditorLeft = 110
        Me.veAirFlow.EditorSize = New System.Drawing.Size(70, 20)
        Me.veAirFlow.FieldName = "Actual flow:"
        Me.veAirFlow.InheritObject = False
        Me.veAirFlow.Location = New System.Drawing.Point(7, 49)
        Me.veAirFlow.MinimumValue = 0.0R
        Me.veAirFlow.Name = "veAirFlow"
        Me.veAirFlow.NumericFormat = "0.##"
        Me.veAirFlow.ObjectQuery = Nothing
        Me.veAirFlow.RangeVisible = False
        Me.veAirFlow.Size = New System.Drawing.Size(301, 22)
        Me.veAirFlow.TabIndex = 2
        '
        'veFlowSetpoint
        '
        Me.veFlowSetpoint.AllowComboEditing = False
        Me.veFlowSetpoint.EditorLeft = 110
        Me.veFlowSetpoint.EditorSize = New System.Drawing.Size(70, 20)
        Me.veFlowSetpoint.FieldName = "Flow setpoint:"
        Me.veFlowSetpoint.InheritObject = False
        Me.veFlowSetpoint.Location = New System.Drawing.Point(7, 105)
        Me.veFlowSetpoint.MinimumValue = 0.0R
        Me.veFlowSetpoint.Name = "veFlowSetpoint"
        Me.veFlowSetpoint.NumericFormat = "0.##"
        Me.veFlowSetpoint.ObjectQuery = Nothing
        Me.veFlowSetpoint.RangeVisible = False
        Me.veFlowSetpoint.Size = New System.Drawing.Size(301, 22)
        Me.veFlowSetpoint.TabIndex = 5
        '
        'veFlowCommand
        '
        Me.veFlowCommand.AllowComboEditing = False
        Me.veFlowCommand.EditorLeft = 110
        Me.veFlowCommand.EditorSize = New System.Drawing.Size(70, 20)
        Me.veFlowCommand.FieldName = "Flow command:"
        Me.veFlowCommand.InheritObject = False
        Me.veFlowCommand.Location = New System.Drawing.Point(7, 77)
        Me.veFlowCommand.MinimumValue = 0.0R
        Me.veFlowCommand.Name = "veFlowCommand"
        Me.veFlowCommand.NumericFormat = "0.##"
        Me.veFlowCommand.ObjectQuery = Nothing
        Me.veFlowCommand.Size = New System.Drawing.Size(354, 22)
        Me.veFlowCommand.TabIndex = 3
        '
        'veDifferentialPressure
        '
        Me.veDifferentialPressure.AllowComboEditing = False
        Me.veDifferentialPressure.EditorLeft = 110
        Me.veDifferentialPressure.EditorSize = New System.Drawing.Size(70, 20)
        Me.veDifferentialPressure.FieldName = "Differential pressure:"
        Me.veDifferentialPressure.InheritObject = False
        Me.veDifferentialPressure.Location = New System.Drawing.Point(7, 21)
        Me.veDifferentialPressure.MinimumValue = 0.0R
        Me.veDifferentialPressure.Name = "veDifferentialPressure"
        Me.veDifferentialPressure.NumericFormat = "0.##"
        Me.veDifferentialPressure.ObjectQuery = Nothing
        Me.veDifferentialPressure.RangeVisible = False
        Me.veDifferentialPressure.Size = New System.Drawing.Size(301, 22)
        Me.veDifferentialPressure.TabIndex = 0
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox4.Controls.Add(Me.btGotoPosition)
        Me.GroupBox4.Controls.Add(Me.veDamperPositionCommand)
        Me.GroupBox4.Controls.Add(Me.veDamperPosition)
        Me.GroupBox4.Location = New System.Drawing.Point(8, 452)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(8)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Padding = New System.Windows.Forms.Padding(8)
        Me.GroupBox4.Size = New System.Drawing.Size(548, 80)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Internal Damper Controls"
        '
        'btGotoPosition
        '
        Me.btGotoPosition.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btGotoPosition.Location = New System.Drawing.Point(384, 51)
        Me.btGotoPosition.Margin = New System.Windows.Forms.Padding(8)
        Me.btGotoPosition.Name = "btGotoPosition"
        Me.btGotoPosition.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.btGotoPosition.Size = New System.Drawing.Size(136, 23)
        Me.btGotoPosition.TabIndex = 2
        Me.btGotoPosition.Text = "Goto Position"
        Me.btGotoPosition.UseVisualStyleBackColor = True
        '
        'veDamperPositionCommand
        '
        Me.veDamperPositionCommand.AllowComboEditing = False
        Me.veDamperPositionCommand.EditorLeft = 110
        Me.veDamperPositionCommand.EditorSize = New System.Drawing.Size(70, 20)
        Me.veDamperPositionCommand.FieldName = "Damper command:"
        Me.veDamperPositionCommand.InheritObject = False
        Me.veDamperPositionCommand.Location = New System.Drawing.Point(7, 52)
        Me.veDamperPositionCommand.MinimumValue = 0.0R
        Me.veDamperPositionCommand.Name = "veDamperPositionCommand"
        Me.veDamperPositionCommand.ObjectQuery = Nothing
        Me.veDamperPositionCommand.Size = New System.Drawing.Size(351, 22)
        Me.veDamperPositionCommand.TabIndex = 1
        '
        'veDamperPosition
        '
        Me.veDamperPosition.AllowComboEditing = False
        Me.veDamperPosition.EditorLeft = 110
        Me.veDamperPosition.EditorSize = New System.Drawing.Size(70, 20)
        Me.veDamperPosition.FieldName = "Damper position:"
        Me.veDamperPosition.InheritObject = False
        Me.veDamperPosition.Location = New System.Drawing.Point(7, 24)
        Me.veDamperPosition.MinimumValue = 0.0R
        Me.veDamperPosition.Name = "veDamperPosition"
        Me.veDamperPosition.ObjectQuery = Nothing
        Me.veDamperPosition.RangeVisible = False
        Me.veDamperPosition.Size = New System.Drawing.Size(251, 22)
        Me.veDamperPosition.TabIndex = 0
        '
        'gbZeroCalibration
        '
        Me.gbZeroCalibration.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbZeroCalibration.BackColor = System.Drawing.Color.Transparent
        Me.gbZeroCalibration.Controls.Add(Me.lbZeroCalibrationDone)
        Me.gbZeroCalibration.Controls.Add(Me.pbZeroCalibration)
        Me.gbZeroCalibration.Controls.Add(Me.btnZeroPression)
        Me.gbZeroCalibration.Location = New System.Drawing.Point(8, 16)
        Me.gbZeroCalibration.Margin = New System.Windows.Forms.Padding(8)
        Me.gbZeroCalibration.Name = "gbZeroCalibration"
        Me.gbZeroCalibration.Padding = New System.Windows.Forms.Padding(8)
        Me.gbZeroCalibration.Size = New System.Drawing.Size(548, 62)
        Me.gbZeroCalibration.TabIndex = 0
        Me.gbZeroCalibration.TabStop = False
        Me.gbZeroCalibration.Text = "Zero Calibration"
        '
        'lbZeroCalibrationDone
        '
        Me.lbZeroCalibrationDone.AutoSize = True
        Me.lbZeroCalibrationDone.Location = New System.Drawing.Point(400, 23)
        Me.lbZeroCalibrationDone.Name = "lbZeroCalibrationDone"
        Me.lbZeroCalibrationDone.Size = New System.Drawing.Size(125, 13)
        Me.lbZeroCalibrationDone.TabIndex = 0
        Me.lbZeroCalibrationDone.Text = "Zero calibration not done"
        '
        'pbZeroCalibration
        '
        Me.pbZeroCalibration.Image = CType(resources.GetObject("pbZeroCalibration.Image"), System.Drawing.Image)
        Me.pbZeroCalibration.Location = New System.Drawing.Point(384, 21)
        Me.pbZeroCalibration.Name = "pbZeroCalibration"
        Me.pbZeroCalibration.Size = New System.Drawing.Size(24, 25)
        Me.pbZeroCalibration.TabIndex = 1
        Me.pbZeroCalibration.TabStop = False
        '
        'btnZeroPression
        '
        Me.btnZeroPression.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnZeroPression.Location = New System.Drawing.Point(11, 23)
        Me.btnZeroPression.Margin = New System.Windows.Forms.Padding(8)
        Me.btnZeroPression.Name = "btnZeroPression"
        Me.btnZeroPression.Size = New System.Drawing.Size(136, 23)
        Me.btnZeroPression.TabIndex = 1
        Me.btnZeroPression.Text = "Calibrate"
        Me.btnZeroPression.UseVisualStyleBackColor = True
        '
        'gbConfiguration
        '
        Me.gbConfiguration.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbConfiguration.BackColor = System.Drawing.Color.Transparent
        Me.gbConfiguration.Controls.Add(Me.bfeVVTMode)
        Me.gbConfiguration.Controls.Add(Me.btNormalOperation)
        Me.gbConfiguration.Controls.Add(Me.btResetCalibration)
        Me.gbConfiguration.Controls.Add(Me.FlowLayoutPanel1)
        Me.gbConfiguration.Controls.Add(Me.veBalancingMode)
        Me.gbConfiguration.Location = New System.Drawing.Point(8, 94)
        Me.gbConfiguration.Margin = New System.Windows.Forms.Padding(8)
        Me.gbConfiguration.Name = "gbConfiguration"
        Me.gbConfiguration.Padding = New System.Windows.Forms.Padding(8)
        Me.gbConfiguration.Size = New System.Drawing.Size(548, 198)
        Me.gbConfiguration.TabIndex = 1
        Me.gbConfiguration.TabStop = False
        Me.gbConfiguration.Text = "Flow Configuration"
        '
        'bfeVVTMode
        '
        Me.bfeVVTMode.EditorLeft = 5
        Me.bfeVVTMode.EditorStyle = Braretix.Network.Win.Lon.BitFieldEditorStyle.Checkbox
        Me.bfeVVTMode.FieldNameVisible = False
        Me.bfeVVTMode.LabelOff = "VAV"
        Me.bfeVVTMode.LabelOn = "VVT"
        Me.bfeVVTMode.Location = New System.Drawing.Point(384, 14)
        Me.bfeVVTMode.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.bfeVVTMode.Name = "bfeVVTMode"
        Me.bfeVVTMode.ObjectQuery = "VVTMode"
        Me.bfeVVTMode.Size = New System.Drawing.Size(136, 22)
        Me.bfeVVTMode.TabIndex = 1
        '
        'btNormalOperation
        '
        Me.btNormalOperation.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btNormalOperation.Location = New System.Drawing.Point(384, 160)
        Me.btNormalOperation.Margin = New System.Windows.Forms.Padding(8)
        Me.btNormalOperation.Name = "btNormalOperation"
        Me.btNormalOperation.Size = New System.Drawing.Size(136, 23)
        Me.btNormalOperation.TabIndex = 4
        Me.btNormalOperation.Text = "Normal Operation"
        Me.btNormalOperation.UseVisualStyleBackColor = True
        '
        'btResetCalibration
        '
        Me.btResetCalibration.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btResetCalibration.Location = New System.Drawing.Point(11, 160)
        Me.btResetCalibration.Margin = New System.Windows.Forms.Padding(8)
        Me.btResetCalibration.Name = "btResetCalibration"
        Me.btResetCalibration.Size = New System.Drawing.Size(136, 23)
        Me.btResetCalibration.TabIndex = 3
        Me.btResetCalibration.Text = "Reset Calibration"
        Me.btResetCalibration.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.Controls.Add(Me.utcBalancingInterface)
        Me.FlowLayoutPanel1.Controls.Add(Me.Panel1)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(8, 37)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(8)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(534, 115)
        Me.FlowLayoutPanel1.TabIndex = 2
        '
        'utcBalancingInterface
        '
        Me.utcBalancingInterface.Controls.Add(SharedControlPage1)
        Me.utcBalancingInterface.Controls.Add(Me.utpKfactor)
        Me.utcBalancingInterface.Controls.Add(Me.UltraTabPageControl5)
        Me.utcBalancingInterface.Controls.Add(Me.UltraTabPageControl6)
        Me.utcBalancingInterface.Location = New System.Drawing.Point(3, 3)
        Me.utcBalancingInterface.Name = "utcBalancingInterface"
        Me.utcBalancingInterface.SharedControlsPage = SharedControlPage1
        Me.utcBalancingInterface.Size = New System.Drawing.Size(526, 53)
        Me.utcBalancingInterface.Style = CType(8, Infragistics.Win.UltraWinTabControl.UltraTabControlStyle)
        Me.utcBalancingInterface.TabIndex = 0
        UltraTab1.TabPage = Me.utpKfactor
        UltraTab1.Text = "tab1"
        UltraTab2.TabPage = Me.UltraTabPageControl5
        UltraTab2.Text = "tab2"
        UltraTab3.TabPage = Me.UltraTabPageControl6
        UltraTab3.Text = "tab3"
        Me.utcBalancingInterface.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3})
        Me.utcBalancingInterface.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lbCalibration)
        Me.Panel1.Controls.Add(Me.pbVavCalibration)
        Me.Panel1.Controls.Add(Me.veKfactor)
        Me.Panel1.Controls.Add(Me.veNominalFlow)
        Me.Panel1.Location = New System.Drawing.Point(3, 62)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(526, 50)
        Me.Panel1.TabIndex = 1
        '
        'lbCalibration
        '
        Me.lbCalibration.AutoSize = True
        Me.lbCalibration.Location = New System.Drawing.Point(389, 5)
        Me.lbCalibration.Name = "lbCalibration"
        Me.lbCalibration.Size = New System.Drawing.Size(101, 13)
        Me.lbCalibration.TabIndex = 2
        Me.lbCalibration.Text = "Calibration not done"
        '
        'pbVavCalibration
        '
        Me.pbVavCalibration.Image = CType(resources.GetObject("pbVavCalibration.Image"), System.Drawing.Image)
        Me.pbVavCalibration.Location = New System.Drawing.Point(373, 3)
        Me.pbVavCalibration.Name = "pbVavCalibration"
        Me.pbVavCalibration.Size = New System.Drawing.Size(24, 24)
        Me.pbVavCalibration.TabIndex = 9
        Me.pbVavCalibration.TabStop = False
        '
        'veKfactor
        '
        Me.veKfactor.AllowComboEditing = False
        Me.veKfactor.EditorLeft = 110
        Me.veKfactor.EditorSize = New System.Drawing.Size(70, 20)
        Me.veKfactor.FieldName = "K-Factor:"
        Me.veKfactor.Location = New System.Drawing.Point(-4, 0)
        Me.veKfactor.MinimumValue = 0.0R
        Me.veKfactor.Name = "veKfactor"
        Me.veKfactor.NumericFormat = "0.##"
        Me.veKfactor.ObjectQuery = "KFactor"
        Me.veKfactor.Size = New System.Drawing.Size(354, 22)
        Me.veKfactor.TabIndex = 0
        Me.veKfactor.UnitsVisible = False
        '
        'veNominalFlow
        '
        Me.veNominalFlow.AllowComboEditing = False
        Me.veNominalFlow.EditorLeft = 110
        Me.veNominalFlow.EditorSize = New System.Drawing.Size(70, 20)
        Me.veNominalFlow.FieldName = "Nominal flow:"
        Me.veNominalFlow.Location = New System.Drawing.Point(-4, 28)
        Me.veNominalFlow.MinimumValue = 5.0R
        Me.veNominalFlow.Name = "veNominalFlow"
        Me.veNominalFlow.NumericFormat = "0"
        Me.veNominalFlow.ObjectQuery = "NominalAirFlow"
        Me.veNominalFlow.Size = New System.Drawing.Size(354, 22)
        Me.veNominalFlow.TabIndex = 1
        '
        'veBalancingMode
        '
        Me.veBalancingMode.AllowComboEditing = False
        Me.veBalancingMode.CustomEnumEnabled = True
        ValueEditorItem1.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.ValueAndDescription
        ValueEditorItem1.DisplayName = "K-Factor"
        ValueEditorItem1.MemberName = "K-Factor"
        ValueEditorItem1.NumericValue = 0.0R
        ValueEditorItem2.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.ValueAndDescription
        ValueEditorItem2.DisplayName = "Pitot Factor and Duct Area"
        ValueEditorItem2.MemberName = "Pitot Factor and Duct Area"
        ValueEditorItem2.NumericValue = 1.0R
        ValueEditorItem3.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.ValueAndDescription
        ValueEditorItem3.DisplayName = "Hi Point Calibration"
        ValueEditorItem3.MemberName = "Hi Point Calibration"
        ValueEditorItem3.NumericValue = 2.0R
        Me.veBalancingMode.CustomEnumItems.Add(ValueEditorItem1)
        Me.veBalancingMode.CustomEnumItems.Add(ValueEditorItem2)
        Me.veBalancingMode.CustomEnumItems.Add(ValueEditorItem3)
        Me.veBalancingMode.EditorLeft = 110
        Me.veBalancingMode.EditorSize = New System.Drawing.Size(172, 20)
        Me.veBalancingMode.FieldName = "Balancing mode:"
        Me.veBalancingMode.Location = New System.Drawing.Point(7, 14)
        Me.veBalancingMode.Margin = New System.Windows.Forms.Padding(8)
        Me.veBalancingMode.Name = "veBalancingMode"
        Me.veBalancingMode.ObjectQuery = "BalancingMode"
        Me.veBalancingMode.RangeVisible = False
        Me.veBalancingMode.Size = New System.Drawing.Size(302, 22)
        Me.veBalancingMode.TabIndex = 0
        Me.veBalancingMode.UnitsVisible = False
        '
        'UltraTabPageControl3
        '
        Me.UltraTabPageControl3.Controls.Add(Me.GroupBox3)
        Me.UltraTabPageControl3.Controls.Add(Me.GroupBox2)
        Me.UltraTabPageControl3.Controls.Add(Me.GroupBox1)
        Me.UltraTabPageControl3.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
        Me.UltraTabPageControl3.Padding = New System.Windows.Forms.Padding(8)
        Me.UltraTabPageControl3.Size = New System.Drawing.Size(566, 541)
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.veFlowSetpointMinSendTime)
        Me.GroupBox3.Controls.Add(Me.veFlowSetpointMaxSendTime)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 220)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(8)
        Me.GroupBox3.Size = New System.Drawing.Size(548, 86)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "nvoFlowSetpoint"
        '
        'veFlowSetpointMinSendTime
        '
        Me.veFlowSetpointMinSendTime.AllowComboEditing = False
        Me.veFlowSetpointMinSendTime.EditorLeft = 110
        Me.veFlowSetpointMinSendTime.EditorSize = New System.Drawing.Size(70, 20)
        Me.veFlowSetpointMinSendTime.FieldName = "Min send time:"
        Me.veFlowSetpointMinSendTime.Location = New System.Drawing.Point(11, 19)
        Me.veFlowSetpointMinSendTime.MinimumValue = 0.0R
        Me.veFlowSetpointMinSendTime.Name = "veFlowSetpointMinSendTime"
        Me.veFlowSetpointMinSendTime.ObjectQuery = "FlowSetpointMinSendTime"
        Me.veFlowSetpointMinSendTime.Size = New System.Drawing.Size(302, 22)
        Me.veFlowSetpointMinSendTime.TabIndex = 0
        '
        'veFlowSetpointMaxSendTime
        '
        Me.veFlowSetpointMaxSendTime.AllowComboEditing = False
        Me.veFlowSetpointMaxSendTime.EditorLeft = 110
        Me.veFlowSetpointMaxSendTime.EditorSize = New System.Drawing.Size(70, 20)
        Me.veFlowSetpointMaxSendTime.FieldName = "Max send time:"
        Me.veFlowSetpointMaxSendTime.Location = New System.Drawing.Point(11, 47)
        Me.veFlowSetpointMaxSendTime.MinimumValue = 0.0R
        Me.veFlowSetpointMaxSendTime.Name = "veFlowSetpointMaxSendTime"
        Me.veFlowSetpointMaxSendTime.ObjectQuery = "FlowSetpointMaxSendTime"
        Me.veFlowSetpointMaxSendTime.Size = New System.Drawing.Size(302, 22)
        Me.veFlowSetpointMaxSendTime.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.veAirFlowMinSendTime)
        Me.GroupBox2.Controls.Add(Me.veAirFlowMaxSendTime)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 118)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(8)
        Me.GroupBox2.Size = New System.Drawing.Size(548, 86)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "nvoAirFlow"
        '
        'veAirFlowMinSendTime
        '
        Me.veAirFlowMinSendTime.AllowComboEditing = False
        Me.veAirFlowMinSendTime.EditorLeft = 110
        Me.veAirFlowMinSendTime.EditorSize = New System.Drawing.Size(70, 20)
        Me.veAirFlowMinSendTime.FieldName = "Min send time:"
        Me.veAirFlowMinSendTime.Location = New System.Drawing.Point(11, 19)
        Me.veAirFlowMinSendTime.MinimumValue = 0.0R
        Me.veAirFlowMinSendTime.Name = "veAirFlowMinSendTime"
        Me.veAirFlowMinSendTime.ObjectQuery = "AirFlowMinSendTime"
        Me.veAirFlowMinSendTime.Size = New System.Drawing.Size(302, 22)
        Me.veAirFlowMinSendTime.TabIndex = 0
        '
        'veAirFlowMaxSendTime
        '
        Me.veAirFlowMaxSendTime.AllowComboEditing = False
        Me.veAirFlowMaxSendTime.EditorLeft = 110
        Me.veAirFlowMaxSendTime.EditorSize = New System.Drawing.Size(70, 20)
        Me.veAirFlowMaxSendTime.FieldName = "Max send time:"
        Me.veAirFlowMaxSendTime.Location = New System.Drawing.Point(11, 47)
        Me.veAirFlowMaxSendTime.MinimumValue = 0.0R
        Me.veAirFlowMaxSendTime.Name = "veAirFlowMaxSendTime"
        Me.veAirFlowMaxSendTime.ObjectQuery = "AirFlowMaxSendTime"
        Me.veAirFlowMaxSendTime.Size = New System.Drawing.Size(302, 22)
        Me.veAirFlowMaxSendTime.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.veDiffPressureMinSendTime)
        Me.GroupBox1.Controls.Add(Me.veDiffPressureMaxSendTime)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 16)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(8)
        Me.GroupBox1.Size = New System.Drawing.Size(548, 86)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "nvoDiffPressure"
        '
        'veDiffPressureMinSendTime
        '
        Me.veDiffPressureMinSendTime.AllowComboEditing = False
        Me.veDiffPressureMinSendTime.EditorLeft = 110
        Me.veDiffPressureMinSendTime.EditorSize = New System.Drawing.Size(70, 20)
        Me.veDiffPressureMinSendTime.FieldName = "Min send time:"
        Me.veDiffPressureMinSendTime.Location = New System.Drawing.Point(11, 19)
        Me.veDiffPressureMinSendTime.MinimumValue = 0.0R
        Me.veDiffPressureMinSendTime.Name = "veDiffPressureMinSendTime"
        Me.veDiffPressureMinSendTime.ObjectQuery = "DifferentialPressureMinSendTime"
        Me.veDiffPressureMinSendTime.Size = New System.Drawing.Size(302, 22)
        Me.veDiffPressureMinSendTime.TabIndex = 0
        '
        'veDiffPressureMaxSendTime
        '
        Me.veDiffPressureMaxSendTime.AllowComboEditing = False
        Me.veDiffPressureMaxSendTime.EditorLeft = 110
        Me.veDiffPressureMaxSendTime.EditorSize = New System.Drawing.Size(70, 20)
        Me.veDiffPressureMaxSendTime.FieldName = "Max send time:"
        Me.veDiffPressureMaxSendTime.Location = New System.Drawing.Point(11, 47)
        Me.veDiffPressureMaxSendTime.MinimumValue = 0.0R
        Me.veDiffPressureMaxSendTime.Name = "veDiffPressureMaxSendTime"
        Me.veDiffPressureMaxSendTime.ObjectQuery = "DifferentialPressureMaxSendTime"
        Me.veDiffPressureMaxSendTime.Size = New System.Drawing.Size(302, 22)
        Me.veDiffPressureMaxSendTime.TabIndex = 1
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(719, 224)
        '
        'objPanel
        '
        Me.objPanel.Controls.Add(Me.tabResourcesViewer)
        Me.objPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.objPanel.Location = New System.Drawing.Point(8, 8)
        Me.objPanel.Name = "objPanel"
        Me.objPanel.Size = New System.Drawing.Size(570, 567)
        Me.objPanel.TabIndex = 0
        '
        'tabResourcesViewer
        '
        Me.tabResourcesViewer.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.tabResourcesViewer.Controls.Add(Me.UltraTabPageControl2)
        Me.tabResourcesViewer.Controls.Add(Me.UltraTabPageControl3)
        Me.tabResourcesViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabResourcesViewer.Location = New System.Drawing.Point(0, 0)
        Me.tabResourcesViewer.Name = "tabResourcesViewer"
        Me.tabResourcesViewer.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.tabResourcesViewer.Size = New System.Drawing.Size(570, 567)
        Me.tabResourcesViewer.TabIndex = 0
        UltraTab4.TabPage = Me.UltraTabPageControl2
        UltraTab4.Text = "Flow sensor"
        UltraTab5.TabPage = Me.UltraTabPageControl3
        UltraTab5.Text = "Network variables"
        Me.tabResourcesViewer.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab4, UltraTab5})
        Me.tabResourcesViewer.TabStop = False
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(566, 541)
        '
        'ValueEditor1
        '
        Me.ValueEditor1.AllowComboEditing = False
        Me.ValueEditor1.EditorLeft = 110
        Me.ValueEditor1.EditorSize = New System.Drawing.Size(172, 20)
        Me.ValueEditor1.FieldName = "Min send time:"
        Me.ValueEditor1.Location = New System.Drawing.Point(0, 0)
        Me.ValueEditor1.MinimumValue = 0.0R
        Me.ValueEditor1.Name = "ValueEditor1"
        Me.ValueEditor1.ObjectQuery = "MinSendTime"
        Me.ValueEditor1.Size = New System.Drawing.Size(496, 22)
        Me.ValueEditor1.TabIndex = 0
        '
        'ValueEditor2
        '
        Me.ValueEditor2.AllowComboEditing = False
        Me.ValueEditor2.EditorLeft = 110
        Me.ValueEditor2.EditorSize = New System.Drawing.Size(172, 20)
        Me.ValueEditor2.FieldName = "Max send time:"
        Me.ValueEditor2.Location = New System.Drawing.Point(11, 47)
        Me.ValueEditor2.MinimumValue = 0.0R
        Me.ValueEditor2.Name = "ValueEditor2"
        Me.ValueEditor2.ObjectQuery = "MaxSendTime"
        Me.ValueEditor2.Size = New System.Drawing.Size(496, 22)
        Me.ValueEditor2.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(492, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(411, 10)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btApply
        '
        Me.btApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btApply.Location = New System.Drawing.Point(330, 10)
        Me.btApply.Name = "btApply"
        Me.btApply.Size = New System.Drawing.Size(75, 23)
        Me.btApply.TabIndex = 0
        Me.btApply.Text = "Apply"
        Me.btApply.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btApply)
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(8, 575)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(570, 45)
        Me.Panel2.TabIndex = 0
        '
        'ilCalibrationDone
        '
        Me.ilCalibrationDone.ImageStream = CType(resources.GetObject("ilCalibrationDone.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilCalibrationDone.TransparentColor = System.Drawing.Color.Transparent
        Me.ilCalibrationDone.Images.SetKeyName(0, "ball 4 red.ico")
        Me.ilCalibrationDone.Images.SetKeyName(1, "ball 4 green.ico")
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'VavFlowSensorConfiguration
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(586, 628)
        Me.Controls.Add(Me.objPanel)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "697")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "VavFlowSensorConfiguration"
        Me.Padding = New System.Windows.Forms.Padding(8)
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Flow Sensor Configuration"
        Me.UltraTabPageControl5.ResumeLayout(False)
        CType(Me.veDuctArea, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vePitotFactor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl6.ResumeLayout(False)
        CType(Me.veHiPointCalibration, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl2.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.veUseFilter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veAirFlow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFlowSetpoint, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFlowCommand, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veDifferentialPressure, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        CType(Me.veDamperPositionCommand, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veDamperPosition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbZeroCalibration.ResumeLayout(False)
        Me.gbZeroCalibration.PerformLayout()
        CType(Me.pbZeroCalibration, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbConfiguration.ResumeLayout(False)
        CType(Me.bfeVVTMode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        CType(Me.utcBalancingInterface, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utcBalancingInterface.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.pbVavCalibration, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veKfactor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veNominalFlow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veBalancingMode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl3.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.veFlowSetpointMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFlowSetpointMaxSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.veAirFlowMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veAirFlowMaxSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.veDiffPressureMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veDiffPressureMaxSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.objPanel.ResumeLayout(False)
        CType(Me.tabResourcesViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabResourcesViewer.ResumeLayout(False)
        CType(Me.ValueEditor1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ValueEditor2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents objPanel As Braretix.Network.Win.ObjectPanel
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ValueEditor1 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents ValueEditor2 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents tabResourcesViewer As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents btGotoFlow As System.Windows.Forms.Button
    Friend WithEvents veUseFilter As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents veAirFlow As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFlowSetpoint As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFlowCommand As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veDifferentialPressure As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents btGotoPosition As System.Windows.Forms.Button
    Friend WithEvents veDamperPositionCommand As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veDamperPosition As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents gbZeroCalibration As System.Windows.Forms.GroupBox
    Friend WithEvents btnZeroPression As System.Windows.Forms.Button
    Friend WithEvents gbConfiguration As System.Windows.Forms.GroupBox
    Friend WithEvents FlowLayoutPanel1 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents utcBalancingInterface As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents utpKfactor As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl5 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents btCalculateDuctArea As System.Windows.Forms.Button
    Friend WithEvents veDuctArea As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents vePitotFactor As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents UltraTabPageControl6 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents btHipointCalibration As System.Windows.Forms.Button
    Friend WithEvents veHiPointCalibration As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veBalancingMode As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents UltraTabPageControl3 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents veFlowSetpointMinSendTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFlowSetpointMaxSendTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents veAirFlowMinSendTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veAirFlowMaxSendTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents veDiffPressureMinSendTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veDiffPressureMaxSendTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btApply As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btNormalOperation As System.Windows.Forms.Button
    Friend WithEvents btResetCalibration As System.Windows.Forms.Button
    Friend WithEvents bfeVVTMode As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents ilCalibrationDone As System.Windows.Forms.ImageList
    Friend WithEvents pbZeroCalibration As System.Windows.Forms.PictureBox
    Friend WithEvents lbZeroCalibrationDone As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lbCalibration As System.Windows.Forms.Label
    Friend WithEvents pbVavCalibration As System.Windows.Forms.PictureBox
    Friend WithEvents veKfactor As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veNominalFlow As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
