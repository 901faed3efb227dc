Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HardwareOutputConfiguration
    Inherits System.Windows.Forms.Form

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
        Dim ValueEditorItem1 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem2 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem3 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem4 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem5 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.objPanel = New Braretix.Network.Win.ObjectPanel()
        Me.GroupBox1 = New Braretix.Network.Win.ObjectGroupBox()
        Me.FlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.veMinValue = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veMaxValue = New Braretix.Network.Win.Lon.ValueEditor()
        Me.vePwmPeriod = New Braretix.Network.Win.Lon.ValueEditor()
        Me.bfeReverse = New Braretix.Network.Win.Lon.BitFieldEditor()
        Me.veSignalType = New Braretix.Network.Win.Lon.ValueEditor()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.Panel2.SuspendLayout()
        Me.objPanel.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.veMinValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veMaxValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vePwmPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bfeReverse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veSignalType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(383, 10)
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
        Me.btnCancel.Location = New System.Drawing.Point(464, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 173)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(549, 45)
        Me.Panel2.TabIndex = 1
        '
        'objPanel
        '
        Me.objPanel.Controls.Add(Me.GroupBox1)
        Me.objPanel.Controls.Add(Me.veSignalType)
        Me.objPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.objPanel.Location = New System.Drawing.Point(0, 0)
        Me.objPanel.Name = "objPanel"
        Me.objPanel.Size = New System.Drawing.Size(549, 173)
        Me.objPanel.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.FlowLayoutPanel1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 37)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(8, 3, 3, 3)
        Me.GroupBox1.Size = New System.Drawing.Size(525, 130)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Settings"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.veMinValue)
        Me.FlowLayoutPanel1.Controls.Add(Me.veMaxValue)
        Me.FlowLayoutPanel1.Controls.Add(Me.vePwmPeriod)
        Me.FlowLayoutPanel1.Controls.Add(Me.bfeReverse)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(8, 16)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(514, 111)
        Me.FlowLayoutPanel1.TabIndex = 13
        '
        'veMinValue
        '
        Me.veMinValue.AllowComboEditing = False
        Me.veMinValue.EditorLeft = 110
        Me.veMinValue.EditorSize = New System.Drawing.Size(172, 20)
        Me.veMinValue.FieldName = "Min value:"
        Me.veMinValue.Location = New System.Drawing.Point(3, 3)
        Me.veMinValue.MaximumValue = 1000.0R
        Me.veMinValue.MinimumValue = 0R
        Me.veMinValue.Name = "veMinValue"
        Me.veMinValue.NumericScaling = 0.1R
        Me.veMinValue.ObjectQuery = "MinValue"
        Me.veMinValue.Size = New System.Drawing.Size(496, 22)
        Me.veMinValue.TabIndex = 0
        '
        'veMaxValue
        '
        Me.veMaxValue.AllowComboEditing = False
        Me.veMaxValue.EditorLeft = 110
        Me.veMaxValue.EditorSize = New System.Drawing.Size(172, 20)
        Me.veMaxValue.FieldName = "Max value:"
        Me.veMaxValue.Location = New System.Drawing.Point(3, 31)
        Me.veMaxValue.MaximumValue = 1000.0R
        Me.veMaxValue.MinimumValue = 0R
        Me.veMaxValue.Name = "veMaxValue"
        Me.veMaxValue.NumericScaling = 0.1R
        Me.veMaxValue.ObjectQuery = "MaxValue"
        Me.veMaxValue.Size = New System.Drawing.Size(496, 22)
        Me.veMaxValue.TabIndex = 1
        '
        'vePwmPeriod
        '
        Me.vePwmPeriod.AllowComboEditing = False
        Me.vePwmPeriod.EditorLeft = 110
        Me.vePwmPeriod.EditorSize = New System.Drawing.Size(172, 20)
        Me.vePwmPeriod.FieldName = "PWM period:"
        Me.vePwmPeriod.Location = New System.Drawing.Point(3, 59)
        Me.vePwmPeriod.MaximumValue = 900.0R
        Me.vePwmPeriod.MinimumValue = 2.0R
        Me.vePwmPeriod.Name = "vePwmPeriod"
        Me.vePwmPeriod.ObjectQuery = "PwmPeriod"
        Me.vePwmPeriod.Size = New System.Drawing.Size(496, 22)
        Me.vePwmPeriod.TabIndex = 2
        '
        'bfeReverse
        '
        Me.bfeReverse.EditorLeft = 5
        Me.bfeReverse.FieldName = ""
        Me.bfeReverse.FieldNameVisible = False
        Me.bfeReverse.LabelOn = "Reverse"
        Me.bfeReverse.Location = New System.Drawing.Point(3, 87)
        Me.bfeReverse.Name = "bfeReverse"
        Me.bfeReverse.ObjectQuery = "ReverseAction"
        Me.bfeReverse.Size = New System.Drawing.Size(496, 20)
        Me.bfeReverse.TabIndex = 3
        '
        'veSignalType
        '
        Me.veSignalType.AllowComboEditing = False
        Me.veSignalType.CustomEnumEnabled = True
        ValueEditorItem1.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Standard
        ValueEditorItem1.MemberName = "UNASSIGNED"
        ValueEditorItem1.NumericValue = 0R
        ValueEditorItem2.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Standard
        ValueEditorItem2.MemberName = "DIGITAL"
        ValueEditorItem2.NumericValue = 1R
        ValueEditorItem3.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Standard
        ValueEditorItem3.MemberName = "PWM"
        ValueEditorItem3.NumericValue = 2R
        ValueEditorItem4.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Standard
        ValueEditorItem4.MemberName = "ANALOG_0_10V"
        ValueEditorItem4.NumericValue = 3R
        ValueEditorItem5.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Standard
        ValueEditorItem5.MemberName = "ANALOG_0_20MA"
        ValueEditorItem5.NumericValue = 4R
        Me.veSignalType.CustomEnumItems.Add(ValueEditorItem1)
        Me.veSignalType.CustomEnumItems.Add(ValueEditorItem2)
        Me.veSignalType.CustomEnumItems.Add(ValueEditorItem3)
        Me.veSignalType.CustomEnumItems.Add(ValueEditorItem4)
        Me.veSignalType.CustomEnumItems.Add(ValueEditorItem5)
        Me.veSignalType.EditorLeft = 118
        Me.veSignalType.EditorSize = New System.Drawing.Size(172, 20)
        Me.veSignalType.FieldName = "Signal type:"
        Me.veSignalType.Location = New System.Drawing.Point(12, 9)
        Me.veSignalType.Name = "veSignalType"
        Me.veSignalType.ObjectQuery = "SignalType"
        Me.veSignalType.RangeVisible = False
        Me.veSignalType.Size = New System.Drawing.Size(307, 22)
        Me.veSignalType.TabIndex = 0
        Me.veSignalType.UnitsVisible = False
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'HardwareOutputConfiguration
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(549, 218)
        Me.Controls.Add(Me.objPanel)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "134")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HardwareOutputConfiguration"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Hardware Output Configuration"
        Me.Panel2.ResumeLayout(False)
        Me.objPanel.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        CType(Me.veMinValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veMaxValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vePwmPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bfeReverse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veSignalType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents veSignalType As Network.Win.Lon.ValueEditor
    Friend WithEvents GroupBox1 As Network.Win.ObjectGroupBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents objPanel As Network.Win.ObjectPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents FlowLayoutPanel1 As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents veMinValue As Network.Win.Lon.ValueEditor
    Friend WithEvents veMaxValue As Network.Win.Lon.ValueEditor
    Friend WithEvents vePwmPeriod As Network.Win.Lon.ValueEditor
    Friend WithEvents bfeReverse As Network.Win.Lon.BitFieldEditor
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
