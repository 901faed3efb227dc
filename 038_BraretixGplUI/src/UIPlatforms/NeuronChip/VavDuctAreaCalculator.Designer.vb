Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VavDuctAreaCalculator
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
        Me.pnlSettings = New System.Windows.Forms.Panel()
        Me.gbDuctParameters = New System.Windows.Forms.GroupBox()
        Me.FlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.veDuctHeight = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veDuctArea = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veDuctWidth = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veDuctDiameter = New Braretix.Network.Win.Lon.ValueEditor()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbRectangular = New System.Windows.Forms.RadioButton()
        Me.rbRound = New System.Windows.Forms.RadioButton()
        Me.Panel2.SuspendLayout()
        Me.pnlSettings.SuspendLayout()
        Me.gbDuctParameters.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.veDuctHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veDuctArea, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veDuctWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veDuctDiameter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 199)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(375, 45)
        Me.Panel2.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(216, 10)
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
        Me.btnCancel.Location = New System.Drawing.Point(297, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'pnlSettings
        '
        Me.pnlSettings.Controls.Add(Me.gbDuctParameters)
        Me.pnlSettings.Controls.Add(Me.GroupBox1)
        Me.pnlSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSettings.Location = New System.Drawing.Point(0, 0)
        Me.pnlSettings.Margin = New System.Windows.Forms.Padding(8)
        Me.pnlSettings.Name = "pnlSettings"
        Me.pnlSettings.Padding = New System.Windows.Forms.Padding(8)
        Me.pnlSettings.Size = New System.Drawing.Size(375, 199)
        Me.pnlSettings.TabIndex = 25
        '
        'gbDuctParameters
        '
        Me.gbDuctParameters.Controls.Add(Me.FlowLayoutPanel1)
        Me.gbDuctParameters.Controls.Add(Me.veDuctWidth)
        Me.gbDuctParameters.Controls.Add(Me.veDuctDiameter)
        Me.gbDuctParameters.Location = New System.Drawing.Point(11, 80)
        Me.gbDuctParameters.Name = "gbDuctParameters"
        Me.gbDuctParameters.Size = New System.Drawing.Size(352, 108)
        Me.gbDuctParameters.TabIndex = 1
        Me.gbDuctParameters.TabStop = False
        Me.gbDuctParameters.Text = "Round"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.veDuctHeight)
        Me.FlowLayoutPanel1.Controls.Add(Me.veDuctArea)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(6, 46)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(340, 56)
        Me.FlowLayoutPanel1.TabIndex = 41
        '
        'veDuctHeight
        '
        Me.veDuctHeight.EditorLeft = 90
        Me.veDuctHeight.EditorSize = New System.Drawing.Size(75, 20)
        Me.veDuctHeight.FieldName = "Duct height:"
        Me.veDuctHeight.InheritObject = False
        Me.veDuctHeight.Location = New System.Drawing.Point(3, 3)
        Me.veDuctHeight.MinimumValue = 0.0R
        Me.veDuctHeight.Name = "veDuctHeight"
        Me.veDuctHeight.NumericFormat = "0.##"
        Me.veDuctHeight.ObjectQuery = Nothing
        Me.veDuctHeight.Size = New System.Drawing.Size(326, 22)
        Me.veDuctHeight.TabIndex = 41
        '
        'veDuctArea
        '
        Me.veDuctArea.EditorLeft = 90
        Me.veDuctArea.EditorSize = New System.Drawing.Size(75, 20)
        Me.veDuctArea.FieldName = "Calculated area:"
        Me.veDuctArea.InheritObject = False
        Me.veDuctArea.Location = New System.Drawing.Point(3, 31)
        Me.veDuctArea.MinimumValue = 0.0R
        Me.veDuctArea.Name = "veDuctArea"
        Me.veDuctArea.NumericFormat = "0.##"
        Me.veDuctArea.ObjectQuery = Nothing
        Me.veDuctArea.ReadOnly = True
        Me.veDuctArea.Size = New System.Drawing.Size(326, 22)
        Me.veDuctArea.TabIndex = 42
        '
        'veDuctWidth
        '
        Me.veDuctWidth.EditorLeft = 90
        Me.veDuctWidth.EditorSize = New System.Drawing.Size(75, 20)
        Me.veDuctWidth.FieldName = "Duct width:"
        Me.veDuctWidth.InheritObject = False
        Me.veDuctWidth.Location = New System.Drawing.Point(9, 20)
        Me.veDuctWidth.MinimumValue = 0.0R
        Me.veDuctWidth.Name = "veDuctWidth"
        Me.veDuctWidth.NumericFormat = "0.##"
        Me.veDuctWidth.ObjectQuery = Nothing
        Me.veDuctWidth.Size = New System.Drawing.Size(337, 22)
        Me.veDuctWidth.TabIndex = 38
        '
        'veDuctDiameter
        '
        Me.veDuctDiameter.EditorLeft = 90
        Me.veDuctDiameter.EditorSize = New System.Drawing.Size(75, 20)
        Me.veDuctDiameter.FieldName = "Duct diameter:"
        Me.veDuctDiameter.InheritObject = False
        Me.veDuctDiameter.Location = New System.Drawing.Point(9, 20)
        Me.veDuctDiameter.MinimumValue = 0.0R
        Me.veDuctDiameter.Name = "veDuctDiameter"
        Me.veDuctDiameter.NumericFormat = "0.##"
        Me.veDuctDiameter.ObjectQuery = Nothing
        Me.veDuctDiameter.Size = New System.Drawing.Size(283, 22)
        Me.veDuctDiameter.TabIndex = 37
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbRectangular)
        Me.GroupBox1.Controls.Add(Me.rbRound)
        Me.GroupBox1.Location = New System.Drawing.Point(11, 11)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(353, 63)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Duct Shape"
        '
        'rbRectangular
        '
        Me.rbRectangular.AutoSize = True
        Me.rbRectangular.Location = New System.Drawing.Point(138, 19)
        Me.rbRectangular.Name = "rbRectangular"
        Me.rbRectangular.Padding = New System.Windows.Forms.Padding(8)
        Me.rbRectangular.Size = New System.Drawing.Size(99, 33)
        Me.rbRectangular.TabIndex = 1
        Me.rbRectangular.Text = "Rectangular"
        Me.rbRectangular.UseVisualStyleBackColor = True
        '
        'rbRound
        '
        Me.rbRound.AutoSize = True
        Me.rbRound.Checked = True
        Me.rbRound.Location = New System.Drawing.Point(14, 19)
        Me.rbRound.Name = "rbRound"
        Me.rbRound.Padding = New System.Windows.Forms.Padding(8)
        Me.rbRound.Size = New System.Drawing.Size(73, 33)
        Me.rbRound.TabIndex = 0
        Me.rbRound.TabStop = True
        Me.rbRound.Text = "Round"
        Me.rbRound.UseVisualStyleBackColor = True
        '
        'VavDuctAreaCalculator
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(375, 244)
        Me.Controls.Add(Me.pnlSettings)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "VavDuctAreaCalculator"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Duct Area Calculator"
        Me.Panel2.ResumeLayout(False)
        Me.pnlSettings.ResumeLayout(False)
        Me.gbDuctParameters.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        CType(Me.veDuctHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veDuctArea, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veDuctWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veDuctDiameter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel2 As Panel
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents pnlSettings As Panel
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents rbRectangular As RadioButton
    Friend WithEvents rbRound As RadioButton
    Friend WithEvents gbDuctParameters As GroupBox
    Friend WithEvents veDuctWidth As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veDuctDiameter As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents FlowLayoutPanel1 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents veDuctHeight As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veDuctArea As Braretix.Network.Win.Lon.ValueEditor
End Class
End Namespace
