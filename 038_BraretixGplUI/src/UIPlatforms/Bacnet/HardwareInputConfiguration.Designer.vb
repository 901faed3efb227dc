Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HardwareInputConfiguration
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
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.tabHwInput = New System.Windows.Forms.TabControl()
        Me.tabConfiguration = New System.Windows.Forms.TabPage()
        Me.flpSettings = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.gbSelection = New Braretix.Network.Win.ObjectGroupBox()
        Me.ObjectFlowLayoutPanel5 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.peSignalType = New Braretix.Network.Win.EnumPropertyEditor()
        Me.peThermistorType = New Braretix.Network.Win.EnumPropertyEditor()
        Me.peSignalOffset = New Braretix.Network.Win.NumericPropertyEditor()
        Me.gbSignalConfiguration = New Braretix.Network.Win.ObjectGroupBox()
        Me.lblUnits = New System.Windows.Forms.Label()
        Me.lblSignalRange = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.peTransTableY1 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peTransTableY2 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.peTransTableX1 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peTransTableX2 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.lblSignal = New System.Windows.Forms.Label()
        Me.gbOutputConditionning = New Braretix.Network.Win.ObjectGroupBox()
        Me.ObjectFlowLayoutPanel2 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.peOffset = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peDefault = New Braretix.Network.Win.NumericPropertyEditor()
        Me.opOutputConditionning = New Braretix.Network.Win.ObjectPanel()
        Me.peEnumeration = New Braretix.Network.Win.EnumPropertyEditor()
        Me.lnkConfigure = New System.Windows.Forms.LinkLabel()
        Me.peDefaultState = New Braretix.Network.Win.EnumPropertyEditor()
        Me.gbOutOfRangeManagement = New Braretix.Network.Win.ObjectGroupBox()
        Me.ObjectFlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.bpeFastPulse = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.peOutOfRange = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.peMinimum = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peMaximum = New Braretix.Network.Win.NumericPropertyEditor()
        Me.gbFaultManagement = New Braretix.Network.Win.ObjectGroupBox()
        Me.ObjectFlowLayoutPanel4 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.peSignalFault = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.peSignalLowLimit = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peSignalHighLimit = New Braretix.Network.Win.NumericPropertyEditor()
        Me.gbOptions = New Braretix.Network.Win.ObjectGroupBox()
        Me.ObjectFlowLayoutPanel3 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.opOptions = New Braretix.Network.Win.ObjectPanel()
        Me.peOverride = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.peUseFilter = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.peReverseAction = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.peSmoothCurve = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.btnLookupTable = New System.Windows.Forms.Button()
        Me.peSignalInterpretation = New Braretix.Network.Win.EnumPropertyEditor()
        Me.tabBacnetProps = New System.Windows.Forms.TabPage()
        Me.peObjectUnit = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        Me.peCovIncrement = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peObjectName = New Braretix.Network.Win.TextPropertyEditor()
        Me.tabpAlarms = New System.Windows.Forms.TabPage()
        Me.Panel1.SuspendLayout()
        Me.tabHwInput.SuspendLayout()
        Me.tabConfiguration.SuspendLayout()
        Me.flpSettings.SuspendLayout()
        Me.gbSelection.SuspendLayout()
        Me.ObjectFlowLayoutPanel5.SuspendLayout()
        CType(Me.peSignalOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbSignalConfiguration.SuspendLayout()
        CType(Me.peTransTableY1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peTransTableY2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peTransTableX1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peTransTableX2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbOutputConditionning.SuspendLayout()
        Me.ObjectFlowLayoutPanel2.SuspendLayout()
        CType(Me.peOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peDefault, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.opOutputConditionning.SuspendLayout()
        Me.gbOutOfRangeManagement.SuspendLayout()
        Me.ObjectFlowLayoutPanel1.SuspendLayout()
        CType(Me.peMinimum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peMaximum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbFaultManagement.SuspendLayout()
        Me.ObjectFlowLayoutPanel4.SuspendLayout()
        CType(Me.peSignalLowLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peSignalHighLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbOptions.SuspendLayout()
        Me.ObjectFlowLayoutPanel3.SuspendLayout()
        Me.opOptions.SuspendLayout()
        Me.tabBacnetProps.SuspendLayout()
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 767)
        Me.Panel1.Size = New System.Drawing.Size(453, 38)
        Me.Panel1.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(348, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(267, 3)
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'tabHwInput
        '
        Me.tabHwInput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabHwInput.Controls.Add(Me.tabConfiguration)
        Me.tabHwInput.Controls.Add(Me.tabBacnetProps)
        Me.tabHwInput.Controls.Add(Me.tabpAlarms)
        Me.tabHwInput.Location = New System.Drawing.Point(12, 12)
        Me.tabHwInput.Name = "tabHwInput"
        Me.tabHwInput.SelectedIndex = 0
        Me.tabHwInput.Size = New System.Drawing.Size(429, 749)
        Me.tabHwInput.TabIndex = 0
        '
        'tabConfiguration
        '
        Me.tabConfiguration.Controls.Add(Me.flpSettings)
        Me.tabConfiguration.Controls.Add(Me.btnLookupTable)
        Me.tabConfiguration.Controls.Add(Me.peSignalInterpretation)
        Me.tabConfiguration.Location = New System.Drawing.Point(4, 22)
        Me.tabConfiguration.Name = "tabConfiguration"
        Me.tabConfiguration.Padding = New System.Windows.Forms.Padding(3)
        Me.tabConfiguration.Size = New System.Drawing.Size(421, 723)
        Me.tabConfiguration.TabIndex = 0
        Me.tabConfiguration.Text = "Configuration"
        Me.tabConfiguration.UseVisualStyleBackColor = True
        '
        'flpSettings
        '
        Me.flpSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flpSettings.Controls.Add(Me.gbSelection)
        Me.flpSettings.Controls.Add(Me.gbSignalConfiguration)
        Me.flpSettings.Controls.Add(Me.gbOutputConditionning)
        Me.flpSettings.Controls.Add(Me.gbOutOfRangeManagement)
        Me.flpSettings.Controls.Add(Me.gbFaultManagement)
        Me.flpSettings.Controls.Add(Me.gbOptions)
        Me.flpSettings.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpSettings.Location = New System.Drawing.Point(6, 36)
        Me.flpSettings.Name = "flpSettings"
        Me.flpSettings.Size = New System.Drawing.Size(409, 676)
        Me.flpSettings.TabIndex = 14
        '
        'gbSelection
        '
        Me.gbSelection.AutoSize = True
        Me.gbSelection.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.gbSelection.Controls.Add(Me.ObjectFlowLayoutPanel5)
        Me.gbSelection.Location = New System.Drawing.Point(3, 0)
        Me.gbSelection.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.gbSelection.Name = "gbSelection"
        Me.gbSelection.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.gbSelection.Size = New System.Drawing.Size(396, 103)
        Me.gbSelection.TabIndex = 0
        Me.gbSelection.TabStop = False
        Me.gbSelection.Text = "Selection"
        '
        'ObjectFlowLayoutPanel5
        '
        Me.ObjectFlowLayoutPanel5.AutoSize = True
        Me.ObjectFlowLayoutPanel5.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ObjectFlowLayoutPanel5.Controls.Add(Me.peSignalType)
        Me.ObjectFlowLayoutPanel5.Controls.Add(Me.peThermistorType)
        Me.ObjectFlowLayoutPanel5.Controls.Add(Me.peSignalOffset)
        Me.ObjectFlowLayoutPanel5.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.ObjectFlowLayoutPanel5.Location = New System.Drawing.Point(6, 14)
        Me.ObjectFlowLayoutPanel5.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.ObjectFlowLayoutPanel5.Name = "ObjectFlowLayoutPanel5"
        Me.ObjectFlowLayoutPanel5.Size = New System.Drawing.Size(384, 76)
        Me.ObjectFlowLayoutPanel5.TabIndex = 15
        '
        'peSignalType
        '
        Me.peSignalType.Location = New System.Drawing.Point(6, 0)
        Me.peSignalType.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.peSignalType.Name = "peSignalType"
        Me.peSignalType.ObjectQuery = "SignalType"
        Me.peSignalType.PropertyName = "Signal type:"
        Me.peSignalType.Size = New System.Drawing.Size(375, 25)
        Me.peSignalType.TabIndex = 0
        '
        'peThermistorType
        '
        Me.peThermistorType.Location = New System.Drawing.Point(6, 25)
        Me.peThermistorType.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.peThermistorType.Name = "peThermistorType"
        Me.peThermistorType.ObjectQuery = "ThermistorType"
        Me.peThermistorType.PropertyName = "Thermistor type:"
        Me.peThermistorType.Size = New System.Drawing.Size(375, 26)
        Me.peThermistorType.TabIndex = 1
        '
        'peSignalOffset
        '
        Me.peSignalOffset.Location = New System.Drawing.Point(6, 51)
        Me.peSignalOffset.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.peSignalOffset.MaximumValue = 0.0R
        Me.peSignalOffset.MinimumValue = 0.0R
        Me.peSignalOffset.Name = "peSignalOffset"
        Me.peSignalOffset.NumericFormat = "#,0"
        Me.peSignalOffset.ObjectQuery = "SignalOffset"
        Me.peSignalOffset.PropertyName = "Signal offset:"
        Me.peSignalOffset.Size = New System.Drawing.Size(375, 25)
        Me.peSignalOffset.TabIndex = 2
        Me.peSignalOffset.UnitsChangeable = False
        '
        'gbSignalConfiguration
        '
        Me.gbSignalConfiguration.AutoSize = True
        Me.gbSignalConfiguration.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.gbSignalConfiguration.Controls.Add(Me.lblUnits)
        Me.gbSignalConfiguration.Controls.Add(Me.lblSignalRange)
        Me.gbSignalConfiguration.Controls.Add(Me.Label4)
        Me.gbSignalConfiguration.Controls.Add(Me.peTransTableY1)
        Me.gbSignalConfiguration.Controls.Add(Me.peTransTableY2)
        Me.gbSignalConfiguration.Controls.Add(Me.Label2)
        Me.gbSignalConfiguration.Controls.Add(Me.Label1)
        Me.gbSignalConfiguration.Controls.Add(Me.peTransTableX1)
        Me.gbSignalConfiguration.Controls.Add(Me.peTransTableX2)
        Me.gbSignalConfiguration.Controls.Add(Me.lblSignal)
        Me.gbSignalConfiguration.Location = New System.Drawing.Point(3, 107)
        Me.gbSignalConfiguration.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.gbSignalConfiguration.Name = "gbSignalConfiguration"
        Me.gbSignalConfiguration.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.gbSignalConfiguration.Size = New System.Drawing.Size(396, 107)
        Me.gbSignalConfiguration.TabIndex = 1
        Me.gbSignalConfiguration.TabStop = False
        Me.gbSignalConfiguration.Text = "Signal Configuration"
        '
        'lblUnits
        '
        Me.lblUnits.Location = New System.Drawing.Point(237, 29)
        Me.lblUnits.Name = "lblUnits"
        Me.lblUnits.Size = New System.Drawing.Size(114, 13)
        Me.lblUnits.TabIndex = 19
        Me.lblUnits.Text = "Units"
        Me.lblUnits.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSignalRange
        '
        Me.lblSignalRange.Location = New System.Drawing.Point(95, 29)
        Me.lblSignalRange.Name = "lblSignalRange"
        Me.lblSignalRange.Size = New System.Drawing.Size(127, 13)
        Me.lblSignalRange.TabIndex = 18
        Me.lblSignalRange.Text = "Range"
        Me.lblSignalRange.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(275, 11)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "Output"
        '
        'peTransTableY1
        '
        Me.peTransTableY1.Location = New System.Drawing.Point(244, 44)
        Me.peTransTableY1.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peTransTableY1.MaximumValue = 3.4028234663852886E+38R
        Me.peTransTableY1.MinimumValue = -3.4028234663852886E+38R
        Me.peTransTableY1.Name = "peTransTableY1"
        Me.peTransTableY1.ObjectQuery = "LookupTable/Value/Entries(0)/YValue"
        Me.peTransTableY1.PropertyName = "Trans table X1:"
        Me.peTransTableY1.PropertyNameVisible = False
        Me.peTransTableY1.RangeVisible = False
        Me.peTransTableY1.Size = New System.Drawing.Size(146, 25)
        Me.peTransTableY1.TabIndex = 18
        Me.peTransTableY1.UnitsChangeable = False
        Me.peTransTableY1.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'peTransTableY2
        '
        Me.peTransTableY2.Location = New System.Drawing.Point(244, 69)
        Me.peTransTableY2.Margin = New System.Windows.Forms.Padding(6, 1, 3, 0)
        Me.peTransTableY2.MaximumValue = 3.4028234663852886E+38R
        Me.peTransTableY2.MinimumValue = -3.4028234663852886E+38R
        Me.peTransTableY2.Name = "peTransTableY2"
        Me.peTransTableY2.ObjectQuery = "LookupTable/Value/Entries(1)/YValue"
        Me.peTransTableY2.PropertyName = "Trans table X2:"
        Me.peTransTableY2.PropertyNameVisible = False
        Me.peTransTableY2.RangeVisible = False
        Me.peTransTableY2.Size = New System.Drawing.Size(146, 25)
        Me.peTransTableY2.TabIndex = 19
        Me.peTransTableY2.UnitsChangeable = False
        Me.peTransTableY2.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Maximum:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Minimum:"
        '
        'peTransTableX1
        '
        Me.peTransTableX1.Location = New System.Drawing.Point(106, 44)
        Me.peTransTableX1.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peTransTableX1.MaximumValue = 0R
        Me.peTransTableX1.MinimumValue = 0R
        Me.peTransTableX1.Name = "peTransTableX1"
        Me.peTransTableX1.NumericFormat = "#,0"
        Me.peTransTableX1.ObjectQuery = "LookupTable/Value/Entries(0)/XValue"
        Me.peTransTableX1.PropertyName = "Trans table X1:"
        Me.peTransTableX1.PropertyNameVisible = False
        Me.peTransTableX1.RangeVisible = False
        Me.peTransTableX1.Size = New System.Drawing.Size(129, 25)
        Me.peTransTableX1.TabIndex = 5
        Me.peTransTableX1.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'peTransTableX2
        '
        Me.peTransTableX2.Location = New System.Drawing.Point(106, 69)
        Me.peTransTableX2.Margin = New System.Windows.Forms.Padding(6, 1, 3, 0)
        Me.peTransTableX2.MaximumValue = 0R
        Me.peTransTableX2.MinimumValue = 0R
        Me.peTransTableX2.Name = "peTransTableX2"
        Me.peTransTableX2.NumericFormat = "#,0"
        Me.peTransTableX2.ObjectQuery = "LookupTable/Value/Entries(1)/XValue"
        Me.peTransTableX2.PropertyName = "Trans table X2:"
        Me.peTransTableX2.PropertyNameVisible = False
        Me.peTransTableX2.RangeVisible = False
        Me.peTransTableX2.Size = New System.Drawing.Size(129, 25)
        Me.peTransTableX2.TabIndex = 6
        Me.peTransTableX2.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'lblSignal
        '
        Me.lblSignal.AutoSize = True
        Me.lblSignal.Location = New System.Drawing.Point(141, 11)
        Me.lblSignal.Name = "lblSignal"
        Me.lblSignal.Size = New System.Drawing.Size(36, 13)
        Me.lblSignal.TabIndex = 17
        Me.lblSignal.Text = "Signal"
        '
        'gbOutputConditionning
        '
        Me.gbOutputConditionning.AutoSize = True
        Me.gbOutputConditionning.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.gbOutputConditionning.Controls.Add(Me.ObjectFlowLayoutPanel2)
        Me.gbOutputConditionning.Location = New System.Drawing.Point(3, 218)
        Me.gbOutputConditionning.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.gbOutputConditionning.Name = "gbOutputConditionning"
        Me.gbOutputConditionning.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.gbOutputConditionning.Size = New System.Drawing.Size(396, 131)
        Me.gbOutputConditionning.TabIndex = 2
        Me.gbOutputConditionning.TabStop = False
        Me.gbOutputConditionning.Text = "Output Configuration"
        '
        'ObjectFlowLayoutPanel2
        '
        Me.ObjectFlowLayoutPanel2.AutoSize = True
        Me.ObjectFlowLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ObjectFlowLayoutPanel2.Controls.Add(Me.peOffset)
        Me.ObjectFlowLayoutPanel2.Controls.Add(Me.peDefault)
        Me.ObjectFlowLayoutPanel2.Controls.Add(Me.opOutputConditionning)
        Me.ObjectFlowLayoutPanel2.Controls.Add(Me.peDefaultState)
        Me.ObjectFlowLayoutPanel2.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.ObjectFlowLayoutPanel2.Location = New System.Drawing.Point(6, 16)
        Me.ObjectFlowLayoutPanel2.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.ObjectFlowLayoutPanel2.Name = "ObjectFlowLayoutPanel2"
        Me.ObjectFlowLayoutPanel2.Size = New System.Drawing.Size(384, 102)
        Me.ObjectFlowLayoutPanel2.TabIndex = 19
        '
        'peOffset
        '
        Me.peOffset.Location = New System.Drawing.Point(6, 0)
        Me.peOffset.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.peOffset.MaximumValue = 3.4028234663852886E+38R
        Me.peOffset.MinimumValue = -3.4028234663852886E+38R
        Me.peOffset.Name = "peOffset"
        Me.peOffset.ObjectQuery = "Offset"
        Me.peOffset.PropertyName = "Offset:"
        Me.peOffset.RangeVisible = False
        Me.peOffset.Size = New System.Drawing.Size(375, 25)
        Me.peOffset.TabIndex = 0
        Me.peOffset.UnitsChangeable = False
        '
        'peDefault
        '
        Me.peDefault.Location = New System.Drawing.Point(6, 25)
        Me.peDefault.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.peDefault.MaximumValue = 3.4028234663852886E+38R
        Me.peDefault.MinimumValue = -3.4028234663852886E+38R
        Me.peDefault.Name = "peDefault"
        Me.peDefault.ObjectQuery = "Default"
        Me.peDefault.PropertyName = "Default value:"
        Me.peDefault.RangeVisible = False
        Me.peDefault.Size = New System.Drawing.Size(375, 25)
        Me.peDefault.TabIndex = 1
        Me.peDefault.UnitsChangeable = False
        '
        'opOutputConditionning
        '
        Me.opOutputConditionning.Controls.Add(Me.peEnumeration)
        Me.opOutputConditionning.Controls.Add(Me.lnkConfigure)
        Me.opOutputConditionning.Location = New System.Drawing.Point(6, 50)
        Me.opOutputConditionning.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.opOutputConditionning.Name = "opOutputConditionning"
        Me.opOutputConditionning.Size = New System.Drawing.Size(375, 27)
        Me.opOutputConditionning.TabIndex = 15
        '
        'peEnumeration
        '
        Me.peEnumeration.ControlContainerAutoAlign = Me.ObjectFlowLayoutPanel2
        Me.peEnumeration.EditingControlWidth = 190
        Me.peEnumeration.Location = New System.Drawing.Point(0, 0)
        Me.peEnumeration.Margin = New System.Windows.Forms.Padding(0)
        Me.peEnumeration.Name = "peEnumeration"
        Me.peEnumeration.ObjectQuery = "EnumID"
        Me.peEnumeration.PropertyName = "Enumeration:"
        Me.peEnumeration.Size = New System.Drawing.Size(296, 25)
        Me.peEnumeration.Sorted = True
        Me.peEnumeration.TabIndex = 0
        '
        'lnkConfigure
        '
        Me.lnkConfigure.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lnkConfigure.AutoSize = True
        Me.lnkConfigure.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkConfigure.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lnkConfigure.Location = New System.Drawing.Point(306, 4)
        Me.lnkConfigure.Name = "lnkConfigure"
        Me.lnkConfigure.Size = New System.Drawing.Size(59, 12)
        Me.lnkConfigure.TabIndex = 1
        Me.lnkConfigure.TabStop = True
        Me.lnkConfigure.Text = "Configure..."
        '
        'peDefaultState
        '
        Me.peDefaultState.Location = New System.Drawing.Point(6, 77)
        Me.peDefaultState.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.peDefaultState.Name = "peDefaultState"
        Me.peDefaultState.ObjectQuery = "Default"
        Me.peDefaultState.PropertyName = "Default state:"
        Me.peDefaultState.Size = New System.Drawing.Size(375, 25)
        Me.peDefaultState.TabIndex = 2
        '
        'gbOutOfRangeManagement
        '
        Me.gbOutOfRangeManagement.AutoSize = True
        Me.gbOutOfRangeManagement.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.gbOutOfRangeManagement.Controls.Add(Me.ObjectFlowLayoutPanel1)
        Me.gbOutOfRangeManagement.Location = New System.Drawing.Point(3, 353)
        Me.gbOutOfRangeManagement.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.gbOutOfRangeManagement.Name = "gbOutOfRangeManagement"
        Me.gbOutOfRangeManagement.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.gbOutOfRangeManagement.Size = New System.Drawing.Size(396, 132)
        Me.gbOutOfRangeManagement.TabIndex = 3
        Me.gbOutOfRangeManagement.TabStop = False
        Me.gbOutOfRangeManagement.Text = "Out Of Range Fault Management"
        '
        'ObjectFlowLayoutPanel1
        '
        Me.ObjectFlowLayoutPanel1.AutoSize = True
        Me.ObjectFlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        '
        'bpeFastPulse
        '
        Me.bpeFastPulse.EditingStyle = Braretix.Network.Win.BooleanEditingStyle.ComboBox
        Me.bpeFastPulse.Location = New System.Drawing.Point(6, 25)
        Me.bpeFastPulse.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.bpeFastPulse.Name = "bpeFastPulse"
        Me.bpeFastPulse.ObjectQuery = "FastPulseActive"
        Me.bpeFastPulse.OffText = "Internal"
        Me.bpeFastPulse.OnText = "External"
        Me.bpeFastPulse.PropertyName = "Supply type:"
        Me.bpeFastPulse.Size = New System.Drawing.Size(375, 25)
        Me.bpeFastPulse.TabIndex = 4
        '
        'ObjectFlowLayoutPanel1
        '
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peOutOfRange)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.bpeFastPulse)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peMinimum)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peMaximum)
        Me.ObjectFlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.ObjectFlowLayoutPanel1.Location = New System.Drawing.Point(6, 17)
        Me.ObjectFlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.ObjectFlowLayoutPanel1.Name = "ObjectFlowLayoutPanel1"
        Me.ObjectFlowLayoutPanel1.Size = New System.Drawing.Size(384, 102)
        Me.ObjectFlowLayoutPanel1.TabIndex = 15
        '
        'peOutOfRange
        '
        Me.peOutOfRange.Location = New System.Drawing.Point(6, 0)
        Me.peOutOfRange.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.peOutOfRange.Name = "peOutOfRange"
        Me.peOutOfRange.ObjectQuery = "Options/Value(3)"
        Me.peOutOfRange.PropertyName = "Check out of range:"
        Me.peOutOfRange.Size = New System.Drawing.Size(375, 25)
        Me.peOutOfRange.TabIndex = 0
        '
        'peMinimum
        '
        Me.peMinimum.Location = New System.Drawing.Point(6, 50)
        Me.peMinimum.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.peMinimum.MaximumValue = 3.4028234663852886E+38R
        Me.peMinimum.MinimumValue = -3.4028234663852886E+38R
        Me.peMinimum.Name = "peMinimum"
        Me.peMinimum.ObjectQuery = "Minimum"
        Me.peMinimum.PropertyName = "Output low limit:"
        Me.peMinimum.RangeVisible = False
        Me.peMinimum.Size = New System.Drawing.Size(375, 25)
        Me.peMinimum.TabIndex = 1
        Me.peMinimum.UnitsChangeable = False
        '
        'peMaximum
        '
        Me.peMaximum.Location = New System.Drawing.Point(6, 76)
        Me.peMaximum.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peMaximum.MaximumValue = 3.4028234663852886E+38R
        Me.peMaximum.MinimumValue = -3.4028234663852886E+38R
        Me.peMaximum.Name = "peMaximum"
        Me.peMaximum.ObjectQuery = "Maximum"
        Me.peMaximum.PropertyName = "Output high limit:"
        Me.peMaximum.RangeVisible = False
        Me.peMaximum.Size = New System.Drawing.Size(375, 25)
        Me.peMaximum.TabIndex = 2
        Me.peMaximum.UnitsChangeable = False
        '
        'gbFaultManagement
        '
        Me.gbFaultManagement.AutoSize = True
        Me.gbFaultManagement.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.gbFaultManagement.Controls.Add(Me.ObjectFlowLayoutPanel4)
        Me.gbFaultManagement.Location = New System.Drawing.Point(3, 489)
        Me.gbFaultManagement.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.gbFaultManagement.Name = "gbFaultManagement"
        Me.gbFaultManagement.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.gbFaultManagement.Size = New System.Drawing.Size(396, 104)
        Me.gbFaultManagement.TabIndex = 4
        Me.gbFaultManagement.TabStop = False
        Me.gbFaultManagement.Text = "Electrical Fault Management"
        '
        'ObjectFlowLayoutPanel4
        '
        Me.ObjectFlowLayoutPanel4.AutoSize = True
        Me.ObjectFlowLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ObjectFlowLayoutPanel4.Controls.Add(Me.peSignalFault)
        Me.ObjectFlowLayoutPanel4.Controls.Add(Me.peSignalLowLimit)
        Me.ObjectFlowLayoutPanel4.Controls.Add(Me.peSignalHighLimit)
        Me.ObjectFlowLayoutPanel4.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.ObjectFlowLayoutPanel4.Location = New System.Drawing.Point(6, 16)
        Me.ObjectFlowLayoutPanel4.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.ObjectFlowLayoutPanel4.Name = "ObjectFlowLayoutPanel4"
        Me.ObjectFlowLayoutPanel4.Size = New System.Drawing.Size(384, 75)
        Me.ObjectFlowLayoutPanel4.TabIndex = 21
        '
        'peSignalFault
        '
        Me.peSignalFault.Location = New System.Drawing.Point(6, 0)
        Me.peSignalFault.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.peSignalFault.Name = "peSignalFault"
        Me.peSignalFault.ObjectQuery = "Options/Value(4)"
        Me.peSignalFault.PropertyName = "Check signal fault:"
        Me.peSignalFault.Size = New System.Drawing.Size(375, 25)
        Me.peSignalFault.TabIndex = 0
        '
        'peSignalLowLimit
        '
        Me.peSignalLowLimit.Location = New System.Drawing.Point(6, 25)
        Me.peSignalLowLimit.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.peSignalLowLimit.MaximumValue = 0R
        Me.peSignalLowLimit.MinimumValue = 0R
        Me.peSignalLowLimit.Name = "peSignalLowLimit"
        Me.peSignalLowLimit.ObjectQuery = "SignalLowLimit"
        Me.peSignalLowLimit.PropertyName = "Signal low limit:"
        Me.peSignalLowLimit.Size = New System.Drawing.Size(375, 25)
        Me.peSignalLowLimit.TabIndex = 1
        Me.peSignalLowLimit.UnitsChangeable = False
        '
        'peSignalHighLimit
        '
        Me.peSignalHighLimit.Location = New System.Drawing.Point(6, 50)
        Me.peSignalHighLimit.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.peSignalHighLimit.MaximumValue = 0R
        Me.peSignalHighLimit.MinimumValue = 0R
        Me.peSignalHighLimit.Name = "peSignalHighLimit"
        Me.peSignalHighLimit.NumericFormat = "#,0"
        Me.peSignalHighLimit.ObjectQuery = "SignalHighLimit"
        Me.peSignalHighLimit.PropertyName = "Signal high limit:"
        Me.peSignalHighLimit.Size = New System.Drawing.Size(375, 25)
        Me.peSignalHighLimit.TabIndex = 2
        Me.peSignalHighLimit.UnitsChangeable = False
        '
        'gbOptions
        '
        Me.gbOptions.AutoSize = True
        Me.gbOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.gbOptions.Controls.Add(Me.ObjectFlowLayoutPanel3)
        Me.gbOptions.Location = New System.Drawing.Point(405, 1)
        Me.gbOptions.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.gbOptions.Name = "gbOptions"
        Me.gbOptions.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.gbOptions.Size = New System.Drawing.Size(396, 102)
        Me.gbOptions.TabIndex = 5
        Me.gbOptions.TabStop = False
        Me.gbOptions.Text = "Options"
        '
        'ObjectFlowLayoutPanel3
        '
        Me.ObjectFlowLayoutPanel3.AutoSize = True
        Me.ObjectFlowLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ObjectFlowLayoutPanel3.Controls.Add(Me.opOptions)
        Me.ObjectFlowLayoutPanel3.Controls.Add(Me.peReverseAction)
        Me.ObjectFlowLayoutPanel3.Controls.Add(Me.peSmoothCurve)
        Me.ObjectFlowLayoutPanel3.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.ObjectFlowLayoutPanel3.Location = New System.Drawing.Point(6, 16)
        Me.ObjectFlowLayoutPanel3.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.ObjectFlowLayoutPanel3.Name = "ObjectFlowLayoutPanel3"
        Me.ObjectFlowLayoutPanel3.Size = New System.Drawing.Size(384, 73)
        Me.ObjectFlowLayoutPanel3.TabIndex = 20
        '
        'opOptions
        '
        Me.opOptions.Controls.Add(Me.peOverride)
        Me.opOptions.Controls.Add(Me.peUseFilter)
        Me.opOptions.Location = New System.Drawing.Point(6, 0)
        Me.opOptions.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.opOptions.Name = "opOptions"
        Me.opOptions.Size = New System.Drawing.Size(375, 24)
        Me.opOptions.TabIndex = 15
        '
        'peOverride
        '
        Me.peOverride.Location = New System.Drawing.Point(194, 0)
        Me.peOverride.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peOverride.Name = "peOverride"
        Me.peOverride.ObjectQuery = "Options/Value(2)"
        Me.peOverride.PropertyName = "Use override:"
        Me.peOverride.Size = New System.Drawing.Size(159, 24)
        Me.peOverride.TabIndex = 1
        '
        'peUseFilter
        '
        Me.peUseFilter.DesignEditingControlsLeftOffset = 100
        Me.peUseFilter.Location = New System.Drawing.Point(0, 0)
        Me.peUseFilter.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peUseFilter.Name = "peUseFilter"
        Me.peUseFilter.ObjectQuery = "Options/Value(1)"
        Me.peUseFilter.PropertyName = "Use filter:"
        Me.peUseFilter.Size = New System.Drawing.Size(119, 24)
        Me.peUseFilter.TabIndex = 0
        '
        'peReverseAction
        '
        Me.peReverseAction.DesignEditingControlsLeftOffset = 100
        Me.peReverseAction.Location = New System.Drawing.Point(6, 24)
        Me.peReverseAction.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.peReverseAction.Name = "peReverseAction"
        Me.peReverseAction.ObjectQuery = "Options/Value(0)"
        Me.peReverseAction.PropertyName = "Reverse action:"
        Me.peReverseAction.Size = New System.Drawing.Size(375, 25)
        Me.peReverseAction.TabIndex = 0
        '
        'peSmoothCurve
        '
        Me.peSmoothCurve.DesignEditingControlsLeftOffset = 100
        Me.peSmoothCurve.Location = New System.Drawing.Point(6, 49)
        Me.peSmoothCurve.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.peSmoothCurve.Name = "peSmoothCurve"
        Me.peSmoothCurve.ObjectQuery = "Options/Value(5)"
        Me.peSmoothCurve.PropertyName = "Smooth curve:"
        Me.peSmoothCurve.Size = New System.Drawing.Size(119, 24)
        Me.peSmoothCurve.TabIndex = 1
        '
        'btnLookupTable
        '
        Me.btnLookupTable.Location = New System.Drawing.Point(266, 9)
        Me.btnLookupTable.Margin = New System.Windows.Forms.Padding(6, 2, 3, 2)
        Me.btnLookupTable.Name = "btnLookupTable"
        Me.btnLookupTable.Size = New System.Drawing.Size(27, 23)
        Me.btnLookupTable.TabIndex = 0
        Me.btnLookupTable.Text = "..."
        Me.btnLookupTable.UseVisualStyleBackColor = True
        '
        'peSignalInterpretation
        '
        Me.peSignalInterpretation.Location = New System.Drawing.Point(6, 8)
        Me.peSignalInterpretation.Margin = New System.Windows.Forms.Padding(6, 1, 3, 0)
        Me.peSignalInterpretation.Name = "peSignalInterpretation"
        Me.peSignalInterpretation.ObjectQuery = "SignalInterpretation"
        Me.peSignalInterpretation.PropertyName = "Signal interpretation:"
        Me.peSignalInterpretation.Size = New System.Drawing.Size(287, 25)
        Me.peSignalInterpretation.TabIndex = 0
        '
        'tabBacnetProps
        '
        Me.tabBacnetProps.Controls.Add(Me.peObjectUnit)
        Me.tabBacnetProps.Controls.Add(Me.peCovIncrement)
        Me.tabBacnetProps.Controls.Add(Me.peCovMinSendTime)
        Me.tabBacnetProps.Controls.Add(Me.peCovPeriod)
        Me.tabBacnetProps.Controls.Add(Me.peObjectName)
        Me.tabBacnetProps.Location = New System.Drawing.Point(4, 22)
        Me.tabBacnetProps.Name = "tabBacnetProps"
        Me.tabBacnetProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBacnetProps.Size = New System.Drawing.Size(421, 723)
        Me.tabBacnetProps.TabIndex = 1
        Me.tabBacnetProps.Text = "BACnet Properties"
        Me.tabBacnetProps.UseVisualStyleBackColor = True
        '
        'peObjectUnit
        '
        Me.peObjectUnit.Location = New System.Drawing.Point(7, 39)
        Me.peObjectUnit.Name = "peObjectUnit"
        Me.peObjectUnit.ObjectQuery = "ObjectUnit"
        Me.peObjectUnit.PropertyName = "Object unit:"
        Me.peObjectUnit.Size = New System.Drawing.Size(408, 25)
        Me.peObjectUnit.TabIndex = 22
        Me.peObjectUnit.UnitsDisplayMode = Braretix.Gpl.UI.UIPlatforms.Bacnet.UnitNameModeDisplay.ShortName
        '
        'peCovIncrement
        '
        Me.peCovIncrement.Location = New System.Drawing.Point(6, 121)
        Me.peCovIncrement.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovIncrement.MaximumValue = 3.4028234663852886E+38R
        Me.peCovIncrement.MinimumValue = -3.4028234663852886E+38R
        Me.peCovIncrement.Name = "peCovIncrement"
        Me.peCovIncrement.ObjectQuery = "CovIncrement"
        Me.peCovIncrement.PropertyName = "COV increment:"
        Me.peCovIncrement.RangeVisible = False
        Me.peCovIncrement.Size = New System.Drawing.Size(395, 25)
        Me.peCovIncrement.TabIndex = 25
        Me.peCovIncrement.UnitsChangeable = False
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.Location = New System.Drawing.Point(6, 67)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovMinSendTime.MaximumValue = 65535.0R
        Me.peCovMinSendTime.MinimumValue = 0R
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "COV min send time:"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(395, 25)
        Me.peCovMinSendTime.TabIndex = 23
        Me.peCovMinSendTime.UnitsChangeable = False
        '
        'peCovPeriod
        '
        Me.peCovPeriod.Location = New System.Drawing.Point(6, 94)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriod.MaximumValue = 65535.0R
        Me.peCovPeriod.MinimumValue = 0R
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "CovPeriod"
        Me.peCovPeriod.PropertyName = "COV max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(395, 25)
        Me.peCovPeriod.TabIndex = 24
        Me.peCovPeriod.UnitsChangeable = False
        '
        'peObjectName
        '
        Me.peObjectName.Location = New System.Drawing.Point(6, 12)
        Me.peObjectName.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peObjectName.MaxLength = 32
        Me.peObjectName.Name = "peObjectName"
        Me.peObjectName.ObjectQuery = "ObjectName"
        Me.peObjectName.PropertyName = "Object name:"
        Me.peObjectName.Size = New System.Drawing.Size(395, 25)
        Me.peObjectName.TabIndex = 21
        '
        'tabpAlarms
        '
        Me.tabpAlarms.Location = New System.Drawing.Point(4, 22)
        Me.tabpAlarms.Name = "tabpAlarms"
        Me.tabpAlarms.Padding = New System.Windows.Forms.Padding(3)
        Me.tabpAlarms.Size = New System.Drawing.Size(421, 723)
        Me.tabpAlarms.TabIndex = 3
        Me.tabpAlarms.Text = "Alarms"
        Me.tabpAlarms.UseVisualStyleBackColor = True
        '
        'HardwareInputConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(453, 805)
        Me.Controls.Add(Me.tabHwInput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "963")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "HardwareInputConfiguration"
        Me.Text = "Hardware Input Configuration"
        Me.Controls.SetChildIndex(Me.tabHwInput, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tabHwInput.ResumeLayout(False)
        Me.tabConfiguration.ResumeLayout(False)
        Me.flpSettings.ResumeLayout(False)
        Me.flpSettings.PerformLayout()
        Me.gbSelection.ResumeLayout(False)
        Me.gbSelection.PerformLayout()
        Me.ObjectFlowLayoutPanel5.ResumeLayout(False)
        CType(Me.peSignalOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbSignalConfiguration.ResumeLayout(False)
        Me.gbSignalConfiguration.PerformLayout()
        CType(Me.peTransTableY1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peTransTableY2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peTransTableX1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peTransTableX2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbOutputConditionning.ResumeLayout(False)
        Me.gbOutputConditionning.PerformLayout()
        Me.ObjectFlowLayoutPanel2.ResumeLayout(False)
        CType(Me.peOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peDefault, System.ComponentModel.ISupportInitialize).EndInit()
        Me.opOutputConditionning.ResumeLayout(False)
        Me.opOutputConditionning.PerformLayout()
        Me.gbOutOfRangeManagement.ResumeLayout(False)
        Me.gbOutOfRangeManagement.PerformLayout()
        Me.ObjectFlowLayoutPanel1.ResumeLayout(False)
        CType(Me.peMinimum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peMaximum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbFaultManagement.ResumeLayout(False)
        Me.gbFaultManagement.PerformLayout()
        Me.ObjectFlowLayoutPanel4.ResumeLayout(False)
        CType(Me.peSignalLowLimit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peSignalHighLimit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbOptions.ResumeLayout(False)
        Me.gbOptions.PerformLayout()
        Me.ObjectFlowLayoutPanel3.ResumeLayout(False)
        Me.opOptions.ResumeLayout(False)
        Me.tabBacnetProps.ResumeLayout(False)
        CType(Me.peCovIncrement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents peMinimum As Network.Win.NumericPropertyEditor
    Friend WithEvents peUseFilter As Network.Win.BooleanPropertyEditor
    Friend WithEvents peReverseAction As Network.Win.BooleanPropertyEditor
    Friend WithEvents peMaximum As Network.Win.NumericPropertyEditor
    Friend WithEvents peOffset As Network.Win.NumericPropertyEditor
    Friend WithEvents peDefault As Network.Win.NumericPropertyEditor
    Friend WithEvents flpSettings As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents btnLookupTable As System.Windows.Forms.Button
    Friend WithEvents peSignalOffset As Network.Win.NumericPropertyEditor
    Friend WithEvents peSignalLowLimit As Network.Win.NumericPropertyEditor
    Friend WithEvents peSignalHighLimit As Network.Win.NumericPropertyEditor
    Friend WithEvents peOverride As Network.Win.BooleanPropertyEditor
    Friend WithEvents peOutOfRange As Network.Win.BooleanPropertyEditor
    Friend WithEvents peSignalFault As Network.Win.BooleanPropertyEditor
    Friend WithEvents peSignalType As Network.Win.EnumPropertyEditor
    Friend WithEvents tabHwInput As System.Windows.Forms.TabControl
    Friend WithEvents tabConfiguration As System.Windows.Forms.TabPage
    Friend WithEvents tabBacnetProps As System.Windows.Forms.TabPage
    Friend WithEvents peCovIncrement As Network.Win.NumericPropertyEditor
    Friend WithEvents peCovMinSendTime As Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Network.Win.NumericPropertyEditor
    Friend WithEvents peObjectName As Network.Win.TextPropertyEditor
    Friend WithEvents peThermistorType As Network.Win.EnumPropertyEditor
    Friend WithEvents peObjectUnit As BacnetUnitPropertyEditor
    Friend WithEvents peSignalInterpretation As Network.Win.EnumPropertyEditor
    Friend WithEvents gbOutOfRangeManagement As Network.Win.ObjectGroupBox
    Friend WithEvents gbFaultManagement As Network.Win.ObjectGroupBox
    Friend WithEvents gbSignalConfiguration As Network.Win.ObjectGroupBox
    Friend WithEvents peTransTableX1 As Network.Win.NumericPropertyEditor
    Friend WithEvents peTransTableX2 As Network.Win.NumericPropertyEditor
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents peTransTableY1 As Network.Win.NumericPropertyEditor
    Friend WithEvents peTransTableY2 As Network.Win.NumericPropertyEditor
    Friend WithEvents lblSignal As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents gbSelection As Network.Win.ObjectGroupBox
    Friend WithEvents gbOptions As Network.Win.ObjectGroupBox
    Friend WithEvents ObjectFlowLayoutPanel1 As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents ObjectFlowLayoutPanel2 As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents ObjectFlowLayoutPanel3 As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents gbOutputConditionning As Network.Win.ObjectGroupBox
    Friend WithEvents ObjectFlowLayoutPanel4 As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents ObjectFlowLayoutPanel5 As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents peEnumeration As Network.Win.EnumPropertyEditor
    Friend WithEvents lnkConfigure As LinkLabel
    Friend WithEvents opOutputConditionning As Network.Win.ObjectPanel
    Friend WithEvents lblSignalRange As Label
    Friend WithEvents opOptions As Network.Win.ObjectPanel
    Friend WithEvents peDefaultState As Network.Win.EnumPropertyEditor
    Friend WithEvents lblUnits As Label
    Friend WithEvents peSmoothCurve As Network.Win.BooleanPropertyEditor
    Friend WithEvents bpeFastPulse As Network.Win.BooleanPropertyEditor
    Friend WithEvents tabpAlarms As TabPage
End Class
End Namespace
