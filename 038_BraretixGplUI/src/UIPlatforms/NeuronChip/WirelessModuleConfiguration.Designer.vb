Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WirelessModuleConfiguration
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ValueEditorItem1 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem2 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem3 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem4 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem5 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem6 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem7 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem8 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem9 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem10 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem11 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem12 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem13 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem14 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem15 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem16 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem17 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem18 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem19 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem20 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem21 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem22 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem23 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem24 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem25 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem26 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem27 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem28 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem29 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem30 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem31 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem32 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem33 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem34 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem35 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem36 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem37 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem38 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem39 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem40 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem41 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem42 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem43 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem44 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem45 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem46 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem47 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem48 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem49 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem50 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem51 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem52 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem53 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem54 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem55 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem56 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem57 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem58 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem59 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem60 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem61 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem62 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem63 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem64 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem65 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem66 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem67 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem68 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem69 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem70 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem71 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem72 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem73 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem74 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem75 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem76 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem77 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Me.objPanel = New Braretix.Network.Win.ObjectPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.FlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.gbModuleInformation = New System.Windows.Forms.GroupBox()
        Me.veModuleType = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veModuleID = New Braretix.Network.Win.Lon.ValueEditor()
        Me.btnLearn = New System.Windows.Forms.Button()
        Me.veNumberOfButtons = New Braretix.Network.Win.Lon.ValueEditor()
        Me.gbSpaceTemp = New Braretix.Network.Win.ObjectGroupBox()
        Me.FlowLayoutPanel2 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.veSpaceTempOffset = New Braretix.Network.Win.Lon.ValueEditor()
        Me.gbSetpoint = New Braretix.Network.Win.ObjectGroupBox()
        Me.veSetpointMaxRange = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veSetpointMinRange = New Braretix.Network.Win.Lon.ValueEditor()
        Me.gbHumidity = New Braretix.Network.Win.ObjectGroupBox()
        Me.veHumidityOffset = New Braretix.Network.Win.Lon.ValueEditor()
        Me.gbDigitalA = New Braretix.Network.Win.ObjectGroupBox()
        Me.veDigitalOffsetA = New Braretix.Network.Win.Lon.ValueEditor()
        Me.gbDigitalB = New Braretix.Network.Win.ObjectGroupBox()
        Me.veDigitalOffsetB = New Braretix.Network.Win.Lon.ValueEditor()
        Me.gbDigitalC = New Braretix.Network.Win.ObjectGroupBox()
        Me.veDigitalOffsetC = New Braretix.Network.Win.Lon.ValueEditor()
        Me.gbDigitalD = New Braretix.Network.Win.ObjectGroupBox()
        Me.veDigitalOffsetD = New Braretix.Network.Win.Lon.ValueEditor()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.objPanel.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.gbModuleInformation.SuspendLayout()
        CType(Me.veModuleType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veModuleID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veNumberOfButtons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbSpaceTemp.SuspendLayout()
        Me.FlowLayoutPanel2.SuspendLayout()
        CType(Me.veSpaceTempOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbSetpoint.SuspendLayout()
        CType(Me.veSetpointMaxRange, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veSetpointMinRange, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbHumidity.SuspendLayout()
        CType(Me.veHumidityOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbDigitalA.SuspendLayout()
        CType(Me.veDigitalOffsetA, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbDigitalB.SuspendLayout()
        CType(Me.veDigitalOffsetB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbDigitalC.SuspendLayout()
        CType(Me.veDigitalOffsetC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbDigitalD.SuspendLayout()
        CType(Me.veDigitalOffsetD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'objPanel
        '
        Me.objPanel.Controls.Add(Me.Panel2)
        Me.objPanel.Controls.Add(Me.FlowLayoutPanel1)
        Me.objPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.objPanel.Location = New System.Drawing.Point(0, 0)
        Me.objPanel.Name = "objPanel"
        Me.objPanel.Size = New System.Drawing.Size(452, 586)
        Me.objPanel.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 541)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(452, 45)
        Me.Panel2.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(286, 10)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(367, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.gbModuleInformation)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbSpaceTemp)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbSetpoint)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbHumidity)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbDigitalA)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbDigitalB)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbDigitalC)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbDigitalD)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(452, 586)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'gbModuleInformation
        '
        Me.gbModuleInformation.Controls.Add(Me.veModuleType)
        Me.gbModuleInformation.Controls.Add(Me.veModuleID)
        Me.gbModuleInformation.Controls.Add(Me.btnLearn)
        Me.gbModuleInformation.Controls.Add(Me.veNumberOfButtons)
        Me.gbModuleInformation.Location = New System.Drawing.Point(12, 12)
        Me.gbModuleInformation.Margin = New System.Windows.Forms.Padding(12, 12, 3, 3)
        Me.gbModuleInformation.Name = "gbModuleInformation"
        Me.gbModuleInformation.Size = New System.Drawing.Size(430, 101)
        Me.gbModuleInformation.TabIndex = 0
        Me.gbModuleInformation.TabStop = False
        Me.gbModuleInformation.Text = "Module Information"
        '
        'veModuleType
        '
        Me.veModuleType.CustomEnumEnabled = True
        ValueEditorItem1.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem1.DisplayName = "Temp"
        ValueEditorItem1.NumericValue = 2.0R
        ValueEditorItem2.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem2.DisplayName = "Temp Setpoint"
        ValueEditorItem2.NumericValue = 3.0R
        ValueEditorItem3.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem3.DisplayName = "Temp Setpoint Override"
        ValueEditorItem3.NumericValue = 4.0R
        ValueEditorItem4.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem4.DisplayName = "Temp Setpoint SlideSwitch"
        ValueEditorItem4.NumericValue = 5.0R
        ValueEditorItem5.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem5.DisplayName = "Temp Setpoint Override FanSpeed"
        ValueEditorItem5.NumericValue = 6.0R
        ValueEditorItem6.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem6.DisplayName = "Temp Humidity"
        ValueEditorItem6.NumericValue = 7.0R
        ValueEditorItem7.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem7.DisplayName = "Temp Humidity Setpoint"
        ValueEditorItem7.NumericValue = 8.0R
        ValueEditorItem8.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem8.DisplayName = "Temp Humidity Setpoint Override"
        ValueEditorItem8.NumericValue = 9.0R
        ValueEditorItem9.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem9.DisplayName = "Temp Humidity Setpoint SlideSwitch"
        ValueEditorItem9.NumericValue = 10.0R
        ValueEditorItem10.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem10.DisplayName = "OutdoorTemp"
        ValueEditorItem10.NumericValue = 11.0R
        ValueEditorItem11.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem11.DisplayName = "CableTemp"
        ValueEditorItem11.NumericValue = 12.0R
        ValueEditorItem12.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem12.DisplayName = "AirDuctTemp"
        ValueEditorItem12.NumericValue = 13.0R
        ValueEditorItem13.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem13.DisplayName = "ContactTemp"
        ValueEditorItem13.NumericValue = 14.0R
        ValueEditorItem14.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem14.DisplayName = "Digital"
        ValueEditorItem14.NumericValue = 15.0R
        ValueEditorItem15.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem15.DisplayName = "WindowContact"
        ValueEditorItem15.NumericValue = 16.0R
        ValueEditorItem16.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem16.DisplayName = "UniversalSwitch"
        ValueEditorItem16.NumericValue = 17.0R
        ValueEditorItem17.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem17.DisplayName = "MotionDetector360"
        ValueEditorItem17.NumericValue = 18.0R
        ValueEditorItem18.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem18.DisplayName = "OutdoorLightSensor"
        ValueEditorItem18.NumericValue = 19.0R
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem1)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem2)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem3)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem4)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem5)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem6)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem7)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem8)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem9)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem10)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem11)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem12)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem13)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem14)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem15)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem16)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem17)
        Me.veModuleType.CustomEnumItems.Add(ValueEditorItem18)
        Me.veModuleType.EditorLeft = 110
        Me.veModuleType.EditorSize = New System.Drawing.Size(252, 20)
        Me.veModuleType.FieldName = "Module type:"
        Me.veModuleType.Location = New System.Drawing.Point(11, 44)
        Me.veModuleType.Margin = New System.Windows.Forms.Padding(8, 3, 3, 0)
        Me.veModuleType.Name = "veModuleType"
        Me.veModuleType.ObjectQuery = "ModuleType"
        Me.veModuleType.RangeVisible = False
        Me.veModuleType.Size = New System.Drawing.Size(386, 22)
        Me.veModuleType.TabIndex = 2
        Me.veModuleType.UnitsVisible = False
        '
        'veModuleID
        '
        Me.veModuleID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.veModuleID.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        ValueEditorItem19.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem19.MemberName = "PR_NUL"
        ValueEditorItem19.NumericValue = -1.0R
        ValueEditorItem20.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem20.MemberName = "PR_LEVEL_0"
        ValueEditorItem21.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem21.MemberName = "PR_LEVEL_1"
        ValueEditorItem21.NumericValue = 1.0R
        ValueEditorItem22.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem22.MemberName = "PR_LEVEL_2"
        ValueEditorItem22.NumericValue = 2.0R
        ValueEditorItem23.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem23.MemberName = "PR_LEVEL_3"
        ValueEditorItem23.NumericValue = 3.0R
        ValueEditorItem24.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem24.MemberName = "PR_1"
        ValueEditorItem24.NumericValue = 4.0R
        ValueEditorItem25.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem25.MemberName = "PR_2"
        ValueEditorItem25.NumericValue = 5.0R
        ValueEditorItem26.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem26.MemberName = "PR_3"
        ValueEditorItem26.NumericValue = 6.0R
        ValueEditorItem27.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem27.MemberName = "PR_4"
        ValueEditorItem27.NumericValue = 7.0R
        ValueEditorItem28.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem28.MemberName = "PR_6"
        ValueEditorItem28.NumericValue = 8.0R
        ValueEditorItem29.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem29.MemberName = "PR_8"
        ValueEditorItem29.NumericValue = 9.0R
        ValueEditorItem30.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem30.MemberName = "PR_10"
        ValueEditorItem30.NumericValue = 10.0R
        ValueEditorItem31.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem31.MemberName = "PR_16"
        ValueEditorItem31.NumericValue = 11.0R
        Me.veModuleID.CustomEnumItems.Add(ValueEditorItem19)
        Me.veModuleID.CustomEnumItems.Add(ValueEditorItem20)
        Me.veModuleID.CustomEnumItems.Add(ValueEditorItem21)
        Me.veModuleID.CustomEnumItems.Add(ValueEditorItem22)
        Me.veModuleID.CustomEnumItems.Add(ValueEditorItem23)
        Me.veModuleID.CustomEnumItems.Add(ValueEditorItem24)
        Me.veModuleID.CustomEnumItems.Add(ValueEditorItem25)
        Me.veModuleID.CustomEnumItems.Add(ValueEditorItem26)
        Me.veModuleID.CustomEnumItems.Add(ValueEditorItem27)
        Me.veModuleID.CustomEnumItems.Add(ValueEditorItem28)
        Me.veModuleID.CustomEnumItems.Add(ValueEditorItem29)
        Me.veModuleID.CustomEnumItems.Add(ValueEditorItem30)
        Me.veModuleID.CustomEnumItems.Add(ValueEditorItem31)
        Me.veModuleID.EditorLeft = 110
        Me.veModuleID.EditorSize = New System.Drawing.Size(160, 20)
        Me.veModuleID.FieldName = "Module ID:"
        Me.veModuleID.Location = New System.Drawing.Point(11, 19)
        Me.veModuleID.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veModuleID.MaxLength = 8
        Me.veModuleID.Name = "veModuleID"
        Me.veModuleID.ObjectQuery = "ModuleID"
        Me.veModuleID.RangeVisible = False
        Me.veModuleID.Size = New System.Drawing.Size(286, 22)
        Me.veModuleID.TabIndex = 0
        Me.veModuleID.UnitsVisible = False
        '
        'btnLearn
        '
        Me.btnLearn.Location = New System.Drawing.Point(299, 17)
        Me.btnLearn.Name = "btnLearn"
        Me.btnLearn.Size = New System.Drawing.Size(75, 23)
        Me.btnLearn.TabIndex = 1
        Me.btnLearn.Text = "Learn..."
        Me.btnLearn.UseVisualStyleBackColor = True
        '
        'veNumberOfButtons
        '
        Me.veNumberOfButtons.CustomEnumEnabled = True
        ValueEditorItem32.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem32.DisplayName = "1 Button"
        ValueEditorItem32.NumericValue = 1.0R
        ValueEditorItem33.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem33.DisplayName = "2 Buttons"
        ValueEditorItem33.NumericValue = 2.0R
        ValueEditorItem34.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem34.DisplayName = "3 Buttons"
        ValueEditorItem34.NumericValue = 3.0R
        ValueEditorItem35.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem35.DisplayName = "4 Buttons"
        ValueEditorItem35.NumericValue = 4.0R
        Me.veNumberOfButtons.CustomEnumItems.Add(ValueEditorItem32)
        Me.veNumberOfButtons.CustomEnumItems.Add(ValueEditorItem33)
        Me.veNumberOfButtons.CustomEnumItems.Add(ValueEditorItem34)
        Me.veNumberOfButtons.CustomEnumItems.Add(ValueEditorItem35)
        Me.veNumberOfButtons.EditorLeft = 110
        Me.veNumberOfButtons.EditorSize = New System.Drawing.Size(252, 20)
        Me.veNumberOfButtons.FieldName = "Number of buttons:"
        Me.veNumberOfButtons.Location = New System.Drawing.Point(11, 71)
        Me.veNumberOfButtons.Margin = New System.Windows.Forms.Padding(8, 3, 3, 0)
        Me.veNumberOfButtons.Name = "veNumberOfButtons"
        Me.veNumberOfButtons.ObjectQuery = "NumberOfButtons"
        Me.veNumberOfButtons.RangeVisible = False
        Me.veNumberOfButtons.Size = New System.Drawing.Size(386, 22)
        Me.veNumberOfButtons.TabIndex = 3
        Me.veNumberOfButtons.UnitsVisible = False
        Me.veNumberOfButtons.ProgrammerVisible = False
        '
        'gbSpaceTemp
        '
        Me.gbSpaceTemp.Controls.Add(Me.FlowLayoutPanel2)
        Me.gbSpaceTemp.Location = New System.Drawing.Point(12, 119)
        Me.gbSpaceTemp.Margin = New System.Windows.Forms.Padding(12, 3, 3, 3)
        Me.gbSpaceTemp.Name = "gbSpaceTemp"
        Me.gbSpaceTemp.Size = New System.Drawing.Size(430, 50)
        Me.gbSpaceTemp.TabIndex = 1
        Me.gbSpaceTemp.TabStop = False
        Me.gbSpaceTemp.Text = "Space Temperature"
        Me.gbSpaceTemp.ProgrammerVisible = False
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.Controls.Add(Me.veSpaceTempOffset)
        Me.FlowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel2.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(3, 16)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(424, 31)
        Me.FlowLayoutPanel2.TabIndex = 0
        '
        'veSpaceTempOffset
        '
        ValueEditorItem36.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem36.MemberName = "PR_NUL"
        ValueEditorItem36.NumericValue = -1.0R
        ValueEditorItem37.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem37.MemberName = "PR_LEVEL_0"
        ValueEditorItem38.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem38.MemberName = "PR_LEVEL_1"
        ValueEditorItem38.NumericValue = 1.0R
        ValueEditorItem39.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem39.MemberName = "PR_LEVEL_2"
        ValueEditorItem39.NumericValue = 2.0R
        ValueEditorItem40.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem40.MemberName = "PR_LEVEL_3"
        ValueEditorItem40.NumericValue = 3.0R
        ValueEditorItem41.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem41.MemberName = "PR_1"
        ValueEditorItem41.NumericValue = 4.0R
        ValueEditorItem42.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem42.MemberName = "PR_2"
        ValueEditorItem42.NumericValue = 5.0R
        ValueEditorItem43.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem43.MemberName = "PR_3"
        ValueEditorItem43.NumericValue = 6.0R
        ValueEditorItem44.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem44.MemberName = "PR_4"
        ValueEditorItem44.NumericValue = 7.0R
        ValueEditorItem45.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem45.MemberName = "PR_6"
        ValueEditorItem45.NumericValue = 8.0R
        ValueEditorItem46.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem46.MemberName = "PR_8"
        ValueEditorItem46.NumericValue = 9.0R
        ValueEditorItem47.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem47.MemberName = "PR_10"
        ValueEditorItem47.NumericValue = 10.0R
        ValueEditorItem48.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem48.MemberName = "PR_16"
        ValueEditorItem48.NumericValue = 11.0R
        Me.veSpaceTempOffset.CustomEnumItems.Add(ValueEditorItem36)
        Me.veSpaceTempOffset.CustomEnumItems.Add(ValueEditorItem37)
        Me.veSpaceTempOffset.CustomEnumItems.Add(ValueEditorItem38)
        Me.veSpaceTempOffset.CustomEnumItems.Add(ValueEditorItem39)
        Me.veSpaceTempOffset.CustomEnumItems.Add(ValueEditorItem40)
        Me.veSpaceTempOffset.CustomEnumItems.Add(ValueEditorItem41)
        Me.veSpaceTempOffset.CustomEnumItems.Add(ValueEditorItem42)
        Me.veSpaceTempOffset.CustomEnumItems.Add(ValueEditorItem43)
        Me.veSpaceTempOffset.CustomEnumItems.Add(ValueEditorItem44)
        Me.veSpaceTempOffset.CustomEnumItems.Add(ValueEditorItem45)
        Me.veSpaceTempOffset.CustomEnumItems.Add(ValueEditorItem46)
        Me.veSpaceTempOffset.CustomEnumItems.Add(ValueEditorItem47)
        Me.veSpaceTempOffset.CustomEnumItems.Add(ValueEditorItem48)
        Me.veSpaceTempOffset.EditorLeft = 110
        Me.veSpaceTempOffset.EditorSize = New System.Drawing.Size(172, 20)
        Me.veSpaceTempOffset.FieldName = "Offset:"
        Me.veSpaceTempOffset.Location = New System.Drawing.Point(8, 3)
        Me.veSpaceTempOffset.Margin = New System.Windows.Forms.Padding(8, 3, 3, 0)
        Me.veSpaceTempOffset.Name = "veSpaceTempOffset"
        Me.veSpaceTempOffset.Size = New System.Drawing.Size(413, 22)
        Me.veSpaceTempOffset.TabIndex = 2
        '
        'gbSetpoint
        '
        Me.gbSetpoint.Controls.Add(Me.veSetpointMaxRange)
        Me.gbSetpoint.Controls.Add(Me.veSetpointMinRange)
        Me.gbSetpoint.Location = New System.Drawing.Point(12, 175)
        Me.gbSetpoint.Margin = New System.Windows.Forms.Padding(12, 3, 3, 3)
        Me.gbSetpoint.Name = "gbSetpoint"
        Me.gbSetpoint.Size = New System.Drawing.Size(430, 75)
        Me.gbSetpoint.TabIndex = 2
        Me.gbSetpoint.TabStop = False
        Me.gbSetpoint.Text = "Setpoint"
        Me.gbSetpoint.ProgrammerVisible = False
        '
        'veSetpointMaxRange
        '
        Me.veSetpointMaxRange.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.veSetpointMaxRange.EditorLeft = 110
        Me.veSetpointMaxRange.EditorSize = New System.Drawing.Size(172, 20)
        Me.veSetpointMaxRange.FieldName = "Max range:"
        Me.veSetpointMaxRange.Location = New System.Drawing.Point(11, 44)
        Me.veSetpointMaxRange.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veSetpointMaxRange.MaximumValue = 10.0R
        Me.veSetpointMaxRange.MinimumValue = 0.0R
        Me.veSetpointMaxRange.Name = "veSetpointMaxRange"
        Me.veSetpointMaxRange.Size = New System.Drawing.Size(413, 22)
        Me.veSetpointMaxRange.TabIndex = 2
        '
        'veSetpointMinRange
        '
        Me.veSetpointMinRange.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.veSetpointMinRange.EditorLeft = 110
        Me.veSetpointMinRange.EditorSize = New System.Drawing.Size(172, 20)
        Me.veSetpointMinRange.FieldName = "Min range:"
        Me.veSetpointMinRange.Location = New System.Drawing.Point(11, 19)
        Me.veSetpointMinRange.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veSetpointMinRange.MaximumValue = 0.0R
        Me.veSetpointMinRange.MinimumValue = -10.0R
        Me.veSetpointMinRange.Name = "veSetpointMinRange"
        Me.veSetpointMinRange.Size = New System.Drawing.Size(413, 22)
        Me.veSetpointMinRange.TabIndex = 1
        '
        'gbHumidity
        '
        Me.gbHumidity.Controls.Add(Me.veHumidityOffset)
        Me.gbHumidity.Location = New System.Drawing.Point(12, 256)
        Me.gbHumidity.Margin = New System.Windows.Forms.Padding(12, 3, 3, 3)
        Me.gbHumidity.Name = "gbHumidity"
        Me.gbHumidity.Size = New System.Drawing.Size(430, 50)
        Me.gbHumidity.TabIndex = 3
        Me.gbHumidity.TabStop = False
        Me.gbHumidity.Text = "Humidity"
        Me.gbHumidity.ProgrammerVisible = False
        '
        'veHumidityOffset
        '
        Me.veHumidityOffset.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ValueEditorItem49.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem49.MemberName = "PR_NUL"
        ValueEditorItem49.NumericValue = -1.0R
        ValueEditorItem50.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem50.MemberName = "PR_LEVEL_0"
        ValueEditorItem51.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem51.MemberName = "PR_LEVEL_1"
        ValueEditorItem51.NumericValue = 1.0R
        ValueEditorItem52.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem52.MemberName = "PR_LEVEL_2"
        ValueEditorItem52.NumericValue = 2.0R
        ValueEditorItem53.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem53.MemberName = "PR_LEVEL_3"
        ValueEditorItem53.NumericValue = 3.0R
        ValueEditorItem54.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem54.MemberName = "PR_1"
        ValueEditorItem54.NumericValue = 4.0R
        ValueEditorItem55.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem55.MemberName = "PR_2"
        ValueEditorItem55.NumericValue = 5.0R
        ValueEditorItem56.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem56.MemberName = "PR_3"
        ValueEditorItem56.NumericValue = 6.0R
        ValueEditorItem57.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem57.MemberName = "PR_4"
        ValueEditorItem57.NumericValue = 7.0R
        ValueEditorItem58.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem58.MemberName = "PR_6"
        ValueEditorItem58.NumericValue = 8.0R
        ValueEditorItem59.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem59.MemberName = "PR_8"
        ValueEditorItem59.NumericValue = 9.0R
        ValueEditorItem60.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem60.MemberName = "PR_10"
        ValueEditorItem60.NumericValue = 10.0R
        ValueEditorItem61.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem61.MemberName = "PR_16"
        ValueEditorItem61.NumericValue = 11.0R
        Me.veHumidityOffset.CustomEnumItems.Add(ValueEditorItem49)
        Me.veHumidityOffset.CustomEnumItems.Add(ValueEditorItem50)
        Me.veHumidityOffset.CustomEnumItems.Add(ValueEditorItem51)
        Me.veHumidityOffset.CustomEnumItems.Add(ValueEditorItem52)
        Me.veHumidityOffset.CustomEnumItems.Add(ValueEditorItem53)
        Me.veHumidityOffset.CustomEnumItems.Add(ValueEditorItem54)
        Me.veHumidityOffset.CustomEnumItems.Add(ValueEditorItem55)
        Me.veHumidityOffset.CustomEnumItems.Add(ValueEditorItem56)
        Me.veHumidityOffset.CustomEnumItems.Add(ValueEditorItem57)
        Me.veHumidityOffset.CustomEnumItems.Add(ValueEditorItem58)
        Me.veHumidityOffset.CustomEnumItems.Add(ValueEditorItem59)
        Me.veHumidityOffset.CustomEnumItems.Add(ValueEditorItem60)
        Me.veHumidityOffset.CustomEnumItems.Add(ValueEditorItem61)
        Me.veHumidityOffset.CustomUnits = "%"
        Me.veHumidityOffset.EditorLeft = 110
        Me.veHumidityOffset.EditorSize = New System.Drawing.Size(172, 20)
        Me.veHumidityOffset.FieldName = "Offset:"
        Me.veHumidityOffset.Location = New System.Drawing.Point(11, 19)
        Me.veHumidityOffset.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veHumidityOffset.Name = "veHumidityOffset"
        Me.veHumidityOffset.Size = New System.Drawing.Size(413, 22)
        Me.veHumidityOffset.TabIndex = 0
        '
        'gbDigitalA
        '
        Me.gbDigitalA.Controls.Add(Me.veDigitalOffsetA)
        Me.gbDigitalA.Location = New System.Drawing.Point(12, 312)
        Me.gbDigitalA.Margin = New System.Windows.Forms.Padding(12, 3, 3, 3)
        Me.gbDigitalA.Name = "gbDigitalA"
        Me.gbDigitalA.Size = New System.Drawing.Size(430, 50)
        Me.gbDigitalA.TabIndex = 4
        Me.gbDigitalA.TabStop = False
        Me.gbDigitalA.Text = "Digital"
        Me.gbDigitalA.ProgrammerVisible = False
        '
        'veDigitalOffsetA
        '
        Me.veDigitalOffsetA.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.veDigitalOffsetA.CustomEnumEnabled = True
        ValueEditorItem62.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem62.DisplayName = "A"
        ValueEditorItem63.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem63.DisplayName = "B"
        ValueEditorItem63.NumericValue = 1.0R
        ValueEditorItem64.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem64.DisplayName = "C"
        ValueEditorItem64.NumericValue = 2.0R
        ValueEditorItem65.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem65.DisplayName = "D"
        ValueEditorItem65.NumericValue = 3.0R
        Me.veDigitalOffsetA.CustomEnumItems.Add(ValueEditorItem62)
        Me.veDigitalOffsetA.CustomEnumItems.Add(ValueEditorItem63)
        Me.veDigitalOffsetA.CustomEnumItems.Add(ValueEditorItem64)
        Me.veDigitalOffsetA.CustomEnumItems.Add(ValueEditorItem65)
        Me.veDigitalOffsetA.EditorLeft = 110
        Me.veDigitalOffsetA.EditorSize = New System.Drawing.Size(172, 20)
        Me.veDigitalOffsetA.FieldName = "Offset:"
        Me.veDigitalOffsetA.Location = New System.Drawing.Point(11, 19)
        Me.veDigitalOffsetA.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veDigitalOffsetA.Name = "veDigitalOffsetA"
        Me.veDigitalOffsetA.RangeVisible = False
        Me.veDigitalOffsetA.Size = New System.Drawing.Size(413, 22)
        Me.veDigitalOffsetA.TabIndex = 0
        Me.veDigitalOffsetA.UnitsVisible = False
        '
        'gbDigitalB
        '
        Me.gbDigitalB.Controls.Add(Me.veDigitalOffsetB)
        Me.gbDigitalB.Location = New System.Drawing.Point(12, 368)
        Me.gbDigitalB.Margin = New System.Windows.Forms.Padding(12, 3, 3, 3)
        Me.gbDigitalB.Name = "gbDigitalB"
        Me.gbDigitalB.Size = New System.Drawing.Size(430, 50)
        Me.gbDigitalB.TabIndex = 5
        Me.gbDigitalB.TabStop = False
        Me.gbDigitalB.Text = "Digital"
        Me.gbDigitalB.ProgrammerVisible = False
        '
        'veDigitalOffsetB
        '
        Me.veDigitalOffsetB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.veDigitalOffsetB.CustomEnumEnabled = True
        ValueEditorItem66.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem66.DisplayName = "A"
        ValueEditorItem67.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem67.DisplayName = "B"
        ValueEditorItem67.NumericValue = 1.0R
        ValueEditorItem68.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem68.DisplayName = "C"
        ValueEditorItem68.NumericValue = 2.0R
        ValueEditorItem69.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem69.DisplayName = "D"
        ValueEditorItem69.NumericValue = 3.0R
        Me.veDigitalOffsetB.CustomEnumItems.Add(ValueEditorItem66)
        Me.veDigitalOffsetB.CustomEnumItems.Add(ValueEditorItem67)
        Me.veDigitalOffsetB.CustomEnumItems.Add(ValueEditorItem68)
        Me.veDigitalOffsetB.CustomEnumItems.Add(ValueEditorItem69)
        Me.veDigitalOffsetB.EditorLeft = 110
        Me.veDigitalOffsetB.EditorSize = New System.Drawing.Size(172, 20)
        Me.veDigitalOffsetB.FieldName = "Offset:"
        Me.veDigitalOffsetB.Location = New System.Drawing.Point(11, 19)
        Me.veDigitalOffsetB.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veDigitalOffsetB.Name = "veDigitalOffsetB"
        Me.veDigitalOffsetB.RangeVisible = False
        Me.veDigitalOffsetB.Size = New System.Drawing.Size(413, 22)
        Me.veDigitalOffsetB.TabIndex = 0
        Me.veDigitalOffsetB.UnitsVisible = False
        '
        'gbDigitalC
        '
        Me.gbDigitalC.Controls.Add(Me.veDigitalOffsetC)
        Me.gbDigitalC.Location = New System.Drawing.Point(12, 424)
        Me.gbDigitalC.Margin = New System.Windows.Forms.Padding(12, 3, 3, 3)
        Me.gbDigitalC.Name = "gbDigitalC"
        Me.gbDigitalC.Size = New System.Drawing.Size(430, 50)
        Me.gbDigitalC.TabIndex = 6
        Me.gbDigitalC.TabStop = False
        Me.gbDigitalC.Text = "Digital"
        Me.gbDigitalC.ProgrammerVisible = False
        '
        'veDigitalOffsetC
        '
        Me.veDigitalOffsetC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.veDigitalOffsetC.CustomEnumEnabled = True
        ValueEditorItem70.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem70.DisplayName = "A"
        ValueEditorItem71.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem71.DisplayName = "B"
        ValueEditorItem71.NumericValue = 1.0R
        ValueEditorItem72.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem72.DisplayName = "C"
        ValueEditorItem72.NumericValue = 2.0R
        ValueEditorItem73.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem73.DisplayName = "D"
        ValueEditorItem73.NumericValue = 3.0R
        Me.veDigitalOffsetC.CustomEnumItems.Add(ValueEditorItem70)
        Me.veDigitalOffsetC.CustomEnumItems.Add(ValueEditorItem71)
        Me.veDigitalOffsetC.CustomEnumItems.Add(ValueEditorItem72)
        Me.veDigitalOffsetC.CustomEnumItems.Add(ValueEditorItem73)
        Me.veDigitalOffsetC.EditorLeft = 110
        Me.veDigitalOffsetC.EditorSize = New System.Drawing.Size(172, 20)
        Me.veDigitalOffsetC.FieldName = "Offset:"
        Me.veDigitalOffsetC.Location = New System.Drawing.Point(11, 19)
        Me.veDigitalOffsetC.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veDigitalOffsetC.Name = "veDigitalOffsetC"
        Me.veDigitalOffsetC.RangeVisible = False
        Me.veDigitalOffsetC.Size = New System.Drawing.Size(413, 22)
        Me.veDigitalOffsetC.TabIndex = 0
        Me.veDigitalOffsetC.UnitsVisible = False
        '
        'gbDigitalD
        '
        Me.gbDigitalD.Controls.Add(Me.veDigitalOffsetD)
        Me.gbDigitalD.Location = New System.Drawing.Point(12, 480)
        Me.gbDigitalD.Margin = New System.Windows.Forms.Padding(12, 3, 3, 3)
        Me.gbDigitalD.Name = "gbDigitalD"
        Me.gbDigitalD.Size = New System.Drawing.Size(430, 50)
        Me.gbDigitalD.TabIndex = 7
        Me.gbDigitalD.TabStop = False
        Me.gbDigitalD.Text = "Digital"
        Me.gbDigitalD.ProgrammerVisible = False
        '
        'veDigitalOffsetD
        '
        Me.veDigitalOffsetD.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.veDigitalOffsetD.CustomEnumEnabled = True
        ValueEditorItem74.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem74.DisplayName = "A"
        ValueEditorItem75.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem75.DisplayName = "B"
        ValueEditorItem75.NumericValue = 1.0R
        ValueEditorItem76.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem76.DisplayName = "C"
        ValueEditorItem76.NumericValue = 2.0R
        ValueEditorItem77.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Enum
        ValueEditorItem77.DisplayName = "D"
        ValueEditorItem77.NumericValue = 3.0R
        Me.veDigitalOffsetD.CustomEnumItems.Add(ValueEditorItem74)
        Me.veDigitalOffsetD.CustomEnumItems.Add(ValueEditorItem75)
        Me.veDigitalOffsetD.CustomEnumItems.Add(ValueEditorItem76)
        Me.veDigitalOffsetD.CustomEnumItems.Add(ValueEditorItem77)
        Me.veDigitalOffsetD.EditorLeft = 110
        Me.veDigitalOffsetD.EditorSize = New System.Drawing.Size(172, 20)
        Me.veDigitalOffsetD.FieldName = "Offset:"
        Me.veDigitalOffsetD.Location = New System.Drawing.Point(11, 19)
        Me.veDigitalOffsetD.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veDigitalOffsetD.Name = "veDigitalOffsetD"
        Me.veDigitalOffsetD.RangeVisible = False
        Me.veDigitalOffsetD.Size = New System.Drawing.Size(413, 22)
        Me.veDigitalOffsetD.TabIndex = 0
        Me.veDigitalOffsetD.UnitsVisible = False
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'WirelessModuleConfiguration
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(452, 586)
        Me.Controls.Add(Me.objPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "139")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WirelessModuleConfiguration"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Wireless Module Configuration"
        Me.objPanel.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.gbModuleInformation.ResumeLayout(False)
        CType(Me.veModuleType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veModuleID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veNumberOfButtons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbSpaceTemp.ResumeLayout(False)
        Me.FlowLayoutPanel2.ResumeLayout(False)
        CType(Me.veSpaceTempOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbSetpoint.ResumeLayout(False)
        CType(Me.veSetpointMaxRange, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veSetpointMinRange, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbHumidity.ResumeLayout(False)
        CType(Me.veHumidityOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbDigitalA.ResumeLayout(False)
        CType(Me.veDigitalOffsetA, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbDigitalB.ResumeLayout(False)
        CType(Me.veDigitalOffsetB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbDigitalC.ResumeLayout(False)
        CType(Me.veDigitalOffsetC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbDigitalD.ResumeLayout(False)
        CType(Me.veDigitalOffsetD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents objPanel As Braretix.Network.Win.ObjectPanel
    Friend WithEvents gbSetpoint As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents veSetpointMinRange As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veSetpointMaxRange As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents gbSpaceTemp As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents veSpaceTempOffset As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents gbHumidity As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents veHumidityOffset As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents gbDigitalA As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents veDigitalOffsetA As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents FlowLayoutPanel1 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents FlowLayoutPanel2 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents gbModuleInformation As System.Windows.Forms.GroupBox
    Friend WithEvents gbDigitalB As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents veDigitalOffsetB As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents gbDigitalC As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents veDigitalOffsetC As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents gbDigitalD As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents veDigitalOffsetD As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnLearn As System.Windows.Forms.Button
    Friend WithEvents veNumberOfButtons As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veModuleID As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veModuleType As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
