Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FloatingHardwareOutputConfiguration
    Inherits BacnetResourceConfiguration

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tabFloatingOutput = New System.Windows.Forms.TabControl()
        Me.tabConfiguration = New System.Windows.Forms.TabPage()
        Me.flpFloatingConfiguration = New System.Windows.Forms.FlowLayoutPanel()
        Me.epeOutputSource = New Braretix.Network.Win.EnumPropertyEditor()
        Me.ogbCloseOutput = New Braretix.Network.Win.ObjectGroupBox()
        Me.ObjectFlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.epeCloseOutputNumber = New Braretix.Network.Win.EnumPropertyEditor()
        Me.npeCloseOutputHoaOffThreshold = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeCloseOutputHoaOnThreshold = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbOpenOutput = New Braretix.Network.Win.ObjectGroupBox()
        Me.ObjectFlowLayoutPanel2 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.epeOpenOutputNumber = New Braretix.Network.Win.EnumPropertyEditor()
        Me.npeOpenOutputHoaOffThreshold = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeOpenOutputHoaOnThreshold = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peMinPulseOn = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peMinPulseOff = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peResyncDeadBand = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peDriveTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peDirection = New Braretix.Network.Win.EnumPropertyEditor()
        Me.tabBacnetProps = New System.Windows.Forms.TabPage()
        Me.gbOpenBacnetProps = New Braretix.Network.Win.ObjectGroupBox()
        Me.NumericPropertyEditor2 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor3 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.TextPropertyEditor1 = New Braretix.Network.Win.TextPropertyEditor()
        Me.gbCloseBacnetProps = New Braretix.Network.Win.ObjectGroupBox()
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peObjectName = New Braretix.Network.Win.TextPropertyEditor()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.Panel1.SuspendLayout()
        Me.tabFloatingOutput.SuspendLayout()
        Me.tabConfiguration.SuspendLayout()
        Me.flpFloatingConfiguration.SuspendLayout()
        Me.ogbCloseOutput.SuspendLayout()
        Me.ObjectFlowLayoutPanel1.SuspendLayout()
        CType(Me.npeCloseOutputHoaOffThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeCloseOutputHoaOnThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbOpenOutput.SuspendLayout()
        Me.ObjectFlowLayoutPanel2.SuspendLayout()
        CType(Me.npeOpenOutputHoaOffThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeOpenOutputHoaOnThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peMinPulseOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peMinPulseOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peResyncDeadBand, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peDriveTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabBacnetProps.SuspendLayout()
        Me.gbOpenBacnetProps.SuspendLayout()
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCloseBacnetProps.SuspendLayout()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 479)
        Me.Panel1.Size = New System.Drawing.Size(432, 38)
        Me.Panel1.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(306, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(225, 3)
        '
        'tabFloatingOutput
        '
        Me.tabFloatingOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabFloatingOutput.Controls.Add(Me.tabConfiguration)
        Me.tabFloatingOutput.Controls.Add(Me.tabBacnetProps)
        Me.tabFloatingOutput.Location = New System.Drawing.Point(13, 13)
        Me.tabFloatingOutput.Name = "tabFloatingOutput"
        Me.tabFloatingOutput.SelectedIndex = 0
        Me.tabFloatingOutput.Size = New System.Drawing.Size(407, 457)
        Me.tabFloatingOutput.TabIndex = 0
        '
        'tabConfiguration
        '
        Me.tabConfiguration.Controls.Add(Me.flpFloatingConfiguration)
        Me.tabConfiguration.Location = New System.Drawing.Point(4, 22)
        Me.tabConfiguration.Name = "tabConfiguration"
        Me.tabConfiguration.Padding = New System.Windows.Forms.Padding(3)
        Me.tabConfiguration.Size = New System.Drawing.Size(399, 431)
        Me.tabConfiguration.TabIndex = 0
        Me.tabConfiguration.Text = "Configuration"
        Me.tabConfiguration.UseVisualStyleBackColor = True
        '
        'flpFloatingConfiguration
        '
        Me.flpFloatingConfiguration.Controls.Add(Me.epeOutputSource)
        Me.flpFloatingConfiguration.Controls.Add(Me.ogbCloseOutput)
        Me.flpFloatingConfiguration.Controls.Add(Me.ogbOpenOutput)
        Me.flpFloatingConfiguration.Controls.Add(Me.peMinPulseOn)
        Me.flpFloatingConfiguration.Controls.Add(Me.peMinPulseOff)
        Me.flpFloatingConfiguration.Controls.Add(Me.peResyncDeadBand)
        Me.flpFloatingConfiguration.Controls.Add(Me.peDriveTime)
        Me.flpFloatingConfiguration.Controls.Add(Me.peDirection)
        Me.flpFloatingConfiguration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpFloatingConfiguration.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpFloatingConfiguration.Location = New System.Drawing.Point(3, 3)
        Me.flpFloatingConfiguration.Name = "flpFloatingConfiguration"
        Me.flpFloatingConfiguration.Padding = New System.Windows.Forms.Padding(1, 5, 0, 0)
        Me.flpFloatingConfiguration.Size = New System.Drawing.Size(393, 425)
        Me.flpFloatingConfiguration.TabIndex = 0
        '
        'epeOutputSource
        '
        Me.epeOutputSource.Location = New System.Drawing.Point(4, 8)
        Me.epeOutputSource.Margin = New System.Windows.Forms.Padding(3, 3, 3, 2)
        Me.epeOutputSource.Name = "epeOutputSource"
        Me.epeOutputSource.ObjectQuery = "OutputSource"
        Me.epeOutputSource.PropertyName = "Source:"
        Me.epeOutputSource.Size = New System.Drawing.Size(384, 25)
        Me.epeOutputSource.TabIndex = 1
        '
        'ogbCloseOutput
        '
        Me.ogbCloseOutput.Controls.Add(Me.ObjectFlowLayoutPanel1)
        Me.ogbCloseOutput.Location = New System.Drawing.Point(4, 38)
        Me.ogbCloseOutput.Name = "ogbCloseOutput"
        Me.ogbCloseOutput.Size = New System.Drawing.Size(384, 113)
        Me.ogbCloseOutput.TabIndex = 2
        Me.ogbCloseOutput.TabStop = False
        Me.ogbCloseOutput.Text = "Close Output"
        '
        'ObjectFlowLayoutPanel1
        '
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.epeCloseOutputNumber)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.npeCloseOutputHoaOffThreshold)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.npeCloseOutputHoaOnThreshold)
        Me.ObjectFlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectFlowLayoutPanel1.Location = New System.Drawing.Point(3, 16)
        Me.ObjectFlowLayoutPanel1.Name = "ObjectFlowLayoutPanel1"
        Me.ObjectFlowLayoutPanel1.Size = New System.Drawing.Size(378, 94)
        Me.ObjectFlowLayoutPanel1.TabIndex = 10
        '
        'epeCloseOutputNumber
        '
        Me.epeCloseOutputNumber.Location = New System.Drawing.Point(6, 3)
        Me.epeCloseOutputNumber.Margin = New System.Windows.Forms.Padding(6, 3, 3, 2)
        Me.epeCloseOutputNumber.Name = "epeCloseOutputNumber"
        Me.epeCloseOutputNumber.ObjectQuery = "CloseOutput"
        Me.epeCloseOutputNumber.PropertyName = "Output Number:"
        Me.epeCloseOutputNumber.Size = New System.Drawing.Size(348, 25)
        Me.epeCloseOutputNumber.TabIndex = 0
        '
        'npeCloseOutputHoaOffThreshold
        '
        Me.npeCloseOutputHoaOffThreshold.CustomUnits = "V"
        Me.npeCloseOutputHoaOffThreshold.Enabled = False
        Me.npeCloseOutputHoaOffThreshold.Location = New System.Drawing.Point(6, 32)
        Me.npeCloseOutputHoaOffThreshold.Margin = New System.Windows.Forms.Padding(6, 2, 3, 2)
        Me.npeCloseOutputHoaOffThreshold.MaximumValue = CType(12, Double)
        Me.npeCloseOutputHoaOffThreshold.MinimumValue = CType(0, Double)
        Me.npeCloseOutputHoaOffThreshold.Name = "npeCloseOutputHoaOffThreshold"
        Me.npeCloseOutputHoaOffThreshold.ObjectQuery = "TemporaryCloseOutput/Minimum"
        Me.npeCloseOutputHoaOffThreshold.PropertyName = "HOA OFF Threshold:"
        Me.npeCloseOutputHoaOffThreshold.Size = New System.Drawing.Size(359, 25)
        Me.npeCloseOutputHoaOffThreshold.TabIndex = 1
        Me.npeCloseOutputHoaOffThreshold.UnitsChangeable = False
        '
        'npeCloseOutputHoaOnThreshold
        '
        Me.npeCloseOutputHoaOnThreshold.CustomUnits = "V"
        Me.npeCloseOutputHoaOnThreshold.Enabled = False
        Me.npeCloseOutputHoaOnThreshold.Location = New System.Drawing.Point(6, 61)
        Me.npeCloseOutputHoaOnThreshold.Margin = New System.Windows.Forms.Padding(6, 2, 3, 2)
        Me.npeCloseOutputHoaOnThreshold.MaximumValue = CType(12, Double)
        Me.npeCloseOutputHoaOnThreshold.MinimumValue = CType(0, Double)
        Me.npeCloseOutputHoaOnThreshold.Name = "npeCloseOutputHoaOnThreshold"
        Me.npeCloseOutputHoaOnThreshold.ObjectQuery = "TemporaryCloseOutput/Maximum"
        Me.npeCloseOutputHoaOnThreshold.PropertyName = "HOA ON Threshold:"
        Me.npeCloseOutputHoaOnThreshold.Size = New System.Drawing.Size(348, 25)
        Me.npeCloseOutputHoaOnThreshold.TabIndex = 2
        Me.npeCloseOutputHoaOnThreshold.UnitsChangeable = False
        '
        'ogbOpenOutput
        '
        Me.ogbOpenOutput.Controls.Add(Me.ObjectFlowLayoutPanel2)
        Me.ogbOpenOutput.Location = New System.Drawing.Point(4, 157)
        Me.ogbOpenOutput.Name = "ogbOpenOutput"
        Me.ogbOpenOutput.Size = New System.Drawing.Size(384, 113)
        Me.ogbOpenOutput.TabIndex = 3
        Me.ogbOpenOutput.TabStop = False
        Me.ogbOpenOutput.Text = "Open Output"
        '
        'ObjectFlowLayoutPanel2
        '
        Me.ObjectFlowLayoutPanel2.Controls.Add(Me.epeOpenOutputNumber)
        Me.ObjectFlowLayoutPanel2.Controls.Add(Me.npeOpenOutputHoaOffThreshold)
        Me.ObjectFlowLayoutPanel2.Controls.Add(Me.npeOpenOutputHoaOnThreshold)
        Me.ObjectFlowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectFlowLayoutPanel2.Location = New System.Drawing.Point(3, 16)
        Me.ObjectFlowLayoutPanel2.Name = "ObjectFlowLayoutPanel2"
        Me.ObjectFlowLayoutPanel2.Size = New System.Drawing.Size(378, 94)
        Me.ObjectFlowLayoutPanel2.TabIndex = 10
        '
        'epeOpenOutputNumber
        '
        Me.epeOpenOutputNumber.Location = New System.Drawing.Point(6, 2)
        Me.epeOpenOutputNumber.Margin = New System.Windows.Forms.Padding(6, 2, 3, 2)
        Me.epeOpenOutputNumber.Name = "epeOpenOutputNumber"
        Me.epeOpenOutputNumber.ObjectQuery = "OpenOutput"
        Me.epeOpenOutputNumber.PropertyName = "Output Number:"
        Me.epeOpenOutputNumber.Size = New System.Drawing.Size(359, 25)
        Me.epeOpenOutputNumber.TabIndex = 0
        '
        'npeOpenOutputHoaOffThreshold
        '
        Me.npeOpenOutputHoaOffThreshold.CustomUnits = "V"
        Me.npeOpenOutputHoaOffThreshold.Enabled = False
        Me.npeOpenOutputHoaOffThreshold.Location = New System.Drawing.Point(6, 31)
        Me.npeOpenOutputHoaOffThreshold.Margin = New System.Windows.Forms.Padding(6, 2, 3, 2)
        Me.npeOpenOutputHoaOffThreshold.MaximumValue = CType(12, Double)
        Me.npeOpenOutputHoaOffThreshold.MinimumValue = CType(0, Double)
        Me.npeOpenOutputHoaOffThreshold.Name = "npeOpenOutputHoaOffThreshold"
        Me.npeOpenOutputHoaOffThreshold.ObjectQuery = "TemporaryOpenOutput/Minimum"
        Me.npeOpenOutputHoaOffThreshold.PropertyName = "HOA OFF Threshold:"
        Me.npeOpenOutputHoaOffThreshold.Size = New System.Drawing.Size(359, 25)
        Me.npeOpenOutputHoaOffThreshold.TabIndex = 1
        Me.npeOpenOutputHoaOffThreshold.UnitsChangeable = False
        '
        'npeOpenOutputHoaOnThreshold
        '
        Me.npeOpenOutputHoaOnThreshold.CustomUnits = "V"
        Me.npeOpenOutputHoaOnThreshold.Enabled = False
        Me.npeOpenOutputHoaOnThreshold.Location = New System.Drawing.Point(6, 60)
        Me.npeOpenOutputHoaOnThreshold.Margin = New System.Windows.Forms.Padding(6, 2, 3, 2)
        Me.npeOpenOutputHoaOnThreshold.MaximumValue = CType(12, Double)
        Me.npeOpenOutputHoaOnThreshold.MinimumValue = CType(0, Double)
        Me.npeOpenOutputHoaOnThreshold.Name = "npeOpenOutputHoaOnThreshold"
        Me.npeOpenOutputHoaOnThreshold.ObjectQuery = "TemporaryOpenOutput/Maximum"
        Me.npeOpenOutputHoaOnThreshold.PropertyName = "HOA ON Threshold:"
        Me.npeOpenOutputHoaOnThreshold.Size = New System.Drawing.Size(359, 25)
        Me.npeOpenOutputHoaOnThreshold.TabIndex = 2
        Me.npeOpenOutputHoaOnThreshold.UnitsChangeable = False
        '
        'peMinPulseOn
        '
        Me.peMinPulseOn.Location = New System.Drawing.Point(4, 275)
        Me.peMinPulseOn.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.peMinPulseOn.MaximumValue = CType(25500, Double)
        Me.peMinPulseOn.MinimumValue = CType(500, Double)
        Me.peMinPulseOn.Name = "peMinPulseOn"
        Me.peMinPulseOn.ObjectQuery = "MinPulseOn"
        Me.peMinPulseOn.PropertyName = "Min pulse on:"
        Me.peMinPulseOn.Size = New System.Drawing.Size(384, 25)
        Me.peMinPulseOn.TabIndex = 4
        Me.peMinPulseOn.UnitsChangeable = False
        '
        'peMinPulseOff
        '
        Me.peMinPulseOff.Location = New System.Drawing.Point(4, 304)
        Me.peMinPulseOff.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.peMinPulseOff.MaximumValue = CType(25500, Double)
        Me.peMinPulseOff.MinimumValue = CType(500, Double)
        Me.peMinPulseOff.Name = "peMinPulseOff"
        Me.peMinPulseOff.ObjectQuery = "MinPulseOff"
        Me.peMinPulseOff.PropertyName = "Min pulse off:"
        Me.peMinPulseOff.Size = New System.Drawing.Size(384, 25)
        Me.peMinPulseOff.TabIndex = 5
        Me.peMinPulseOff.UnitsChangeable = False
        '
        'peResyncDeadBand
        '
        Me.peResyncDeadBand.Location = New System.Drawing.Point(4, 333)
        Me.peResyncDeadBand.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.peResyncDeadBand.MaximumValue = CType(10, Double)
        Me.peResyncDeadBand.MinimumValue = CType(0, Double)
        Me.peResyncDeadBand.Name = "peResyncDeadBand"
        Me.peResyncDeadBand.ObjectQuery = "ResyncDeadBand"
        Me.peResyncDeadBand.PropertyName = "Resync deadband:"
        Me.peResyncDeadBand.Size = New System.Drawing.Size(384, 25)
        Me.peResyncDeadBand.TabIndex = 6
        Me.peResyncDeadBand.UnitsChangeable = False
        '
        'peDriveTime
        '
        Me.peDriveTime.Location = New System.Drawing.Point(4, 362)
        Me.peDriveTime.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.peDriveTime.MaximumValue = CType(600000, Double)
        Me.peDriveTime.MinimumValue = CType(10000, Double)
        Me.peDriveTime.Name = "peDriveTime"
        Me.peDriveTime.ObjectQuery = "DriveTime"
        Me.peDriveTime.PropertyName = "Drive time:"
        Me.peDriveTime.Size = New System.Drawing.Size(384, 25)
        Me.peDriveTime.TabIndex = 7
        Me.peDriveTime.UnitsChangeable = False
        '
        'peDirection
        '
        Me.peDirection.Location = New System.Drawing.Point(4, 391)
        Me.peDirection.Margin = New System.Windows.Forms.Padding(3, 2, 3, 3)
        Me.peDirection.Name = "peDirection"
        Me.peDirection.ObjectQuery = "Direction"
        Me.peDirection.PropertyName = "On init resync:"
        Me.peDirection.Size = New System.Drawing.Size(384, 25)
        Me.peDirection.TabIndex = 8
        '
        'tabBacnetProps
        '
        Me.tabBacnetProps.Controls.Add(Me.gbOpenBacnetProps)
        Me.tabBacnetProps.Controls.Add(Me.gbCloseBacnetProps)
        Me.tabBacnetProps.Location = New System.Drawing.Point(4, 22)
        Me.tabBacnetProps.Name = "tabBacnetProps"
        Me.tabBacnetProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBacnetProps.Size = New System.Drawing.Size(399, 431)
        Me.tabBacnetProps.TabIndex = 1
        Me.tabBacnetProps.Text = "BACnet Properties"
        Me.tabBacnetProps.UseVisualStyleBackColor = True
        '
        'gbOpenBacnetProps
        '
        Me.gbOpenBacnetProps.Controls.Add(Me.NumericPropertyEditor2)
        Me.gbOpenBacnetProps.Controls.Add(Me.NumericPropertyEditor3)
        Me.gbOpenBacnetProps.Controls.Add(Me.TextPropertyEditor1)
        Me.gbOpenBacnetProps.InheritObject = False
        Me.gbOpenBacnetProps.Location = New System.Drawing.Point(6, 134)
        Me.gbOpenBacnetProps.Name = "gbOpenBacnetProps"
        Me.gbOpenBacnetProps.Size = New System.Drawing.Size(382, 115)
        Me.gbOpenBacnetProps.TabIndex = 4
        Me.gbOpenBacnetProps.TabStop = False
        Me.gbOpenBacnetProps.Text = "Open Output"
        '
        'NumericPropertyEditor2
        '
        Me.NumericPropertyEditor2.Location = New System.Drawing.Point(9, 47)
        Me.NumericPropertyEditor2.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor2.MaximumValue = CType(65535, Double)
        Me.NumericPropertyEditor2.MinimumValue = CType(0, Double)
        Me.NumericPropertyEditor2.Name = "NumericPropertyEditor2"
        Me.NumericPropertyEditor2.ObjectQuery = "CovMinSendTime"
        Me.NumericPropertyEditor2.PropertyName = "COV min send time:"
        Me.NumericPropertyEditor2.Size = New System.Drawing.Size(367, 25)
        Me.NumericPropertyEditor2.TabIndex = 33
        Me.NumericPropertyEditor2.UnitsChangeable = False
        '
        'NumericPropertyEditor3
        '
        Me.NumericPropertyEditor3.Location = New System.Drawing.Point(9, 75)
        Me.NumericPropertyEditor3.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor3.MaximumValue = CType(65535, Double)
        Me.NumericPropertyEditor3.MinimumValue = CType(0, Double)
        Me.NumericPropertyEditor3.Name = "NumericPropertyEditor3"
        Me.NumericPropertyEditor3.ObjectQuery = "CovPeriod"
        Me.NumericPropertyEditor3.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor3.Size = New System.Drawing.Size(367, 25)
        Me.NumericPropertyEditor3.TabIndex = 34
        Me.NumericPropertyEditor3.UnitsChangeable = False
        '
        'TextPropertyEditor1
        '
        Me.TextPropertyEditor1.Location = New System.Drawing.Point(9, 19)
        Me.TextPropertyEditor1.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor1.MaxLength = 32
        Me.TextPropertyEditor1.Name = "TextPropertyEditor1"
        Me.TextPropertyEditor1.ObjectQuery = "ObjectName"
        Me.TextPropertyEditor1.PropertyName = "Object name:"
        Me.TextPropertyEditor1.Size = New System.Drawing.Size(367, 25)
        Me.TextPropertyEditor1.TabIndex = 31
        '
        'gbCloseBacnetProps
        '
        Me.gbCloseBacnetProps.Controls.Add(Me.peCovMinSendTime)
        Me.gbCloseBacnetProps.Controls.Add(Me.peCovPeriod)
        Me.gbCloseBacnetProps.Controls.Add(Me.peObjectName)
        Me.gbCloseBacnetProps.InheritObject = False
        Me.gbCloseBacnetProps.Location = New System.Drawing.Point(6, 12)
        Me.gbCloseBacnetProps.Name = "gbCloseBacnetProps"
        Me.gbCloseBacnetProps.Size = New System.Drawing.Size(382, 113)
        Me.gbCloseBacnetProps.TabIndex = 2
        Me.gbCloseBacnetProps.TabStop = False
        Me.gbCloseBacnetProps.Text = "Close Output"
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.Location = New System.Drawing.Point(9, 47)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovMinSendTime.MaximumValue = CType(65535, Double)
        Me.peCovMinSendTime.MinimumValue = CType(0, Double)
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "COV min send time:"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(367, 25)
        Me.peCovMinSendTime.TabIndex = 28
        Me.peCovMinSendTime.UnitsChangeable = False
        '
        'peCovPeriod
        '
        Me.peCovPeriod.Location = New System.Drawing.Point(9, 75)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriod.MaximumValue = CType(65535, Double)
        Me.peCovPeriod.MinimumValue = CType(0, Double)
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "CovPeriod"
        Me.peCovPeriod.PropertyName = "COV max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(367, 25)
        Me.peCovPeriod.TabIndex = 29
        Me.peCovPeriod.UnitsChangeable = False
        '
        'peObjectName
        '
        Me.peObjectName.Location = New System.Drawing.Point(9, 19)
        Me.peObjectName.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peObjectName.MaxLength = 32
        Me.peObjectName.Name = "peObjectName"
        Me.peObjectName.ObjectQuery = "ObjectName"
        Me.peObjectName.PropertyName = "Object name:"
        Me.peObjectName.Size = New System.Drawing.Size(367, 25)
        Me.peObjectName.TabIndex = 26
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'FloatingHardwareOutputConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(432, 517)
        Me.Controls.Add(Me.tabFloatingOutput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "1022")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "FloatingHardwareOutputConfiguration"
        Me.Text = "Floating Hardware Output Configuration"
        Me.Controls.SetChildIndex(Me.tabFloatingOutput, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tabFloatingOutput.ResumeLayout(False)
        Me.tabConfiguration.ResumeLayout(False)
        Me.flpFloatingConfiguration.ResumeLayout(False)
        Me.ogbCloseOutput.ResumeLayout(False)
        Me.ObjectFlowLayoutPanel1.ResumeLayout(False)
        CType(Me.npeCloseOutputHoaOffThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeCloseOutputHoaOnThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbOpenOutput.ResumeLayout(False)
        Me.ObjectFlowLayoutPanel2.ResumeLayout(False)
        CType(Me.npeOpenOutputHoaOffThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeOpenOutputHoaOnThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peMinPulseOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peMinPulseOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peResyncDeadBand, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peDriveTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabBacnetProps.ResumeLayout(False)
        Me.gbOpenBacnetProps.ResumeLayout(False)
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCloseBacnetProps.ResumeLayout(False)
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabFloatingOutput As System.Windows.Forms.TabControl
    Friend WithEvents tabConfiguration As System.Windows.Forms.TabPage
    Friend WithEvents peDriveTime As Network.Win.NumericPropertyEditor
    Friend WithEvents peResyncDeadBand As Network.Win.NumericPropertyEditor
    Friend WithEvents peMinPulseOff As Network.Win.NumericPropertyEditor
    Friend WithEvents peMinPulseOn As Network.Win.NumericPropertyEditor
    Friend WithEvents peDirection As Network.Win.EnumPropertyEditor
    Friend WithEvents HelpProvider1 As Win.Forms.HelpProvider
    Friend WithEvents tabBacnetProps As System.Windows.Forms.TabPage
    Friend WithEvents gbCloseBacnetProps As Network.Win.ObjectGroupBox
    Friend WithEvents epeOpenOutputNumber As Network.Win.EnumPropertyEditor
    Friend WithEvents epeCloseOutputNumber As Network.Win.EnumPropertyEditor
    Friend WithEvents gbOpenBacnetProps As Network.Win.ObjectGroupBox
    Friend WithEvents peCovMinSendTime As Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Network.Win.NumericPropertyEditor
    Friend WithEvents peObjectName As Network.Win.TextPropertyEditor
    Friend WithEvents NumericPropertyEditor2 As Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor3 As Network.Win.NumericPropertyEditor
    Friend WithEvents TextPropertyEditor1 As Network.Win.TextPropertyEditor
    Friend WithEvents flpFloatingConfiguration As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents epeOutputSource As Network.Win.EnumPropertyEditor
    Friend WithEvents ogbCloseOutput As Network.Win.ObjectGroupBox
    Friend WithEvents ObjectFlowLayoutPanel1 As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents npeCloseOutputHoaOffThreshold As Network.Win.NumericPropertyEditor
    Friend WithEvents npeCloseOutputHoaOnThreshold As Network.Win.NumericPropertyEditor
    Friend WithEvents ogbOpenOutput As Network.Win.ObjectGroupBox
    Friend WithEvents ObjectFlowLayoutPanel2 As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents npeOpenOutputHoaOffThreshold As Network.Win.NumericPropertyEditor
    Friend WithEvents npeOpenOutputHoaOnThreshold As Network.Win.NumericPropertyEditor

End Class
End Namespace
