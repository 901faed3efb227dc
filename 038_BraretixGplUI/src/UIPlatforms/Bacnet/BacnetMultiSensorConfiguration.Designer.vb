Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BacnetMultiSensorConfiguration
    Inherits BacnetResourceConfiguration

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
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.tabSmartButton = New System.Windows.Forms.TabControl()
        Me.tabConfigurationSensor = New System.Windows.Forms.TabPage()
        Me.ObjectGroupBox4 = New Braretix.Network.Win.ObjectGroupBox()
        Me.NumericPropertyEditor2 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeLuxOffset = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor3 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ObjectGroupBox3 = New Braretix.Network.Win.ObjectGroupBox()
        Me.BacnetUnitPropertyEditor2 = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        Me.NumericPropertyEditor10 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor11 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor12 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.TextPropertyEditor2 = New Braretix.Network.Win.TextPropertyEditor()
        Me.ObjectGroupBox1 = New Braretix.Network.Win.ObjectGroupBox()
        Me.BacnetUnitPropertyEditor1 = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        Me.NumericPropertyEditor4 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor5 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor6 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.TextPropertyEditor1 = New Braretix.Network.Win.TextPropertyEditor()
        Me.tabConfigurationRemote = New System.Windows.Forms.TabPage()
        Me.ObjectGroupBox2 = New Braretix.Network.Win.ObjectGroupBox()
        Me.BacnetUnitPropertyEditor3 = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        Me.NumericPropertyEditor7 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor8 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.NumericPropertyEditor9 = New Braretix.Network.Win.NumericPropertyEditor()
        Me.TextPropertyEditor3 = New Braretix.Network.Win.TextPropertyEditor()
        Me.ObjectGroupBox6 = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeOffset = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeTimeout = New Braretix.Network.Win.NumericPropertyEditor()
        Me.Panel1.SuspendLayout()
        Me.tabSmartButton.SuspendLayout()
        Me.tabConfigurationSensor.SuspendLayout()
        Me.ObjectGroupBox4.SuspendLayout()
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeLuxOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ObjectGroupBox3.SuspendLayout()
        CType(Me.NumericPropertyEditor10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor12, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ObjectGroupBox1.SuspendLayout()
        CType(Me.NumericPropertyEditor4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabConfigurationRemote.SuspendLayout()
        Me.ObjectGroupBox2.SuspendLayout()
        CType(Me.NumericPropertyEditor7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericPropertyEditor9, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ObjectGroupBox6.SuspendLayout()
        CType(Me.npeOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 525)
        Me.Panel1.Size = New System.Drawing.Size(439, 38)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(295, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(214, 3)
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'tabSmartButton
        '
        Me.tabSmartButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabSmartButton.Controls.Add(Me.tabConfigurationSensor)
        Me.tabSmartButton.Controls.Add(Me.tabConfigurationRemote)
        Me.tabSmartButton.Location = New System.Drawing.Point(12, 12)
        Me.tabSmartButton.Name = "tabSmartButton"
        Me.tabSmartButton.SelectedIndex = 0
        Me.tabSmartButton.Size = New System.Drawing.Size(415, 507)
        Me.tabSmartButton.TabIndex = 1
        '
        'tabConfigurationSensor
        '
        Me.tabConfigurationSensor.Controls.Add(Me.ObjectGroupBox4)
        Me.tabConfigurationSensor.Controls.Add(Me.ObjectGroupBox3)
        Me.tabConfigurationSensor.Controls.Add(Me.ObjectGroupBox1)
        Me.tabConfigurationSensor.Location = New System.Drawing.Point(4, 22)
        Me.tabConfigurationSensor.Name = "tabConfigurationSensor"
        Me.tabConfigurationSensor.Padding = New System.Windows.Forms.Padding(3)
        Me.tabConfigurationSensor.Size = New System.Drawing.Size(407, 481)
        Me.tabConfigurationSensor.TabIndex = 2
        Me.tabConfigurationSensor.Text = " Sensor "
        Me.tabConfigurationSensor.UseVisualStyleBackColor = True
        '
        'ObjectGroupBox4
        '
        Me.ObjectGroupBox4.Controls.Add(Me.NumericPropertyEditor2)
        Me.ObjectGroupBox4.Controls.Add(Me.npeLuxOffset)
        Me.ObjectGroupBox4.Controls.Add(Me.NumericPropertyEditor3)
        Me.ObjectGroupBox4.Location = New System.Drawing.Point(8, 8)
        Me.ObjectGroupBox4.Name = "ObjectGroupBox4"
        Me.ObjectGroupBox4.Size = New System.Drawing.Size(391, 111)
        Me.ObjectGroupBox4.TabIndex = 22
        Me.ObjectGroupBox4.TabStop = False
        Me.ObjectGroupBox4.Text = "Configuration"
        '
        'NumericPropertyEditor2
        '
        Me.NumericPropertyEditor2.Location = New System.Drawing.Point(10, 19)
        Me.NumericPropertyEditor2.MaximumValue = 3.4028234663852886E+38R
        Me.NumericPropertyEditor2.MinimumValue = -3.4028234663852886E+38R
        Me.NumericPropertyEditor2.Name = "NumericPropertyEditor2"
        Me.NumericPropertyEditor2.ObjectQuery = "SensorTemperatureOffset"
        Me.NumericPropertyEditor2.PropertyName = "Temperature offset:"
        Me.NumericPropertyEditor2.RangeVisible = False
        Me.NumericPropertyEditor2.Size = New System.Drawing.Size(375, 23)
        Me.NumericPropertyEditor2.TabIndex = 8
        Me.NumericPropertyEditor2.UnitsChangeable = False
        '
        'npeLuxOffset
        '
        Me.npeLuxOffset.Location = New System.Drawing.Point(10, 46)
        Me.npeLuxOffset.MaximumValue = 500R
        Me.npeLuxOffset.MinimumValue = -500R
        Me.npeLuxOffset.Name = "npeLuxOffset"
        Me.npeLuxOffset.ObjectQuery = "LuxOffset"
        Me.npeLuxOffset.PropertyName = "Lux offset:"
        Me.npeLuxOffset.RangeVisible = False
        Me.npeLuxOffset.Size = New System.Drawing.Size(374, 23)
        Me.npeLuxOffset.TabIndex = 10
        Me.npeLuxOffset.UnitsChangeable = False
        '
        'NumericPropertyEditor3
        '
        Me.NumericPropertyEditor3.Location = New System.Drawing.Point(10, 73)
        Me.NumericPropertyEditor3.MaximumValue = 10R
        Me.NumericPropertyEditor3.MinimumValue = 1R
        Me.NumericPropertyEditor3.Name = "NumericPropertyEditor3"
        Me.NumericPropertyEditor3.ObjectQuery = "MotionSensitivity"
        Me.NumericPropertyEditor3.PropertyName = "Motion sensitivity:"
        Me.NumericPropertyEditor3.Size = New System.Drawing.Size(374, 23)
        Me.NumericPropertyEditor3.TabIndex = 11
        Me.NumericPropertyEditor3.UnitsChangeable = False
        Me.NumericPropertyEditor3.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'ObjectGroupBox3
        '
        Me.ObjectGroupBox3.Controls.Add(Me.BacnetUnitPropertyEditor2)
        Me.ObjectGroupBox3.Controls.Add(Me.NumericPropertyEditor10)
        Me.ObjectGroupBox3.Controls.Add(Me.NumericPropertyEditor11)
        Me.ObjectGroupBox3.Controls.Add(Me.NumericPropertyEditor12)
        Me.ObjectGroupBox3.Controls.Add(Me.TextPropertyEditor2)
        Me.ObjectGroupBox3.Location = New System.Drawing.Point(8, 301)
        Me.ObjectGroupBox3.Name = "ObjectGroupBox3"
        Me.ObjectGroupBox3.Size = New System.Drawing.Size(390, 170)
        Me.ObjectGroupBox3.TabIndex = 21
        Me.ObjectGroupBox3.TabStop = False
        Me.ObjectGroupBox3.Text = "BACnet Properties (Lux)"
        '
        'BacnetUnitPropertyEditor2
        '
        Me.BacnetUnitPropertyEditor2.Location = New System.Drawing.Point(10, 48)
        Me.BacnetUnitPropertyEditor2.Name = "BacnetUnitPropertyEditor2"
        Me.BacnetUnitPropertyEditor2.ObjectQuery = "GetIlluminanceObjectResource()/ObjectUnit"
        Me.BacnetUnitPropertyEditor2.PropertyName = "Object unit:"
        Me.BacnetUnitPropertyEditor2.Size = New System.Drawing.Size(374, 25)
        Me.BacnetUnitPropertyEditor2.TabIndex = 11
        Me.BacnetUnitPropertyEditor2.UnitsDisplayMode = Braretix.Gpl.UI.UIPlatforms.Bacnet.UnitNameModeDisplay.ShortName
        '
        'NumericPropertyEditor10
        '
        Me.NumericPropertyEditor10.Location = New System.Drawing.Point(10, 131)
        Me.NumericPropertyEditor10.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor10.MaximumValue = 1000000.0R
        Me.NumericPropertyEditor10.MinimumValue = -1000000.0R
        Me.NumericPropertyEditor10.Name = "NumericPropertyEditor10"
        Me.NumericPropertyEditor10.ObjectQuery = "GetIlluminanceObjectResource()/CovIncrement"
        Me.NumericPropertyEditor10.PropertyName = "COV increment:"
        Me.NumericPropertyEditor10.RangeVisible = False
        Me.NumericPropertyEditor10.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor10.TabIndex = 14
        Me.NumericPropertyEditor10.UnitsChangeable = False
        '
        'NumericPropertyEditor11
        '
        Me.NumericPropertyEditor11.Location = New System.Drawing.Point(10, 77)
        Me.NumericPropertyEditor11.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor11.MaximumValue = 65535.0R
        Me.NumericPropertyEditor11.MinimumValue = 0R
        Me.NumericPropertyEditor11.Name = "NumericPropertyEditor11"
        Me.NumericPropertyEditor11.ObjectQuery = "GetIlluminanceObjectResource()/CovMinSendTime"
        Me.NumericPropertyEditor11.PropertyName = "COV min send time"
        Me.NumericPropertyEditor11.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor11.TabIndex = 12
        Me.NumericPropertyEditor11.UnitsChangeable = False
        '
        'NumericPropertyEditor12
        '
        Me.NumericPropertyEditor12.Location = New System.Drawing.Point(10, 104)
        Me.NumericPropertyEditor12.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor12.MaximumValue = 65535.0R
        Me.NumericPropertyEditor12.MinimumValue = 0R
        Me.NumericPropertyEditor12.Name = "NumericPropertyEditor12"
        Me.NumericPropertyEditor12.ObjectQuery = "GetIlluminanceObjectResource()/CovPeriod"
        Me.NumericPropertyEditor12.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor12.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor12.TabIndex = 13
        Me.NumericPropertyEditor12.UnitsChangeable = False
        '
        'TextPropertyEditor2
        '
        Me.TextPropertyEditor2.Location = New System.Drawing.Point(10, 21)
        Me.TextPropertyEditor2.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor2.MaxLength = 32
        Me.TextPropertyEditor2.Name = "TextPropertyEditor2"
        Me.TextPropertyEditor2.ObjectQuery = "GetIlluminanceObjectResource()/ObjectName"
        Me.TextPropertyEditor2.PropertyName = "Object name:"
        Me.TextPropertyEditor2.Size = New System.Drawing.Size(374, 25)
        Me.TextPropertyEditor2.TabIndex = 10
        '
        'ObjectGroupBox1
        '
        Me.ObjectGroupBox1.Controls.Add(Me.BacnetUnitPropertyEditor1)
        Me.ObjectGroupBox1.Controls.Add(Me.NumericPropertyEditor4)
        Me.ObjectGroupBox1.Controls.Add(Me.NumericPropertyEditor5)
        Me.ObjectGroupBox1.Controls.Add(Me.NumericPropertyEditor6)
        Me.ObjectGroupBox1.Controls.Add(Me.TextPropertyEditor1)
        Me.ObjectGroupBox1.Location = New System.Drawing.Point(8, 125)
        Me.ObjectGroupBox1.Name = "ObjectGroupBox1"
        Me.ObjectGroupBox1.Size = New System.Drawing.Size(390, 170)
        Me.ObjectGroupBox1.TabIndex = 20
        Me.ObjectGroupBox1.TabStop = False
        Me.ObjectGroupBox1.Text = "BACnet Properties (Temperature)"
        '
        'BacnetUnitPropertyEditor1
        '
        Me.BacnetUnitPropertyEditor1.Location = New System.Drawing.Point(10, 48)
        Me.BacnetUnitPropertyEditor1.Name = "BacnetUnitPropertyEditor1"
        Me.BacnetUnitPropertyEditor1.ObjectQuery = "GetTemperatureObjectResource()/ObjectUnit"
        Me.BacnetUnitPropertyEditor1.PropertyName = "Object unit:"
        Me.BacnetUnitPropertyEditor1.Size = New System.Drawing.Size(374, 25)
        Me.BacnetUnitPropertyEditor1.TabIndex = 11
        Me.BacnetUnitPropertyEditor1.UnitsDisplayMode = Braretix.Gpl.UI.UIPlatforms.Bacnet.UnitNameModeDisplay.ShortName
        '
        'NumericPropertyEditor4
        '
        Me.NumericPropertyEditor4.Location = New System.Drawing.Point(10, 131)
        Me.NumericPropertyEditor4.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor4.MaximumValue = 1000000.0R
        Me.NumericPropertyEditor4.MinimumValue = -1000000.0R
        Me.NumericPropertyEditor4.Name = "NumericPropertyEditor4"
        Me.NumericPropertyEditor4.ObjectQuery = "GetTemperatureObjectResource()/CovIncrement"
        Me.NumericPropertyEditor4.PropertyName = "COV increment:"
        Me.NumericPropertyEditor4.RangeVisible = False
        Me.NumericPropertyEditor4.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor4.TabIndex = 14
        Me.NumericPropertyEditor4.UnitsChangeable = False
        '
        'NumericPropertyEditor5
        '
        Me.NumericPropertyEditor5.Location = New System.Drawing.Point(10, 77)
        Me.NumericPropertyEditor5.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor5.MaximumValue = 65535.0R
        Me.NumericPropertyEditor5.MinimumValue = 0R
        Me.NumericPropertyEditor5.Name = "NumericPropertyEditor5"
        Me.NumericPropertyEditor5.ObjectQuery = "GetTemperatureObjectResource()/CovMinSendTime"
        Me.NumericPropertyEditor5.PropertyName = "COV min send time"
        Me.NumericPropertyEditor5.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor5.TabIndex = 12
        Me.NumericPropertyEditor5.UnitsChangeable = False
        '
        'NumericPropertyEditor6
        '
        Me.NumericPropertyEditor6.Location = New System.Drawing.Point(10, 104)
        Me.NumericPropertyEditor6.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor6.MaximumValue = 65535.0R
        Me.NumericPropertyEditor6.MinimumValue = 0R
        Me.NumericPropertyEditor6.Name = "NumericPropertyEditor6"
        Me.NumericPropertyEditor6.ObjectQuery = "GetTemperatureObjectResource()/CovPeriod"
        Me.NumericPropertyEditor6.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor6.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor6.TabIndex = 13
        Me.NumericPropertyEditor6.UnitsChangeable = False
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
        'tabConfigurationRemote
        '
        Me.tabConfigurationRemote.Controls.Add(Me.ObjectGroupBox2)
        Me.tabConfigurationRemote.Controls.Add(Me.ObjectGroupBox6)
        Me.tabConfigurationRemote.Location = New System.Drawing.Point(4, 22)
        Me.tabConfigurationRemote.Name = "tabConfigurationRemote"
        Me.tabConfigurationRemote.Padding = New System.Windows.Forms.Padding(3)
        Me.tabConfigurationRemote.Size = New System.Drawing.Size(407, 481)
        Me.tabConfigurationRemote.TabIndex = 3
        Me.tabConfigurationRemote.Text = " Remote "
        Me.tabConfigurationRemote.UseVisualStyleBackColor = True
        '
        'ObjectGroupBox2
        '
        Me.ObjectGroupBox2.Controls.Add(Me.BacnetUnitPropertyEditor3)
        Me.ObjectGroupBox2.Controls.Add(Me.NumericPropertyEditor7)
        Me.ObjectGroupBox2.Controls.Add(Me.NumericPropertyEditor8)
        Me.ObjectGroupBox2.Controls.Add(Me.NumericPropertyEditor9)
        Me.ObjectGroupBox2.Controls.Add(Me.TextPropertyEditor3)
        Me.ObjectGroupBox2.Location = New System.Drawing.Point(8, 97)
        Me.ObjectGroupBox2.Name = "ObjectGroupBox2"
        Me.ObjectGroupBox2.Size = New System.Drawing.Size(390, 170)
        Me.ObjectGroupBox2.TabIndex = 19
        Me.ObjectGroupBox2.TabStop = False
        Me.ObjectGroupBox2.Text = "BACnet Properties (Temperature)"
        '
        'BacnetUnitPropertyEditor3
        '
        Me.BacnetUnitPropertyEditor3.Location = New System.Drawing.Point(10, 48)
        Me.BacnetUnitPropertyEditor3.Name = "BacnetUnitPropertyEditor3"
        Me.BacnetUnitPropertyEditor3.ObjectQuery = "GetRemoteTemperatureObjectResource()/ObjectUnit"
        Me.BacnetUnitPropertyEditor3.PropertyName = "Object unit:"
        Me.BacnetUnitPropertyEditor3.Size = New System.Drawing.Size(374, 25)
        Me.BacnetUnitPropertyEditor3.TabIndex = 11
        Me.BacnetUnitPropertyEditor3.UnitsDisplayMode = Braretix.Gpl.UI.UIPlatforms.Bacnet.UnitNameModeDisplay.ShortName
        '
        'NumericPropertyEditor7
        '
        Me.NumericPropertyEditor7.Location = New System.Drawing.Point(10, 131)
        Me.NumericPropertyEditor7.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor7.MaximumValue = 1000000.0R
        Me.NumericPropertyEditor7.MinimumValue = -1000000.0R
        Me.NumericPropertyEditor7.Name = "NumericPropertyEditor7"
        Me.NumericPropertyEditor7.ObjectQuery = "GetRemoteTemperatureObjectResource()/CovIncrement"
        Me.NumericPropertyEditor7.PropertyName = "COV increment:"
        Me.NumericPropertyEditor7.RangeVisible = False
        Me.NumericPropertyEditor7.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor7.TabIndex = 14
        Me.NumericPropertyEditor7.UnitsChangeable = False
        '
        'NumericPropertyEditor8
        '
        Me.NumericPropertyEditor8.Location = New System.Drawing.Point(10, 77)
        Me.NumericPropertyEditor8.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor8.MaximumValue = 65535.0R
        Me.NumericPropertyEditor8.MinimumValue = 0R
        Me.NumericPropertyEditor8.Name = "NumericPropertyEditor8"
        Me.NumericPropertyEditor8.ObjectQuery = "GetRemoteTemperatureObjectResource()/CovMinSendTime"
        Me.NumericPropertyEditor8.PropertyName = "COV min send time"
        Me.NumericPropertyEditor8.Size = New System.Drawing.Size(374, 25)
        Me.NumericPropertyEditor8.TabIndex = 12
        Me.NumericPropertyEditor8.UnitsChangeable = False
        '
        'NumericPropertyEditor9
        '
        Me.NumericPropertyEditor9.Location = New System.Drawing.Point(10, 104)
        Me.NumericPropertyEditor9.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor9.MaximumValue = 65535.0R
        Me.NumericPropertyEditor9.MinimumValue = 0R
        Me.NumericPropertyEditor9.Name = "NumericPropertyEditor9"
        Me.NumericPropertyEditor9.ObjectQuery = "GetRemoteTemperatureObjectResource()/CovPeriod"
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
        Me.TextPropertyEditor3.ObjectQuery = "GetRemoteTemperatureObjectResource()/ObjectName"
        Me.TextPropertyEditor3.PropertyName = "Object name:"
        Me.TextPropertyEditor3.Size = New System.Drawing.Size(374, 25)
        Me.TextPropertyEditor3.TabIndex = 10
        '
        'ObjectGroupBox6
        '
        Me.ObjectGroupBox6.Controls.Add(Me.npeOffset)
        Me.ObjectGroupBox6.Controls.Add(Me.npeTimeout)
        Me.ObjectGroupBox6.Location = New System.Drawing.Point(8, 8)
        Me.ObjectGroupBox6.Name = "ObjectGroupBox6"
        Me.ObjectGroupBox6.Size = New System.Drawing.Size(391, 83)
        Me.ObjectGroupBox6.TabIndex = 18
        Me.ObjectGroupBox6.TabStop = False
        Me.ObjectGroupBox6.Text = "Configuration"
        '
        'npeOffset
        '
        Me.npeOffset.Location = New System.Drawing.Point(10, 19)
        Me.npeOffset.MaximumValue = 3.4028234663852886E+38R
        Me.npeOffset.MinimumValue = -3.4028234663852886E+38R
        Me.npeOffset.Name = "npeOffset"
        Me.npeOffset.ObjectQuery = "RemoteTemperatureOffset"
        Me.npeOffset.PropertyName = "Temperature offset:"
        Me.npeOffset.RangeVisible = False
        Me.npeOffset.Size = New System.Drawing.Size(374, 23)
        Me.npeOffset.TabIndex = 6
        Me.npeOffset.UnitsChangeable = False
        '
        'npeTimeout
        '
        Me.npeTimeout.Location = New System.Drawing.Point(10, 46)
        Me.npeTimeout.MaximumValue = 4294967295R
        Me.npeTimeout.MinimumValue = 0R
        Me.npeTimeout.Name = "npeTimeout"
        Me.npeTimeout.NumericFormat = "#,0"
        Me.npeTimeout.ObjectQuery = "RemoteTimeout"
        Me.npeTimeout.PropertyName = "Timeout:"
        Me.npeTimeout.RangeVisible = False
        Me.npeTimeout.Size = New System.Drawing.Size(374, 23)
        Me.npeTimeout.TabIndex = 7
        Me.npeTimeout.UnitsChangeable = False
        '
        'BacnetMultiSensorConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(439, 563)
        Me.Controls.Add(Me.tabSmartButton)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "408")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "BacnetMultiSensorConfiguration"
        Me.Controls.SetChildIndex(Me.tabSmartButton, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tabSmartButton.ResumeLayout(False)
        Me.tabConfigurationSensor.ResumeLayout(False)
        Me.ObjectGroupBox4.ResumeLayout(False)
        CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeLuxOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ObjectGroupBox3.ResumeLayout(False)
        CType(Me.NumericPropertyEditor10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ObjectGroupBox1.ResumeLayout(False)
        CType(Me.NumericPropertyEditor4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabConfigurationRemote.ResumeLayout(False)
        Me.ObjectGroupBox2.ResumeLayout(False)
        CType(Me.NumericPropertyEditor7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericPropertyEditor9, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ObjectGroupBox6.ResumeLayout(False)
        CType(Me.npeOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabSmartButton As System.Windows.Forms.TabControl
    Friend WithEvents tabConfigurationSensor As System.Windows.Forms.TabPage
    Friend WithEvents tabConfigurationRemote As System.Windows.Forms.TabPage
    Friend WithEvents npeTimeout As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeOffset As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeLuxOffset As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor2 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor3 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ObjectGroupBox6 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents ObjectGroupBox4 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents ObjectGroupBox3 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents BacnetUnitPropertyEditor2 As Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor
    Friend WithEvents NumericPropertyEditor10 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor11 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor12 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents TextPropertyEditor2 As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents ObjectGroupBox1 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents BacnetUnitPropertyEditor1 As Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor
    Friend WithEvents NumericPropertyEditor4 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor5 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor6 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents TextPropertyEditor1 As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents ObjectGroupBox2 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents BacnetUnitPropertyEditor3 As Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor
    Friend WithEvents NumericPropertyEditor7 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor8 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor9 As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents TextPropertyEditor3 As Braretix.Network.Win.TextPropertyEditor
End Class
End Namespace
