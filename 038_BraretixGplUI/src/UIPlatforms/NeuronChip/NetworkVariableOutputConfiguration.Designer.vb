Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetworkVariableOutputConfiguration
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
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.objPanel = New Braretix.Network.Win.ObjectPanel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.veMinSendTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veMaxSendTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.Panel2.SuspendLayout()
        Me.objPanel.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.veMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veMaxSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 100)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(549, 45)
        Me.Panel2.TabIndex = 1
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
        'objPanel
        '
        Me.objPanel.Controls.Add(Me.GroupBox1)
        Me.objPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.objPanel.Location = New System.Drawing.Point(0, 0)
        Me.objPanel.Name = "objPanel"
        Me.objPanel.Size = New System.Drawing.Size(549, 100)
        Me.objPanel.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.veMinSendTime)
        Me.GroupBox1.Controls.Add(Me.veMaxSendTime)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(8, 3, 3, 3)
        Me.GroupBox1.Size = New System.Drawing.Size(525, 88)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Settings"
        '
        'veMinSendTime
        '
        Me.veMinSendTime.EditorLeft = 110
        Me.veMinSendTime.EditorSize = New System.Drawing.Size(172, 20)
        Me.veMinSendTime.FieldName = "Min send time:"
        Me.veMinSendTime.Location = New System.Drawing.Point(11, 19)
        Me.veMinSendTime.MinimumValue = 0.0R
        Me.veMinSendTime.Name = "veMinSendTime"
        Me.veMinSendTime.ObjectQuery = "MinSendTime"
        Me.veMinSendTime.Size = New System.Drawing.Size(496, 22)
        Me.veMinSendTime.TabIndex = 0
        '
        'veMaxSendTime
        '
        Me.veMaxSendTime.EditorLeft = 110
        Me.veMaxSendTime.EditorSize = New System.Drawing.Size(172, 20)
        Me.veMaxSendTime.FieldName = "Max send time:"
        Me.veMaxSendTime.Location = New System.Drawing.Point(11, 47)
        Me.veMaxSendTime.MinimumValue = 0.0R
        Me.veMaxSendTime.Name = "veMaxSendTime"
        Me.veMaxSendTime.ObjectQuery = "MaxSendTime"
        Me.veMaxSendTime.Size = New System.Drawing.Size(496, 22)
        Me.veMaxSendTime.TabIndex = 1
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'NetworkVariableOutputConfiguration
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(549, 145)
        Me.Controls.Add(Me.objPanel)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "137")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NetworkVariableOutputConfiguration"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Network Variable Output Configuration"
        Me.Panel2.ResumeLayout(False)
        Me.objPanel.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.veMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veMaxSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents objPanel As Braretix.Network.Win.ObjectPanel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents veMinSendTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veMaxSendTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
