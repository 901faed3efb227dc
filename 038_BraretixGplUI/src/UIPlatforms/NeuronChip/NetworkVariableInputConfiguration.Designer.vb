Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetworkVariableInputConfiguration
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NetworkVariableInputConfiguration))
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.objPanel = New Braretix.Network.Win.ObjectPanel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.picWarning = New System.Windows.Forms.PictureBox()
        Me.lblIsBoundWarning = New System.Windows.Forms.Label()
        Me.veMaxReceiveTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.bfePersistent = New Braretix.Network.Win.Lon.BitFieldEditor()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.Panel2.SuspendLayout()
        Me.objPanel.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veMaxReceiveTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bfePersistent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 106)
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
        Me.objPanel.Size = New System.Drawing.Size(549, 106)
        Me.objPanel.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.picWarning)
        Me.GroupBox1.Controls.Add(Me.lblIsBoundWarning)
        Me.GroupBox1.Controls.Add(Me.veMaxReceiveTime)
        Me.GroupBox1.Controls.Add(Me.bfePersistent)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(8, 3, 3, 3)
        Me.GroupBox1.Size = New System.Drawing.Size(525, 94)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Settings"
        '
        'picWarning
        '
        Me.picWarning.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.picWarning.Image = CType(resources.GetObject("picWarning.Image"), System.Drawing.Image)
        Me.picWarning.Location = New System.Drawing.Point(16, 67)
        Me.picWarning.Name = "picWarning"
        Me.picWarning.Size = New System.Drawing.Size(16, 16)
        Me.picWarning.TabIndex = 3
        Me.picWarning.TabStop = False
        '
        'lblIsBoundWarning
        '
        Me.lblIsBoundWarning.AutoSize = True
        Me.lblIsBoundWarning.Location = New System.Drawing.Point(34, 70)
        Me.lblIsBoundWarning.Name = "lblIsBoundWarning"
        Me.lblIsBoundWarning.Size = New System.Drawing.Size(426, 13)
        Me.lblIsBoundWarning.TabIndex = 2
        Me.lblIsBoundWarning.Text = "This Network Variable is currently bound and the ""Persistent"" settings will not t" & _
            "ake effect."
        '
        'veMaxReceiveTime
        '
        Me.veMaxReceiveTime.EditorLeft = 110
        Me.veMaxReceiveTime.EditorSize = New System.Drawing.Size(172, 20)
        Me.veMaxReceiveTime.FieldName = "Max receive time:"
        Me.veMaxReceiveTime.Location = New System.Drawing.Point(11, 19)
        Me.veMaxReceiveTime.MinimumValue = 0.0R
        Me.veMaxReceiveTime.Name = "veMaxReceiveTime"
        Me.veMaxReceiveTime.ObjectQuery = "MaxReceiveTime"
        Me.veMaxReceiveTime.Size = New System.Drawing.Size(496, 22)
        Me.veMaxReceiveTime.TabIndex = 0
        '
        'bfePersistent
        '
        Me.bfePersistent.EditorLeft = 5
        Me.bfePersistent.FieldName = ""
        Me.bfePersistent.FieldNameVisible = False
        Me.bfePersistent.LabelOn = "Persistent"
        Me.bfePersistent.Location = New System.Drawing.Point(11, 47)
        Me.bfePersistent.Name = "bfePersistent"
        Me.bfePersistent.ObjectQuery = "Mode"
        Me.bfePersistent.OffValue = Braretix.Network.Win.Lon.BitFieldEditorOffValue.Zero
        Me.bfePersistent.OffValueCustom = 2
        Me.bfePersistent.Size = New System.Drawing.Size(496, 20)
        Me.bfePersistent.TabIndex = 1
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'NetworkVariableInputConfiguration
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(549, 151)
        Me.Controls.Add(Me.objPanel)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "136")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NetworkVariableInputConfiguration"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Network Variable Input Configuration"
        Me.Panel2.ResumeLayout(False)
        Me.objPanel.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veMaxReceiveTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bfePersistent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents objPanel As Braretix.Network.Win.ObjectPanel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents veMaxReceiveTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents bfePersistent As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents lblIsBoundWarning As System.Windows.Forms.Label
    Friend WithEvents picWarning As System.Windows.Forms.PictureBox
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
