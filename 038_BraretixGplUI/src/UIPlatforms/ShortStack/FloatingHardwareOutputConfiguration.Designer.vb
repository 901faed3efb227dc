Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FloatingHardwareOutputConfiguration
    Inherits Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackResourceConfiguration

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
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.epeOutputSource = New Braretix.Network.Win.EnumPropertyEditor()
        Me.ogbCloseOutput = New Braretix.Network.Win.ObjectGroupBox()
        Me.ObjectFlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.tpeCloseOutputName = New Braretix.Network.Win.TextPropertyEditor()
        Me.epeCloseOutputNumber = New Braretix.Network.Win.EnumPropertyEditor()
        Me.npeCloseOutputHoaOffThreshold = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeCloseOutputHoaOnThreshold = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbOpenOutput = New Braretix.Network.Win.ObjectGroupBox()
        Me.ObjectFlowLayoutPanel2 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.tpeOpenOutputName = New Braretix.Network.Win.TextPropertyEditor()
        Me.epeOpenOutputNumber = New Braretix.Network.Win.EnumPropertyEditor()
        Me.npeOpenOutputHoaOffThreshold = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeOpenOutputHoaOnThreshold = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peMinPulseOn = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peMinPulseOff = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peResyncDeadBand = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peDriveTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peDirection = New Braretix.Network.Win.EnumPropertyEditor()
        Me.tabShortStackProps = New System.Windows.Forms.TabPage()
        Me.gbOpenShortStackProps = New Braretix.Network.Win.ObjectGroupBox()
        Me.NumericPropertyEditor2 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor3 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.gbCloseShortStackProps = New Braretix.Network.Win.ObjectGroupBox()
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.Panel1.SuspendLayout()
        Me.tabFloatingOutput.SuspendLayout()
        Me.tabConfiguration.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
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
        Me.tabShortStackProps.SuspendLayout()
        Me.gbOpenShortStackProps.SuspendLayout()
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCloseShortStackProps.SuspendLayout()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 542)
        Me.Panel1.Size = New System.Drawing.Size(432, 38)
        Me.Panel1.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(-9, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(-90, 3)
        '
        'tabFloatingOutput
        '
        Me.tabFloatingOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabFloatingOutput.Controls.Add(Me.tabConfiguration)
        Me.tabFloatingOutput.Controls.Add(Me.tabShortStackProps)
        Me.tabFloatingOutput.Location = New System.Drawing.Point(13, 13)
        Me.tabFloatingOutput.Name = "tabFloatingOutput"
        Me.tabFloatingOutput.SelectedIndex = 0
        Me.tabFloatingOutput.Size = New System.Drawing.Size(407, 520)
        Me.tabFloatingOutput.TabIndex = 0
        '
        'tabConfiguration
        '
        Me.tabConfiguration.Controls.Add(Me.FlowLayoutPanel1)
        Me.tabConfiguration.Location = New System.Drawing.Point(4, 22)
        Me.tabConfiguration.Name = "tabConfiguration"
        Me.tabConfiguration.Padding = New System.Windows.Forms.Padding(3)
        Me.tabConfiguration.Size = New System.Drawing.Size(399, 494)
        Me.tabConfiguration.TabIndex = 0
        Me.tabConfiguration.Text = "Configuration"
        Me.tabConfiguration.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.epeOutputSource)
        Me.FlowLayoutPanel1.Controls.Add(Me.ogbCloseOutput)
        Me.FlowLayoutPanel1.Controls.Add(Me.ogbOpenOutput)
        Me.FlowLayoutPanel1.Controls.Add(Me.peMinPulseOn)
        Me.FlowLayoutPanel1.Controls.Add(Me.peMinPulseOff)
        Me.FlowLayoutPanel1.Controls.Add(Me.peResyncDeadBand)
        Me.FlowLayoutPanel1.Controls.Add(Me.peDriveTime)
        Me.FlowLayoutPanel1.Controls.Add(Me.peDirection)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(1, 5, 0, 0)
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(393, 488)
        Me.FlowLayoutPanel1.TabIndex = 11
        '
        'epeOutputSource
        '
        Me.epeOutputSource.Location = New System.Drawing.Point(5, 8)
        Me.epeOutputSource.Margin = New System.Windows.Forms.Padding(4, 3, 3, 2)
        Me.epeOutputSource.Name = "epeOutputSource"
        Me.epeOutputSource.ObjectQuery = "OutputSource"
        Me.epeOutputSource.PropertyName = "Source:"
        Me.epeOutputSource.Size = New System.Drawing.Size(359, 25)
        Me.epeOutputSource.TabIndex = 0
        '
        'ogbCloseOutput
        '
        Me.ogbCloseOutput.Controls.Add(Me.ObjectFlowLayoutPanel1)
        Me.ogbCloseOutput.Location = New System.Drawing.Point(4, 38)
        Me.ogbCloseOutput.Name = "ogbCloseOutput"
        Me.ogbCloseOutput.Size = New System.Drawing.Size(384, 142)
        Me.ogbCloseOutput.TabIndex = 1
        Me.ogbCloseOutput.TabStop = False
        Me.ogbCloseOutput.Text = "Close Output"
        '
        'tpeCloseOutputName
        '
        Me.tpeCloseOutputName.EditingControlWidth = 125
        Me.tpeCloseOutputName.Location = New System.Drawing.Point(7, 33)
        Me.tpeCloseOutputName.MaxLength = 32
        Me.tpeCloseOutputName.Name = "tpeCloseOutputName"
        Me.tpeCloseOutputName.ObjectQuery = "CloseOutputName"
        Me.tpeCloseOutputName.PropertyName = "Output name:"
        Me.tpeCloseOutputName.Size = New System.Drawing.Size(349, 23)
        Me.tpeCloseOutputName.TabIndex = 3
        '
        'ObjectFlowLayoutPanel1
        '
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.epeCloseOutputNumber)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.tpeCloseOutputName)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.npeCloseOutputHoaOffThreshold)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.npeCloseOutputHoaOnThreshold)
        Me.ObjectFlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectFlowLayoutPanel1.Location = New System.Drawing.Point(3, 16)
        Me.ObjectFlowLayoutPanel1.Name = "ObjectFlowLayoutPanel1"
        Me.ObjectFlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(4, 0, 0, 0)
        Me.ObjectFlowLayoutPanel1.Size = New System.Drawing.Size(378, 123)
        Me.ObjectFlowLayoutPanel1.TabIndex = 10
        '
        'epeCloseOutputNumber
        '
        Me.epeCloseOutputNumber.Location = New System.Drawing.Point(7, 3)
        Me.epeCloseOutputNumber.Margin = New System.Windows.Forms.Padding(3, 3, 3, 2)
        Me.epeCloseOutputNumber.Name = "epeCloseOutputNumber"
        Me.epeCloseOutputNumber.ObjectQuery = "CloseOutput"
        Me.epeCloseOutputNumber.PropertyName = "Output Number:"
        Me.epeCloseOutputNumber.Size = New System.Drawing.Size(368, 25)
        Me.epeCloseOutputNumber.TabIndex = 0
        '
        'npeCloseOutputHoaOffThreshold
        '
        Me.npeCloseOutputHoaOffThreshold.CustomUnits = "V"
        Me.npeCloseOutputHoaOffThreshold.Enabled = False
        Me.npeCloseOutputHoaOffThreshold.Location = New System.Drawing.Point(7, 61)
        Me.npeCloseOutputHoaOffThreshold.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.npeCloseOutputHoaOffThreshold.MaximumValue = 12.0R
        Me.npeCloseOutputHoaOffThreshold.MinimumValue = 0.0R
        Me.npeCloseOutputHoaOffThreshold.Name = "npeCloseOutputHoaOffThreshold"
        Me.npeCloseOutputHoaOffThreshold.ObjectQuery = "TemporaryCloseOutput/Minimum"
        Me.npeCloseOutputHoaOffThreshold.PropertyName = "HOA OFF Threshold:"
        Me.npeCloseOutputHoaOffThreshold.Size = New System.Drawing.Size(349, 25)
        Me.npeCloseOutputHoaOffThreshold.TabIndex = 1
        Me.npeCloseOutputHoaOffThreshold.UnitsChangeable = False
        '
        'npeCloseOutputHoaOnThreshold
        '
        Me.npeCloseOutputHoaOnThreshold.CustomUnits = "V"
        Me.npeCloseOutputHoaOnThreshold.Enabled = False
        Me.npeCloseOutputHoaOnThreshold.Location = New System.Drawing.Point(7, 90)
        Me.npeCloseOutputHoaOnThreshold.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.npeCloseOutputHoaOnThreshold.MaximumValue = 12.0R
        Me.npeCloseOutputHoaOnThreshold.MinimumValue = 0.0R
        Me.npeCloseOutputHoaOnThreshold.Name = "npeCloseOutputHoaOnThreshold"
        Me.npeCloseOutputHoaOnThreshold.ObjectQuery = "TemporaryCloseOutput/Maximum"
        Me.npeCloseOutputHoaOnThreshold.PropertyName = "HOA ON Threshold:"
        Me.npeCloseOutputHoaOnThreshold.Size = New System.Drawing.Size(349, 25)
        Me.npeCloseOutputHoaOnThreshold.TabIndex = 2
        Me.npeCloseOutputHoaOnThreshold.UnitsChangeable = False
        '
        'ogbOpenOutput
        '
        Me.ogbOpenOutput.Controls.Add(Me.ObjectFlowLayoutPanel2)
        Me.ogbOpenOutput.Location = New System.Drawing.Point(4, 186)
        Me.ogbOpenOutput.Name = "ogbOpenOutput"
        Me.ogbOpenOutput.Size = New System.Drawing.Size(384, 142)
        Me.ogbOpenOutput.TabIndex = 2
        Me.ogbOpenOutput.TabStop = False
        Me.ogbOpenOutput.Text = "Open Output"
        '
        'tpeOpenOutputName
        '
        Me.tpeOpenOutputName.EditingControlWidth = 125
        Me.tpeOpenOutputName.Location = New System.Drawing.Point(7, 32)
        Me.tpeOpenOutputName.MaxLength = 32
        Me.tpeOpenOutputName.Name = "tpeOpenOutputName"
        Me.tpeOpenOutputName.ObjectQuery = "OpenOutputName"
        Me.tpeOpenOutputName.PropertyName = "Output name:"
        Me.tpeOpenOutputName.Size = New System.Drawing.Size(354, 23)
        Me.tpeOpenOutputName.TabIndex = 3
        '
        'ObjectFlowLayoutPanel2
        '
        Me.ObjectFlowLayoutPanel2.Controls.Add(Me.epeOpenOutputNumber)
        Me.ObjectFlowLayoutPanel2.Controls.Add(Me.tpeOpenOutputName)
        Me.ObjectFlowLayoutPanel2.Controls.Add(Me.npeOpenOutputHoaOffThreshold)
        Me.ObjectFlowLayoutPanel2.Controls.Add(Me.npeOpenOutputHoaOnThreshold)
        Me.ObjectFlowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectFlowLayoutPanel2.Location = New System.Drawing.Point(3, 16)
        Me.ObjectFlowLayoutPanel2.Name = "ObjectFlowLayoutPanel2"
        Me.ObjectFlowLayoutPanel2.Padding = New System.Windows.Forms.Padding(4, 0, 0, 0)
        Me.ObjectFlowLayoutPanel2.Size = New System.Drawing.Size(378, 123)
        Me.ObjectFlowLayoutPanel2.TabIndex = 10
        '
        'epeOpenOutputNumber
        '
        Me.epeOpenOutputNumber.Location = New System.Drawing.Point(7, 2)
        Me.epeOpenOutputNumber.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.epeOpenOutputNumber.Name = "epeOpenOutputNumber"
        Me.epeOpenOutputNumber.ObjectQuery = "OpenOutput"
        Me.epeOpenOutputNumber.PropertyName = "Output Number:"
        Me.epeOpenOutputNumber.Size = New System.Drawing.Size(354, 25)
        Me.epeOpenOutputNumber.TabIndex = 0
        '
        'npeOpenOutputHoaOffThreshold
        '
        Me.npeOpenOutputHoaOffThreshold.CustomUnits = "V"
        Me.npeOpenOutputHoaOffThreshold.Enabled = False
        Me.npeOpenOutputHoaOffThreshold.Location = New System.Drawing.Point(7, 60)
        Me.npeOpenOutputHoaOffThreshold.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.npeOpenOutputHoaOffThreshold.MaximumValue = 12.0R
        Me.npeOpenOutputHoaOffThreshold.MinimumValue = 0.0R
        Me.npeOpenOutputHoaOffThreshold.Name = "npeOpenOutputHoaOffThreshold"
        Me.npeOpenOutputHoaOffThreshold.ObjectQuery = "TemporaryOpenOutput/Minimum"
        Me.npeOpenOutputHoaOffThreshold.PropertyName = "HOA OFF Threshold:"
        Me.npeOpenOutputHoaOffThreshold.Size = New System.Drawing.Size(354, 25)
        Me.npeOpenOutputHoaOffThreshold.TabIndex = 1
        Me.npeOpenOutputHoaOffThreshold.UnitsChangeable = False
        '
        'npeOpenOutputHoaOnThreshold
        '
        Me.npeOpenOutputHoaOnThreshold.CustomUnits = "V"
        Me.npeOpenOutputHoaOnThreshold.Enabled = False
        Me.npeOpenOutputHoaOnThreshold.Location = New System.Drawing.Point(7, 89)
        Me.npeOpenOutputHoaOnThreshold.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.npeOpenOutputHoaOnThreshold.MaximumValue = 12.0R
        Me.npeOpenOutputHoaOnThreshold.MinimumValue = 0.0R
        Me.npeOpenOutputHoaOnThreshold.Name = "npeOpenOutputHoaOnThreshold"
        Me.npeOpenOutputHoaOnThreshold.ObjectQuery = "TemporaryOpenOutput/Maximum"
        Me.npeOpenOutputHoaOnThreshold.PropertyName = "HOA ON Threshold:"
        Me.npeOpenOutputHoaOnThreshold.Size = New System.Drawing.Size(354, 25)
        Me.npeOpenOutputHoaOnThreshold.TabIndex = 2
        Me.npeOpenOutputHoaOnThreshold.UnitsChangeable = False
        '
        'peMinPulseOn
        '
        Me.peMinPulseOn.Location = New System.Drawing.Point(4, 335)
        Me.peMinPulseOn.Margin = New System.Windows.Forms.Padding(3, 4, 3, 2)
        Me.peMinPulseOn.MaximumValue = 25500.0R
        Me.peMinPulseOn.MinimumValue = 500.0R
        Me.peMinPulseOn.Name = "peMinPulseOn"
        Me.peMinPulseOn.ObjectQuery = "MinPulseOn"
        Me.peMinPulseOn.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.peMinPulseOn.PropertyName = "Min pulse on:"
        Me.peMinPulseOn.Size = New System.Drawing.Size(384, 25)
        Me.peMinPulseOn.TabIndex = 3
        Me.peMinPulseOn.UnitsChangeable = False
        '
        'peMinPulseOff
        '
        Me.peMinPulseOff.Location = New System.Drawing.Point(4, 364)
        Me.peMinPulseOff.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.peMinPulseOff.MaximumValue = 25500.0R
        Me.peMinPulseOff.MinimumValue = 500.0R
        Me.peMinPulseOff.Name = "peMinPulseOff"
        Me.peMinPulseOff.ObjectQuery = "MinPulseOff"
        Me.peMinPulseOff.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.peMinPulseOff.PropertyName = "Min pulse off:"
        Me.peMinPulseOff.Size = New System.Drawing.Size(384, 25)
        Me.peMinPulseOff.TabIndex = 4
        Me.peMinPulseOff.UnitsChangeable = False
        '
        'peResyncDeadBand
        '
        Me.peResyncDeadBand.Location = New System.Drawing.Point(4, 393)
        Me.peResyncDeadBand.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.peResyncDeadBand.MaximumValue = 10.0R
        Me.peResyncDeadBand.MinimumValue = 0.0R
        Me.peResyncDeadBand.Name = "peResyncDeadBand"
        Me.peResyncDeadBand.ObjectQuery = "ResyncDeadBand"
        Me.peResyncDeadBand.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.peResyncDeadBand.PropertyName = "Resync deadband:"
        Me.peResyncDeadBand.Size = New System.Drawing.Size(384, 25)
        Me.peResyncDeadBand.TabIndex = 5
        Me.peResyncDeadBand.UnitsChangeable = False
        '
        'peDriveTime
        '
        Me.peDriveTime.Location = New System.Drawing.Point(4, 422)
        Me.peDriveTime.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.peDriveTime.MaximumValue = 600000.0R
        Me.peDriveTime.MinimumValue = 10000.0R
        Me.peDriveTime.Name = "peDriveTime"
        Me.peDriveTime.ObjectQuery = "DriveTime"
        Me.peDriveTime.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.peDriveTime.PropertyName = "Drive time:"
        Me.peDriveTime.Size = New System.Drawing.Size(384, 25)
        Me.peDriveTime.TabIndex = 6
        Me.peDriveTime.UnitsChangeable = False
        '
        'peDirection
        '
        Me.peDirection.Location = New System.Drawing.Point(4, 451)
        Me.peDirection.Margin = New System.Windows.Forms.Padding(3, 2, 3, 3)
        Me.peDirection.Name = "peDirection"
        Me.peDirection.ObjectQuery = "Direction"
        Me.peDirection.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.peDirection.PropertyName = "On init resync:"
        Me.peDirection.Size = New System.Drawing.Size(384, 25)
        Me.peDirection.TabIndex = 7
        '
        'tabShortStackProps
        '
        Me.tabShortStackProps.Controls.Add(Me.gbOpenShortStackProps)
        Me.tabShortStackProps.Controls.Add(Me.gbCloseShortStackProps)
        Me.tabShortStackProps.Location = New System.Drawing.Point(4, 22)
        Me.tabShortStackProps.Name = "tabShortStackProps"
        Me.tabShortStackProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabShortStackProps.Size = New System.Drawing.Size(399, 494)
        Me.tabShortStackProps.TabIndex = 1
        Me.tabShortStackProps.Text = "LonWorks Properties"
        Me.tabShortStackProps.UseVisualStyleBackColor = True
        '
        'gbOpenShortStackProps
        '
        Me.gbOpenShortStackProps.Controls.Add(Me.NumericPropertyEditor2)
        Me.gbOpenShortStackProps.Controls.Add(Me.NumericPropertyEditor3)
        Me.gbOpenShortStackProps.InheritObject = False
        Me.gbOpenShortStackProps.Location = New System.Drawing.Point(6, 97)
        Me.gbOpenShortStackProps.Name = "gbOpenShortStackProps"
        Me.gbOpenShortStackProps.Size = New System.Drawing.Size(382, 78)
        Me.gbOpenShortStackProps.TabIndex = 4
        Me.gbOpenShortStackProps.TabStop = False
        Me.gbOpenShortStackProps.Text = "Open Output"
        '
        'NumericPropertyEditor2
        '
        Me.NumericPropertyEditor2.Location = New System.Drawing.Point(9, 17)
        Me.NumericPropertyEditor2.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor2.MaximumValue = 6553.5R
        Me.NumericPropertyEditor2.MinimumValue = 0.0R
        Me.NumericPropertyEditor2.Name = "NumericPropertyEditor2"
        Me.NumericPropertyEditor2.ObjectQuery = "CovMinSendTime"
        Me.NumericPropertyEditor2.PropertyName = "Min send time:"
        Me.NumericPropertyEditor2.Size = New System.Drawing.Size(367, 25)
        Me.NumericPropertyEditor2.TabIndex = 33
        Me.NumericPropertyEditor2.UnitsChangeable = False
        '
        'NumericPropertyEditor3
        '
        Me.NumericPropertyEditor3.Location = New System.Drawing.Point(9, 45)
        Me.NumericPropertyEditor3.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor3.MaximumValue = 6553.5R
        Me.NumericPropertyEditor3.MinimumValue = 0.0R
        Me.NumericPropertyEditor3.Name = "NumericPropertyEditor3"
        Me.NumericPropertyEditor3.ObjectQuery = "CovPeriod"
        Me.NumericPropertyEditor3.PropertyName = "Max send time:"
        Me.NumericPropertyEditor3.Size = New System.Drawing.Size(367, 25)
        Me.NumericPropertyEditor3.TabIndex = 34
        Me.NumericPropertyEditor3.UnitsChangeable = False
        '
        'gbCloseShortStackProps
        '
        Me.gbCloseShortStackProps.Controls.Add(Me.peCovMinSendTime)
        Me.gbCloseShortStackProps.Controls.Add(Me.peCovPeriod)
        Me.gbCloseShortStackProps.InheritObject = False
        Me.gbCloseShortStackProps.Location = New System.Drawing.Point(6, 12)
        Me.gbCloseShortStackProps.Name = "gbCloseShortStackProps"
        Me.gbCloseShortStackProps.Size = New System.Drawing.Size(382, 79)
        Me.gbCloseShortStackProps.TabIndex = 2
        Me.gbCloseShortStackProps.TabStop = False
        Me.gbCloseShortStackProps.Text = "Close Output"
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.Location = New System.Drawing.Point(9, 17)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovMinSendTime.MaximumValue = 6553.5R
        Me.peCovMinSendTime.MinimumValue = 0.0R
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "Min send time:"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(367, 25)
        Me.peCovMinSendTime.TabIndex = 28
        Me.peCovMinSendTime.UnitsChangeable = False
        '
        'peCovPeriod
        '
        Me.peCovPeriod.Location = New System.Drawing.Point(9, 45)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriod.MaximumValue = 6553.5R
        Me.peCovPeriod.MinimumValue = 0.0R
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "CovPeriod"
        Me.peCovPeriod.PropertyName = "Max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(367, 25)
        Me.peCovPeriod.TabIndex = 29
        Me.peCovPeriod.UnitsChangeable = False
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'FloatingHardwareOutputConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(432, 580)
        Me.Controls.Add(Me.tabFloatingOutput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "573")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "FloatingHardwareOutputConfiguration"
        Me.Text = "Floating Hardware Output Configuration"
        Me.Controls.SetChildIndex(Me.tabFloatingOutput, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tabFloatingOutput.ResumeLayout(False)
        Me.tabConfiguration.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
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
        Me.tabShortStackProps.ResumeLayout(False)
        Me.gbOpenShortStackProps.ResumeLayout(False)
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCloseShortStackProps.ResumeLayout(False)
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabFloatingOutput As System.Windows.Forms.TabControl
    Friend WithEvents tabConfiguration As System.Windows.Forms.TabPage
    Friend WithEvents peDriveTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peResyncDeadBand As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peMinPulseOff As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peMinPulseOn As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peDirection As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabShortStackProps As System.Windows.Forms.TabPage
    Friend WithEvents gbCloseShortStackProps As Network.Win.ObjectGroupBox
    Friend WithEvents epeOpenOutputNumber As Network.Win.EnumPropertyEditor
    Friend WithEvents epeCloseOutputNumber As Network.Win.EnumPropertyEditor
    Friend WithEvents gbOpenShortStackProps As Network.Win.ObjectGroupBox
    Friend WithEvents peCovMinSendTime As Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor2 As Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor3 As Network.Win.NumericPropertyEditor
    Friend WithEvents epeOutputSource As Network.Win.EnumPropertyEditor
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents ogbCloseOutput As Network.Win.ObjectGroupBox
    Friend WithEvents ObjectFlowLayoutPanel1 As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents npeCloseOutputHoaOffThreshold As Network.Win.NumericPropertyEditor
    Friend WithEvents npeCloseOutputHoaOnThreshold As Network.Win.NumericPropertyEditor
    Friend WithEvents ogbOpenOutput As Network.Win.ObjectGroupBox
    Friend WithEvents ObjectFlowLayoutPanel2 As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents npeOpenOutputHoaOffThreshold As Network.Win.NumericPropertyEditor
    Friend WithEvents npeOpenOutputHoaOnThreshold As Network.Win.NumericPropertyEditor
    Friend WithEvents tpeCloseOutputName As Network.Win.TextPropertyEditor
    Friend WithEvents tpeOpenOutputName As Network.Win.TextPropertyEditor
End Class
End Namespace
