Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BacnetSmartButtonConfiguration
    Inherits Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetResourceConfiguration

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

    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.tabSmartButton = New System.Windows.Forms.TabControl()
        Me.tabTemperature = New System.Windows.Forms.TabPage()
        Me.ogbTempBacnetProps = New Braretix.Network.Win.ObjectGroupBox()
        Me.BacnetUnitPropertyEditor1 = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        Me.NumericPropertyEditor1 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor2 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor3 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.TextPropertyEditor1 = New Braretix.Network.Win.TextPropertyEditor()
        Me.ogbTempConfiguration = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeOffset = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeSetpointMin = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeSetpointMax = New Braretix.Network.Win.NumericPropertyEditor()
        Me.tabDigitalInput1 = New System.Windows.Forms.TabPage()
        Me.ObjectGroupBox5 = New Braretix.Network.Win.ObjectGroupBox()
        Me.BooleanPropertyEditor5 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.ObjectGroupBox1 = New Braretix.Network.Win.ObjectGroupBox()
        Me.NumericPropertyEditor5 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor6 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.TextPropertyEditor2 = New Braretix.Network.Win.TextPropertyEditor()
        Me.tabDigitalInput2 = New System.Windows.Forms.TabPage()
        Me.ObjectGroupBox6 = New Braretix.Network.Win.ObjectGroupBox()
        Me.BooleanPropertyEditor1 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.ObjectGroupBox2 = New Braretix.Network.Win.ObjectGroupBox()
        Me.NumericPropertyEditor8 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor9 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.TextPropertyEditor3 = New Braretix.Network.Win.TextPropertyEditor()
        Me.tabDigitalInput3 = New System.Windows.Forms.TabPage()
        Me.ObjectGroupBox7 = New Braretix.Network.Win.ObjectGroupBox()
        Me.BooleanPropertyEditor2 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.ObjectGroupBox3 = New Braretix.Network.Win.ObjectGroupBox()
        Me.NumericPropertyEditor11 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor12 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.TextPropertyEditor4 = New Braretix.Network.Win.TextPropertyEditor()
        Me.tabDigitalInput4 = New System.Windows.Forms.TabPage()
        Me.ObjectGroupBox8 = New Braretix.Network.Win.ObjectGroupBox()
        Me.BooleanPropertyEditor3 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.ObjectGroupBox4 = New Braretix.Network.Win.ObjectGroupBox()
        Me.NumericPropertyEditor14 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor15 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.TextPropertyEditor5 = New Braretix.Network.Win.TextPropertyEditor()
        Me.Panel1.SuspendLayout()
        Me.tabSmartButton.SuspendLayout()
        Me.tabTemperature.SuspendLayout()
        Me.ogbTempBacnetProps.SuspendLayout()
        CType(Me.NumericPropertyEditor1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbTempConfiguration.SuspendLayout()
        CType(Me.npeOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeSetpointMin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeSetpointMax, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabDigitalInput1.SuspendLayout()
        Me.ObjectGroupBox5.SuspendLayout()
        Me.ObjectGroupBox1.SuspendLayout()
        CType(Me.NumericPropertyEditor5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabDigitalInput2.SuspendLayout()
        Me.ObjectGroupBox6.SuspendLayout()
        Me.ObjectGroupBox2.SuspendLayout()
        CType(Me.NumericPropertyEditor8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor9, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabDigitalInput3.SuspendLayout()
        Me.ObjectGroupBox7.SuspendLayout()
        Me.ObjectGroupBox3.SuspendLayout()
        CType(Me.NumericPropertyEditor11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor12, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabDigitalInput4.SuspendLayout()
        Me.ObjectGroupBox8.SuspendLayout()
        Me.ObjectGroupBox4.SuspendLayout()
        CType(Me.NumericPropertyEditor14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor15, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 353)
        Me.Panel1.Size = New System.Drawing.Size(441, 38)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(353, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(272, 3)
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'tabSmartButton
        '
        Me.tabSmartButton.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabSmartButton.Controls.Add(Me.tabTemperature)
        Me.tabSmartButton.Controls.Add(Me.tabDigitalInput1)
        Me.tabSmartButton.Controls.Add(Me.tabDigitalInput2)
        Me.tabSmartButton.Controls.Add(Me.tabDigitalInput3)
        Me.tabSmartButton.Controls.Add(Me.tabDigitalInput4)
        Me.tabSmartButton.Location = New System.Drawing.Point(12, 12)
        Me.tabSmartButton.Name = "tabSmartButton"
        Me.tabSmartButton.SelectedIndex = 0
        Me.tabSmartButton.Size = New System.Drawing.Size(417, 335)
        Me.tabSmartButton.TabIndex = 1
        '
        'tabTemperature
        '
        Me.tabTemperature.Controls.Add(Me.ogbTempBacnetProps)
        Me.tabTemperature.Controls.Add(Me.ogbTempConfiguration)
        Me.tabTemperature.Location = New System.Drawing.Point(4, 22)
        Me.tabTemperature.Name = "tabTemperature"
        Me.tabTemperature.Padding = New System.Windows.Forms.Padding(3)
        Me.tabTemperature.Size = New System.Drawing.Size(409, 309)
        Me.tabTemperature.TabIndex = 2
        Me.tabTemperature.Text = "Temperature"
        Me.tabTemperature.UseVisualStyleBackColor = True
        '
        'ogbTempBacnetProps
        '
        Me.ogbTempBacnetProps.Controls.Add(Me.BacnetUnitPropertyEditor1)
        Me.ogbTempBacnetProps.Controls.Add(Me.NumericPropertyEditor1)
        Me.ogbTempBacnetProps.Controls.Add(Me.NumericPropertyEditor2)
        Me.ogbTempBacnetProps.Controls.Add(Me.NumericPropertyEditor3)
        Me.ogbTempBacnetProps.Controls.Add(Me.TextPropertyEditor1)
        Me.ogbTempBacnetProps.Location = New System.Drawing.Point(9, 129)
        Me.ogbTempBacnetProps.Name = "ogbTempBacnetProps"
        Me.ogbTempBacnetProps.Size = New System.Drawing.Size(390, 170)
        Me.ogbTempBacnetProps.TabIndex = 13
        Me.ogbTempBacnetProps.TabStop = False
        Me.ogbTempBacnetProps.Text = "BACnet Properties"
        '
        'BacnetUnitPropertyEditor1
        '
        Me.BacnetUnitPropertyEditor1.Location = New System.Drawing.Point(10, 48)
        Me.BacnetUnitPropertyEditor1.Name = "BacnetUnitPropertyEditor1"
        Me.BacnetUnitPropertyEditor1.ObjectQuery = "GetTemperatureObjectResource()/ObjectUnit"
        Me.BacnetUnitPropertyEditor1.PropertyName = "Object unit:"
        Me.BacnetUnitPropertyEditor1.Size = New System.Drawing.Size(374, 25)
        Me.BacnetUnitPropertyEditor1.TabIndex = 11
        Me.BacnetUnitPropertyEditor1.UnitsDisplayMode = UnitNameModeDisplay.ShortName
        '
        'NumericPropertyEditor1
        '
        Me.NumericPropertyEditor1.Location = New System.Drawing.Point(10, 131)
        Me.NumericPropertyEditor1.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor1.MaximumValue = 1000000.0R
        Me.NumericPropertyEditor1.MinimumValue = -1000000.0R
        Me.NumericPropertyEditor1.Name = "NumericPropertyEditor1"
        Me.NumericPropertyEditor1.ObjectQuery = "GetTemperatureObjectResource()/CovIncrement"
        Me.NumericPropertyEditor1.PropertyName = "COV increment:"
        Me.NumericPropertyEditor1.RangeVisible = False
        Me.NumericPropertyEditor1.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor1.TabIndex = 14
        Me.NumericPropertyEditor1.UnitsChangeable = False
        '
        'NumericPropertyEditor2
        '
        Me.NumericPropertyEditor2.Location = New System.Drawing.Point(10, 77)
        Me.NumericPropertyEditor2.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor2.MaximumValue = 65535.0R
        Me.NumericPropertyEditor2.MinimumValue = 0.0R
        Me.NumericPropertyEditor2.Name = "NumericPropertyEditor2"
        Me.NumericPropertyEditor2.ObjectQuery = "GetTemperatureObjectResource()/CovMinSendTime"
        Me.NumericPropertyEditor2.PropertyName = "COV min send time"
        Me.NumericPropertyEditor2.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor2.TabIndex = 12
        Me.NumericPropertyEditor2.UnitsChangeable = False
        '
        'NumericPropertyEditor3
        '
        Me.NumericPropertyEditor3.Location = New System.Drawing.Point(10, 104)
        Me.NumericPropertyEditor3.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor3.MaximumValue = 65535.0R
        Me.NumericPropertyEditor3.MinimumValue = 0.0R
        Me.NumericPropertyEditor3.Name = "NumericPropertyEditor3"
        Me.NumericPropertyEditor3.ObjectQuery = "GetTemperatureObjectResource()/CovPeriod"
        Me.NumericPropertyEditor3.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor3.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor3.TabIndex = 13
        Me.NumericPropertyEditor3.UnitsChangeable = False
        '
        'TextPropertyEditor1
        '
        Me.TextPropertyEditor1.Location = New System.Drawing.Point(10, 21)
        Me.TextPropertyEditor1.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor1.MaxLength = 32
        Me.TextPropertyEditor1.Name = "TextPropertyEditor1"
        Me.TextPropertyEditor1.ObjectQuery = "GetTemperatureObjectResource()/ObjectName"
        Me.TextPropertyEditor1.PropertyName = "Object name:"
        Me.TextPropertyEditor1.Size = New System.Drawing.Size(374, 25)
        Me.TextPropertyEditor1.TabIndex = 10
        '
        'ogbTempConfiguration
        '
        Me.ogbTempConfiguration.Controls.Add(Me.npeOffset)
        Me.ogbTempConfiguration.Controls.Add(Me.npeSetpointMin)
        Me.ogbTempConfiguration.Controls.Add(Me.npeSetpointMax)
        Me.ogbTempConfiguration.Location = New System.Drawing.Point(9, 9)
        Me.ogbTempConfiguration.Name = "ogbTempConfiguration"
        Me.ogbTempConfiguration.Size = New System.Drawing.Size(390, 114)
        Me.ogbTempConfiguration.TabIndex = 12
        Me.ogbTempConfiguration.TabStop = False
        Me.ogbTempConfiguration.Text = "Configuration"
        '
        'npeOffset
        '
        Me.npeOffset.Location = New System.Drawing.Point(11, 21)
        Me.npeOffset.MaximumValue = 3.4028234663852886E+38R
        Me.npeOffset.MinimumValue = -3.4028234663852886E+38R
        Me.npeOffset.Name = "npeOffset"
        Me.npeOffset.ObjectQuery = "Offset"
        Me.npeOffset.PropertyName = "Temperature offset:"
        Me.npeOffset.RangeVisible = False
        Me.npeOffset.Size = New System.Drawing.Size(373, 23)
        Me.npeOffset.TabIndex = 1
        Me.npeOffset.UnitsChangeable = False
        '
        'npeSetpointMin
        '
        Me.npeSetpointMin.Location = New System.Drawing.Point(11, 48)
        Me.npeSetpointMin.MaximumValue = 0R
        Me.npeSetpointMin.MinimumValue = -10R
        Me.npeSetpointMin.Name = "npeSetpointMin"
        Me.npeSetpointMin.ObjectQuery = "SetpointMinValue"
        Me.npeSetpointMin.PropertyName = "Setpoint min range:"
        Me.npeSetpointMin.Size = New System.Drawing.Size(373, 23)
        Me.npeSetpointMin.TabIndex = 6
        Me.npeSetpointMin.UnitsChangeable = False
        '
        'npeSetpointMax
        '
        Me.npeSetpointMax.Location = New System.Drawing.Point(11, 75)
        Me.npeSetpointMax.MaximumValue = 10R
        Me.npeSetpointMax.MinimumValue = 0R
        Me.npeSetpointMax.Name = "npeSetpointMax"
        Me.npeSetpointMax.ObjectQuery = "SetpointMaxValue"
        Me.npeSetpointMax.PropertyName = "Setpoint max range:"
        Me.npeSetpointMax.Size = New System.Drawing.Size(373, 23)
        Me.npeSetpointMax.TabIndex = 7
        Me.npeSetpointMax.UnitsChangeable = False
        '
        'tabDigitalInput1
        '
        Me.tabDigitalInput1.Controls.Add(Me.ObjectGroupBox5)
        Me.tabDigitalInput1.Controls.Add(Me.ObjectGroupBox1)
        Me.tabDigitalInput1.Location = New System.Drawing.Point(4, 22)
        Me.tabDigitalInput1.Name = "tabDigitalInput1"
        Me.tabDigitalInput1.Padding = New System.Windows.Forms.Padding(3)
        Me.tabDigitalInput1.Size = New System.Drawing.Size(409, 309)
        Me.tabDigitalInput1.TabIndex = 1
        Me.tabDigitalInput1.Text = "Digital Input 1"
        Me.tabDigitalInput1.UseVisualStyleBackColor = True
        '
        'ObjectGroupBox5
        '
        Me.ObjectGroupBox5.Controls.Add(Me.BooleanPropertyEditor5)
        Me.ObjectGroupBox5.Location = New System.Drawing.Point(9, 9)
        Me.ObjectGroupBox5.Name = "ObjectGroupBox5"
        Me.ObjectGroupBox5.Size = New System.Drawing.Size(390, 56)
        Me.ObjectGroupBox5.TabIndex = 16
        Me.ObjectGroupBox5.TabStop = False
        Me.ObjectGroupBox5.Text = "Configuration"
        '
        'BooleanPropertyEditor5
        '
        Me.BooleanPropertyEditor5.DesignEditingControlsLeftOffset = 122
        Me.BooleanPropertyEditor5.Location = New System.Drawing.Point(10, 21)
        Me.BooleanPropertyEditor5.Name = "BooleanPropertyEditor5"
        Me.BooleanPropertyEditor5.ObjectQuery = "Options/Value(0)"
        Me.BooleanPropertyEditor5.PropertyName = "Reverse action"
        Me.BooleanPropertyEditor5.Size = New System.Drawing.Size(320, 23)
        Me.BooleanPropertyEditor5.TabIndex = 15
        '
        'ObjectGroupBox1
        '
        Me.ObjectGroupBox1.Controls.Add(Me.NumericPropertyEditor5)
        Me.ObjectGroupBox1.Controls.Add(Me.NumericPropertyEditor6)
        Me.ObjectGroupBox1.Controls.Add(Me.TextPropertyEditor2)
        Me.ObjectGroupBox1.Location = New System.Drawing.Point(9, 71)
        Me.ObjectGroupBox1.Name = "ObjectGroupBox1"
        Me.ObjectGroupBox1.Size = New System.Drawing.Size(390, 114)
        Me.ObjectGroupBox1.TabIndex = 14
        Me.ObjectGroupBox1.TabStop = False
        Me.ObjectGroupBox1.Text = "BACnet Properties"
        '
        'NumericPropertyEditor5
        '
        Me.NumericPropertyEditor5.Location = New System.Drawing.Point(10, 48)
        Me.NumericPropertyEditor5.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor5.MaximumValue = 65535.0R
        Me.NumericPropertyEditor5.MinimumValue = 0.0R
        Me.NumericPropertyEditor5.Name = "NumericPropertyEditor5"
        Me.NumericPropertyEditor5.ObjectQuery = "GetDigitalInput1ObjectResource()/CovMinSendTime"
        Me.NumericPropertyEditor5.PropertyName = "COV min send time"
        Me.NumericPropertyEditor5.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor5.TabIndex = 12
        Me.NumericPropertyEditor5.UnitsChangeable = False
        '
        'NumericPropertyEditor6
        '
        Me.NumericPropertyEditor6.Location = New System.Drawing.Point(10, 75)
        Me.NumericPropertyEditor6.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor6.MaximumValue = 65535.0R
        Me.NumericPropertyEditor6.MinimumValue = 0.0R
        Me.NumericPropertyEditor6.Name = "NumericPropertyEditor6"
        Me.NumericPropertyEditor6.ObjectQuery = "GetDigitalInput1ObjectResource()/CovPeriod"
        Me.NumericPropertyEditor6.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor6.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor6.TabIndex = 13
        Me.NumericPropertyEditor6.UnitsChangeable = False
        '
        'TextPropertyEditor2
        '
        Me.TextPropertyEditor2.Location = New System.Drawing.Point(10, 21)
        Me.TextPropertyEditor2.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor2.MaxLength = 32
        Me.TextPropertyEditor2.Name = "TextPropertyEditor2"
        Me.TextPropertyEditor2.ObjectQuery = "GetDigitalInput1ObjectResource()/ObjectName"
        Me.TextPropertyEditor2.PropertyName = "Object name:"
        Me.TextPropertyEditor2.Size = New System.Drawing.Size(374, 25)
        Me.TextPropertyEditor2.TabIndex = 10
        '
        'tabDigitalInput2
        '
        Me.tabDigitalInput2.Controls.Add(Me.ObjectGroupBox6)
        Me.tabDigitalInput2.Controls.Add(Me.ObjectGroupBox2)
        Me.tabDigitalInput2.Location = New System.Drawing.Point(4, 22)
        Me.tabDigitalInput2.Name = "tabDigitalInput2"
        Me.tabDigitalInput2.Size = New System.Drawing.Size(409, 309)
        Me.tabDigitalInput2.TabIndex = 3
        Me.tabDigitalInput2.Text = "Digital Input 2"
        Me.tabDigitalInput2.UseVisualStyleBackColor = True
        '
        'ObjectGroupBox6
        '
        Me.ObjectGroupBox6.Controls.Add(Me.BooleanPropertyEditor1)
        Me.ObjectGroupBox6.Location = New System.Drawing.Point(9, 9)
        Me.ObjectGroupBox6.Name = "ObjectGroupBox6"
        Me.ObjectGroupBox6.Size = New System.Drawing.Size(390, 56)
        Me.ObjectGroupBox6.TabIndex = 17
        Me.ObjectGroupBox6.TabStop = False
        Me.ObjectGroupBox6.Text = "Configuration"
        '
        'BooleanPropertyEditor1
        '
        Me.BooleanPropertyEditor1.DesignEditingControlsLeftOffset = 122
        Me.BooleanPropertyEditor1.Location = New System.Drawing.Point(10, 21)
        Me.BooleanPropertyEditor1.Name = "BooleanPropertyEditor1"
        Me.BooleanPropertyEditor1.ObjectQuery = "Options/Value(1)"
        Me.BooleanPropertyEditor1.PropertyName = "Reverse action"
        Me.BooleanPropertyEditor1.Size = New System.Drawing.Size(320, 23)
        Me.BooleanPropertyEditor1.TabIndex = 15
        '
        'ObjectGroupBox2
        '
        Me.ObjectGroupBox2.Controls.Add(Me.NumericPropertyEditor8)
        Me.ObjectGroupBox2.Controls.Add(Me.NumericPropertyEditor9)
        Me.ObjectGroupBox2.Controls.Add(Me.TextPropertyEditor3)
        Me.ObjectGroupBox2.Location = New System.Drawing.Point(9, 71)
        Me.ObjectGroupBox2.Name = "ObjectGroupBox2"
        Me.ObjectGroupBox2.Size = New System.Drawing.Size(390, 114)
        Me.ObjectGroupBox2.TabIndex = 14
        Me.ObjectGroupBox2.TabStop = False
        Me.ObjectGroupBox2.Text = "BACnet Properties"
        '
        'NumericPropertyEditor8
        '
        Me.NumericPropertyEditor8.Location = New System.Drawing.Point(10, 48)
        Me.NumericPropertyEditor8.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor8.MaximumValue = 65535.0R
        Me.NumericPropertyEditor8.MinimumValue = 0.0R
        Me.NumericPropertyEditor8.Name = "NumericPropertyEditor8"
        Me.NumericPropertyEditor8.ObjectQuery = "GetDigitalInput2ObjectResource()/CovMinSendTime"
        Me.NumericPropertyEditor8.PropertyName = "COV min send time"
        Me.NumericPropertyEditor8.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor8.TabIndex = 12
        Me.NumericPropertyEditor8.UnitsChangeable = False
        '
        'NumericPropertyEditor9
        '
        Me.NumericPropertyEditor9.Location = New System.Drawing.Point(10, 75)
        Me.NumericPropertyEditor9.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor9.MaximumValue = 65535.0R
        Me.NumericPropertyEditor9.MinimumValue = 0.0R
        Me.NumericPropertyEditor9.Name = "NumericPropertyEditor9"
        Me.NumericPropertyEditor9.ObjectQuery = "GetDigitalInput2ObjectResource()/CovPeriod"
        Me.NumericPropertyEditor9.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor9.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor9.TabIndex = 13
        Me.NumericPropertyEditor9.UnitsChangeable = False
        '
        'TextPropertyEditor3
        '
        Me.TextPropertyEditor3.Location = New System.Drawing.Point(10, 21)
        Me.TextPropertyEditor3.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor3.MaxLength = 32
        Me.TextPropertyEditor3.Name = "TextPropertyEditor3"
        Me.TextPropertyEditor3.ObjectQuery = "GetDigitalInput2ObjectResource()/ObjectName"
        Me.TextPropertyEditor3.PropertyName = "Object name:"
        Me.TextPropertyEditor3.Size = New System.Drawing.Size(374, 25)
        Me.TextPropertyEditor3.TabIndex = 10
        '
        'tabDigitalInput3
        '
        Me.tabDigitalInput3.Controls.Add(Me.ObjectGroupBox7)
        Me.tabDigitalInput3.Controls.Add(Me.ObjectGroupBox3)
        Me.tabDigitalInput3.Location = New System.Drawing.Point(4, 22)
        Me.tabDigitalInput3.Name = "tabDigitalInput3"
        Me.tabDigitalInput3.Size = New System.Drawing.Size(409, 309)
        Me.tabDigitalInput3.TabIndex = 4
        Me.tabDigitalInput3.Text = "Digital Input 3"
        Me.tabDigitalInput3.UseVisualStyleBackColor = True
        '
        'ObjectGroupBox7
        '
        Me.ObjectGroupBox7.Controls.Add(Me.BooleanPropertyEditor2)
        Me.ObjectGroupBox7.Location = New System.Drawing.Point(9, 9)
        Me.ObjectGroupBox7.Name = "ObjectGroupBox7"
        Me.ObjectGroupBox7.Size = New System.Drawing.Size(390, 56)
        Me.ObjectGroupBox7.TabIndex = 17
        Me.ObjectGroupBox7.TabStop = False
        Me.ObjectGroupBox7.Text = "Configuration"
        '
        'BooleanPropertyEditor2
        '
        Me.BooleanPropertyEditor2.DesignEditingControlsLeftOffset = 122
        Me.BooleanPropertyEditor2.Location = New System.Drawing.Point(10, 21)
        Me.BooleanPropertyEditor2.Name = "BooleanPropertyEditor2"
        Me.BooleanPropertyEditor2.ObjectQuery = "Options/Value(2)"
        Me.BooleanPropertyEditor2.PropertyName = "Reverse action"
        Me.BooleanPropertyEditor2.Size = New System.Drawing.Size(320, 23)
        Me.BooleanPropertyEditor2.TabIndex = 15
        '
        'ObjectGroupBox3
        '
        Me.ObjectGroupBox3.Controls.Add(Me.NumericPropertyEditor11)
        Me.ObjectGroupBox3.Controls.Add(Me.NumericPropertyEditor12)
        Me.ObjectGroupBox3.Controls.Add(Me.TextPropertyEditor4)
        Me.ObjectGroupBox3.Location = New System.Drawing.Point(9, 71)
        Me.ObjectGroupBox3.Name = "ObjectGroupBox3"
        Me.ObjectGroupBox3.Size = New System.Drawing.Size(390, 114)
        Me.ObjectGroupBox3.TabIndex = 14
        Me.ObjectGroupBox3.TabStop = False
        Me.ObjectGroupBox3.Text = "BACnet Properties"
        '
        'NumericPropertyEditor11
        '
        Me.NumericPropertyEditor11.Location = New System.Drawing.Point(10, 48)
        Me.NumericPropertyEditor11.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor11.MaximumValue = 65535.0R
        Me.NumericPropertyEditor11.MinimumValue = 0.0R
        Me.NumericPropertyEditor11.Name = "NumericPropertyEditor11"
        Me.NumericPropertyEditor11.ObjectQuery = "GetDigitalInput3ObjectResource()/CovMinSendTime"
        Me.NumericPropertyEditor11.PropertyName = "COV min send time"
        Me.NumericPropertyEditor11.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor11.TabIndex = 12
        Me.NumericPropertyEditor11.UnitsChangeable = False
        '
        'NumericPropertyEditor12
        '
        Me.NumericPropertyEditor12.Location = New System.Drawing.Point(10, 75)
        Me.NumericPropertyEditor12.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor12.MaximumValue = 65535.0R
        Me.NumericPropertyEditor12.MinimumValue = 0.0R
        Me.NumericPropertyEditor12.Name = "NumericPropertyEditor12"
        Me.NumericPropertyEditor12.ObjectQuery = "GetDigitalInput3ObjectResource()/CovPeriod"
        Me.NumericPropertyEditor12.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor12.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor12.TabIndex = 13
        Me.NumericPropertyEditor12.UnitsChangeable = False
        '
        'TextPropertyEditor4
        '
        Me.TextPropertyEditor4.Location = New System.Drawing.Point(10, 21)
        Me.TextPropertyEditor4.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor4.MaxLength = 32
        Me.TextPropertyEditor4.Name = "TextPropertyEditor4"
        Me.TextPropertyEditor4.ObjectQuery = "GetDigitalInput3ObjectResource()/ObjectName"
        Me.TextPropertyEditor4.PropertyName = "Object name:"
        Me.TextPropertyEditor4.Size = New System.Drawing.Size(374, 25)
        Me.TextPropertyEditor4.TabIndex = 10
        '
        'tabDigitalInput4
        '
        Me.tabDigitalInput4.Controls.Add(Me.ObjectGroupBox8)
        Me.tabDigitalInput4.Controls.Add(Me.ObjectGroupBox4)
        Me.tabDigitalInput4.Location = New System.Drawing.Point(4, 22)
        Me.tabDigitalInput4.Name = "tabDigitalInput4"
        Me.tabDigitalInput4.Size = New System.Drawing.Size(409, 309)
        Me.tabDigitalInput4.TabIndex = 5
        Me.tabDigitalInput4.Text = "Digital Input 4"
        Me.tabDigitalInput4.UseVisualStyleBackColor = True
        '
        'ObjectGroupBox8
        '
        Me.ObjectGroupBox8.Controls.Add(Me.BooleanPropertyEditor3)
        Me.ObjectGroupBox8.Location = New System.Drawing.Point(9, 9)
        Me.ObjectGroupBox8.Name = "ObjectGroupBox8"
        Me.ObjectGroupBox8.Size = New System.Drawing.Size(390, 56)
        Me.ObjectGroupBox8.TabIndex = 17
        Me.ObjectGroupBox8.TabStop = False
        Me.ObjectGroupBox8.Text = "Configuration"
        '
        'BooleanPropertyEditor3
        '
        Me.BooleanPropertyEditor3.DesignEditingControlsLeftOffset = 122
        Me.BooleanPropertyEditor3.Location = New System.Drawing.Point(10, 21)
        Me.BooleanPropertyEditor3.Name = "BooleanPropertyEditor3"
        Me.BooleanPropertyEditor3.ObjectQuery = "Options/Value(3)"
        Me.BooleanPropertyEditor3.PropertyName = "Reverse action"
        Me.BooleanPropertyEditor3.Size = New System.Drawing.Size(320, 23)
        Me.BooleanPropertyEditor3.TabIndex = 15
        '
        'ObjectGroupBox4
        '
        Me.ObjectGroupBox4.Controls.Add(Me.NumericPropertyEditor14)
        Me.ObjectGroupBox4.Controls.Add(Me.NumericPropertyEditor15)
        Me.ObjectGroupBox4.Controls.Add(Me.TextPropertyEditor5)
        Me.ObjectGroupBox4.Location = New System.Drawing.Point(9, 71)
        Me.ObjectGroupBox4.Name = "ObjectGroupBox4"
        Me.ObjectGroupBox4.Size = New System.Drawing.Size(390, 114)
        Me.ObjectGroupBox4.TabIndex = 14
        Me.ObjectGroupBox4.TabStop = False
        Me.ObjectGroupBox4.Text = "BACnet Properties"
        '
        'NumericPropertyEditor14
        '
        Me.NumericPropertyEditor14.Location = New System.Drawing.Point(10, 48)
        Me.NumericPropertyEditor14.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor14.MaximumValue = 65535.0R
        Me.NumericPropertyEditor14.MinimumValue = 0.0R
        Me.NumericPropertyEditor14.Name = "NumericPropertyEditor14"
        Me.NumericPropertyEditor14.ObjectQuery = "GetDigitalInput4ObjectResource()/CovMinSendTime"
        Me.NumericPropertyEditor14.PropertyName = "COV min send time"
        Me.NumericPropertyEditor14.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor14.TabIndex = 12
        Me.NumericPropertyEditor14.UnitsChangeable = False
        '
        'NumericPropertyEditor15
        '
        Me.NumericPropertyEditor15.Location = New System.Drawing.Point(10, 75)
        Me.NumericPropertyEditor15.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor15.MaximumValue = 65535.0R
        Me.NumericPropertyEditor15.MinimumValue = 0.0R
        Me.NumericPropertyEditor15.Name = "NumericPropertyEditor15"
        Me.NumericPropertyEditor15.ObjectQuery = "GetDigitalInput4ObjectResource()/CovPeriod"
        Me.NumericPropertyEditor15.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor15.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor15.TabIndex = 13
        Me.NumericPropertyEditor15.UnitsChangeable = False
        '
        'TextPropertyEditor5
        '
        Me.TextPropertyEditor5.Location = New System.Drawing.Point(10, 21)
        Me.TextPropertyEditor5.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor5.MaxLength = 32
        Me.TextPropertyEditor5.Name = "TextPropertyEditor5"
        Me.TextPropertyEditor5.ObjectQuery = "GetDigitalInput4ObjectResource()/ObjectName"
        Me.TextPropertyEditor5.PropertyName = "Object name:"
        Me.TextPropertyEditor5.Size = New System.Drawing.Size(374, 25)
        Me.TextPropertyEditor5.TabIndex = 10
        '
        'BacnetSmartButtonConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(441, 391)
        Me.Controls.Add(Me.tabSmartButton)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "0")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "BacnetSmartButtonConfiguration"
        Me.Controls.SetChildIndex(Me.tabSmartButton, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.tabSmartButton.ResumeLayout(False)
        Me.tabTemperature.ResumeLayout(False)
        Me.ogbTempBacnetProps.ResumeLayout(False)
        CType(Me.NumericPropertyEditor1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbTempConfiguration.ResumeLayout(False)
        CType(Me.npeOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeSetpointMin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeSetpointMax, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabDigitalInput1.ResumeLayout(False)
        Me.ObjectGroupBox5.ResumeLayout(False)
        Me.ObjectGroupBox1.ResumeLayout(False)
        CType(Me.NumericPropertyEditor5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabDigitalInput2.ResumeLayout(False)
        Me.ObjectGroupBox6.ResumeLayout(False)
        Me.ObjectGroupBox2.ResumeLayout(False)
        CType(Me.NumericPropertyEditor8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor9, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabDigitalInput3.ResumeLayout(False)
        Me.ObjectGroupBox7.ResumeLayout(False)
        Me.ObjectGroupBox3.ResumeLayout(False)
        CType(Me.NumericPropertyEditor11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabDigitalInput4.ResumeLayout(False)
        Me.ObjectGroupBox8.ResumeLayout(False)
        Me.ObjectGroupBox4.ResumeLayout(False)
        CType(Me.NumericPropertyEditor14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor15, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabSmartButton As System.Windows.Forms.TabControl
    Friend WithEvents tabDigitalInput1 As System.Windows.Forms.TabPage
    Friend WithEvents tabTemperature As System.Windows.Forms.TabPage
    Friend WithEvents npeOffset As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeSetpointMax As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeSetpointMin As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbTempBacnetProps As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents BacnetUnitPropertyEditor1 As BacnetUnitPropertyEditor
    Friend WithEvents NumericPropertyEditor1 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor2 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor3 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents TextPropertyEditor1 As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents ogbTempConfiguration As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents BooleanPropertyEditor5 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents ObjectGroupBox1 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents NumericPropertyEditor5 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor6 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents TextPropertyEditor2 As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents tabDigitalInput2 As System.Windows.Forms.TabPage
    Friend WithEvents ObjectGroupBox2 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents NumericPropertyEditor8 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor9 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents TextPropertyEditor3 As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents tabDigitalInput3 As System.Windows.Forms.TabPage
    Friend WithEvents ObjectGroupBox3 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents NumericPropertyEditor11 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor12 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents TextPropertyEditor4 As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents tabDigitalInput4 As System.Windows.Forms.TabPage
    Friend WithEvents ObjectGroupBox4 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents NumericPropertyEditor14 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor15 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents TextPropertyEditor5 As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents ObjectGroupBox5 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents ObjectGroupBox6 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents BooleanPropertyEditor1 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents ObjectGroupBox7 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents BooleanPropertyEditor2 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents ObjectGroupBox8 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents BooleanPropertyEditor3 As Braretix.Network.Win.BooleanPropertyEditor
End Class
End Namespace
