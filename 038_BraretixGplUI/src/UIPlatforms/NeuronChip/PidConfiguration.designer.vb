Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PidConfiguration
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
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.objPanel = New Braretix.Network.Win.ObjectPanel()
        Me.gbAdvanced = New System.Windows.Forms.GroupBox()
        Me.bfeReverse = New Braretix.Network.Win.Lon.BitFieldEditor()
        Me.vePropBand = New Braretix.Network.Win.Lon.ValueEditor()
        Me.ValueEditor2 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veDerivativeTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veIntegralTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veDerivativeGain = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veIntegralGain = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veDeadBand = New Braretix.Network.Win.Lon.ValueEditor()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.Panel2.SuspendLayout()
        Me.objPanel.SuspendLayout()
        Me.gbAdvanced.SuspendLayout()
        CType(Me.bfeReverse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vePropBand, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ValueEditor2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veDerivativeTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veIntegralTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veDerivativeGain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veIntegralGain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veDeadBand, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 260)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(549, 45)
        Me.Panel2.TabIndex = 9
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(383, 10)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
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
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'objPanel
        '
        Me.objPanel.Controls.Add(Me.gbAdvanced)
        Me.objPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.objPanel.Location = New System.Drawing.Point(0, 0)
        Me.objPanel.Name = "objPanel"
        Me.objPanel.Size = New System.Drawing.Size(549, 305)
        Me.objPanel.TabIndex = 0
        '
        'gbAdvanced
        '
        Me.gbAdvanced.Controls.Add(Me.bfeReverse)
        Me.gbAdvanced.Controls.Add(Me.vePropBand)
        Me.gbAdvanced.Controls.Add(Me.ValueEditor2)
        Me.gbAdvanced.Controls.Add(Me.veDerivativeTime)
        Me.gbAdvanced.Controls.Add(Me.veIntegralTime)
        Me.gbAdvanced.Controls.Add(Me.veDerivativeGain)
        Me.gbAdvanced.Controls.Add(Me.veIntegralGain)
        Me.gbAdvanced.Controls.Add(Me.veDeadBand)
        Me.gbAdvanced.Location = New System.Drawing.Point(12, 12)
        Me.gbAdvanced.Name = "gbAdvanced"
        Me.gbAdvanced.Size = New System.Drawing.Size(525, 242)
        Me.gbAdvanced.TabIndex = 1
        Me.gbAdvanced.TabStop = False
        Me.gbAdvanced.Text = "Settings"
        '
        'bfeReverse
        '
        Me.bfeReverse.EditorLeft = 5
        Me.bfeReverse.FieldNameVisible = False
        Me.bfeReverse.LabelOn = "Reverse action"
        Me.bfeReverse.Location = New System.Drawing.Point(11, 215)
        Me.bfeReverse.Name = "bfeReverse"
        Me.bfeReverse.ObjectQuery = "Reversed"
        Me.bfeReverse.Size = New System.Drawing.Size(107, 20)
        Me.bfeReverse.TabIndex = 9
        '
        'vePropBand
        '
        Me.vePropBand.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.vePropBand.CustomUnits = "Unit"
        Me.vePropBand.EditorLeft = 110
        Me.vePropBand.EditorSize = New System.Drawing.Size(172, 20)
        Me.vePropBand.FieldName = "Proportional band:"
        Me.vePropBand.Location = New System.Drawing.Point(11, 19)
        Me.vePropBand.Name = "vePropBand"
        Me.vePropBand.NumericFormat = "0.0"
        Me.vePropBand.NumericScaling = 0.1R
        Me.vePropBand.ObjectQuery = "ProportionalBand"
        Me.vePropBand.Size = New System.Drawing.Size(508, 22)
        Me.vePropBand.TabIndex = 0
        '
        'ValueEditor2
        '
        Me.ValueEditor2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValueEditor2.EditorLeft = 110
        Me.ValueEditor2.EditorSize = New System.Drawing.Size(172, 20)
        Me.ValueEditor2.FieldName = "Bias:"
        Me.ValueEditor2.Location = New System.Drawing.Point(11, 187)
        Me.ValueEditor2.MaximumValue = 100R
        Me.ValueEditor2.MinimumValue = 0R
        Me.ValueEditor2.Name = "ValueEditor2"
        Me.ValueEditor2.NumericFormat = "0.0"
        Me.ValueEditor2.NumericScaling = 0.1R
        Me.ValueEditor2.ObjectQuery = "Bias"
        Me.ValueEditor2.Size = New System.Drawing.Size(508, 22)
        Me.ValueEditor2.TabIndex = 6
        Me.ValueEditor2.UnitsVisible = False
        '
        'veDerivativeTime
        '
        Me.veDerivativeTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.veDerivativeTime.EditorLeft = 110
        Me.veDerivativeTime.EditorSize = New System.Drawing.Size(172, 20)
        Me.veDerivativeTime.FieldName = "Derivative time:"
        Me.veDerivativeTime.Location = New System.Drawing.Point(11, 131)
        Me.veDerivativeTime.Name = "veDerivativeTime"
        Me.veDerivativeTime.NumericFormat = "0.0"
        Me.veDerivativeTime.ObjectQuery = "DerivativeTime"
        Me.veDerivativeTime.Size = New System.Drawing.Size(508, 22)
        Me.veDerivativeTime.TabIndex = 4
        '
        'veIntegralTime
        '
        Me.veIntegralTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.veIntegralTime.EditorLeft = 110
        Me.veIntegralTime.EditorSize = New System.Drawing.Size(172, 20)
        Me.veIntegralTime.FieldName = "Integral time:"
        Me.veIntegralTime.Location = New System.Drawing.Point(11, 75)
        Me.veIntegralTime.Name = "veIntegralTime"
        Me.veIntegralTime.NumericFormat = "0.0"
        Me.veIntegralTime.ObjectQuery = "IntegralTime"
        Me.veIntegralTime.Size = New System.Drawing.Size(508, 22)
        Me.veIntegralTime.TabIndex = 2
        '
        'veDerivativeGain
        '
        Me.veDerivativeGain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.veDerivativeGain.CustomUnits = "%/Unit"
        Me.veDerivativeGain.EditorLeft = 110
        Me.veDerivativeGain.EditorSize = New System.Drawing.Size(172, 20)
        Me.veDerivativeGain.FieldName = "Derivative gain:"
        Me.veDerivativeGain.Location = New System.Drawing.Point(11, 103)
        Me.veDerivativeGain.Name = "veDerivativeGain"
        Me.veDerivativeGain.NumericFormat = "0.0"
        Me.veDerivativeGain.NumericScaling = 0.1R
        Me.veDerivativeGain.ObjectQuery = "DerivativeGain"
        Me.veDerivativeGain.Size = New System.Drawing.Size(508, 22)
        Me.veDerivativeGain.TabIndex = 3
        '
        'veIntegralGain
        '
        Me.veIntegralGain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.veIntegralGain.CustomUnits = "%/Unit"
        Me.veIntegralGain.EditorLeft = 110
        Me.veIntegralGain.EditorSize = New System.Drawing.Size(172, 20)
        Me.veIntegralGain.FieldName = "Integral gain:"
        Me.veIntegralGain.Location = New System.Drawing.Point(11, 47)
        Me.veIntegralGain.Name = "veIntegralGain"
        Me.veIntegralGain.NumericFormat = "0.0"
        Me.veIntegralGain.NumericScaling = 0.1R
        Me.veIntegralGain.ObjectQuery = "IntegralGain"
        Me.veIntegralGain.Size = New System.Drawing.Size(508, 22)
        Me.veIntegralGain.TabIndex = 1
        '
        'veDeadBand
        '
        Me.veDeadBand.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.veDeadBand.CustomUnits = "Unit"
        Me.veDeadBand.EditorLeft = 110
        Me.veDeadBand.EditorSize = New System.Drawing.Size(172, 20)
        Me.veDeadBand.FieldName = "Deadband:"
        Me.veDeadBand.Location = New System.Drawing.Point(11, 159)
        Me.veDeadBand.Name = "veDeadBand"
        Me.veDeadBand.NumericFormat = "0.00"
        Me.veDeadBand.NumericScaling = 0.01R
        Me.veDeadBand.ObjectQuery = "DeadBand"
        Me.veDeadBand.Size = New System.Drawing.Size(508, 22)
        Me.veDeadBand.TabIndex = 5
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'PidConfiguration
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(549, 305)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.objPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "113")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PidConfiguration"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Pid Configuration"
        Me.Panel2.ResumeLayout(False)
        Me.objPanel.ResumeLayout(False)
        Me.gbAdvanced.ResumeLayout(False)
        CType(Me.bfeReverse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vePropBand, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ValueEditor2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veDerivativeTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veIntegralTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veDerivativeGain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veIntegralGain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veDeadBand, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents objPanel As Braretix.Network.Win.ObjectPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents bfeReverse As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents gbAdvanced As System.Windows.Forms.GroupBox
    Friend WithEvents vePropBand As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents ValueEditor2 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veDerivativeTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veIntegralTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veDerivativeGain As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veIntegralGain As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veDeadBand As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
