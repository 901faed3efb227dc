Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FloatingHardwareOutputConfiguration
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
        Dim ValueEditorItem1 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem2 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Me.objPanel = New Braretix.Network.Win.ObjectPanel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cboClose = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboOpen = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnlSettings = New System.Windows.Forms.Panel()
        Me.veMinPulseOn = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veMinPulseOff = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veOnInitResync = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veDriveTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.objPanel.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.pnlSettings.SuspendLayout()
        CType(Me.veMinPulseOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veMinPulseOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veOnInitResync, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veDriveTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'objPanel
        '
        Me.objPanel.Controls.Add(Me.GroupBox1)
        Me.objPanel.Controls.Add(Me.Panel2)
        Me.objPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.objPanel.Location = New System.Drawing.Point(0, 0)
        Me.objPanel.Name = "objPanel"
        Me.objPanel.Size = New System.Drawing.Size(549, 254)
        Me.objPanel.TabIndex = 7
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.cboClose)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.cboOpen)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.pnlSettings)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(8, 3, 3, 3)
        Me.GroupBox1.Size = New System.Drawing.Size(525, 190)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Settings"
        '
        'cboClose
        '
        Me.cboClose.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboClose.FormattingEnabled = True
        Me.cboClose.Location = New System.Drawing.Point(118, 20)
        Me.cboClose.Name = "cboClose"
        Me.cboClose.Size = New System.Drawing.Size(171, 21)
        Me.cboClose.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 13)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Close:"
        '
        'cboOpen
        '
        Me.cboOpen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOpen.FormattingEnabled = True
        Me.cboOpen.Location = New System.Drawing.Point(118, 47)
        Me.cboOpen.Name = "cboOpen"
        Me.cboOpen.Size = New System.Drawing.Size(171, 21)
        Me.cboOpen.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 13)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Open:"
        '
        'pnlSettings
        '
        Me.pnlSettings.Controls.Add(Me.veMinPulseOn)
        Me.pnlSettings.Controls.Add(Me.veMinPulseOff)
        Me.pnlSettings.Controls.Add(Me.veOnInitResync)
        Me.pnlSettings.Controls.Add(Me.veDriveTime)
        Me.pnlSettings.Enabled = False
        Me.pnlSettings.Location = New System.Drawing.Point(8, 75)
        Me.pnlSettings.Name = "pnlSettings"
        Me.pnlSettings.Size = New System.Drawing.Size(506, 108)
        Me.pnlSettings.TabIndex = 16
        '
        'veMinPulseOn
        '
        Me.veMinPulseOn.AllowComboEditing = False
        Me.veMinPulseOn.CustomUnits = "seconds"
        Me.veMinPulseOn.EditorLeft = 110
        Me.veMinPulseOn.EditorSize = New System.Drawing.Size(172, 20)
        Me.veMinPulseOn.FieldName = "Min pulse on:"
        Me.veMinPulseOn.Location = New System.Drawing.Point(0, 0)
        Me.veMinPulseOn.MaximumValue = 1000.0R
        Me.veMinPulseOn.MinimumValue = 0.0R
        Me.veMinPulseOn.Name = "veMinPulseOn"
        Me.veMinPulseOn.NumericScaling = 0.1R
        Me.veMinPulseOn.ObjectQuery = "MinPulseOn"
        Me.veMinPulseOn.Size = New System.Drawing.Size(496, 22)
        Me.veMinPulseOn.TabIndex = 0
        '
        'veMinPulseOff
        '
        Me.veMinPulseOff.AllowComboEditing = False
        Me.veMinPulseOff.CustomUnits = "seconds"
        Me.veMinPulseOff.EditorLeft = 110
        Me.veMinPulseOff.EditorSize = New System.Drawing.Size(172, 20)
        Me.veMinPulseOff.FieldName = "Min pulse off:"
        Me.veMinPulseOff.Location = New System.Drawing.Point(0, 28)
        Me.veMinPulseOff.MaximumValue = 1000.0R
        Me.veMinPulseOff.MinimumValue = 0.0R
        Me.veMinPulseOff.Name = "veMinPulseOff"
        Me.veMinPulseOff.NumericScaling = 0.1R
        Me.veMinPulseOff.ObjectQuery = "MinPulseOff"
        Me.veMinPulseOff.Size = New System.Drawing.Size(496, 22)
        Me.veMinPulseOff.TabIndex = 1
        '
        'veOnInitResync
        '
        Me.veOnInitResync.AllowComboEditing = False
        Me.veOnInitResync.CustomEnumEnabled = True
        ValueEditorItem1.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
        ValueEditorItem1.DisplayName = "Full close"
        ValueEditorItem1.NumericValue = 0.0R
        ValueEditorItem2.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Custom
        ValueEditorItem2.DisplayName = "Full open"
        ValueEditorItem2.NumericValue = 1.0R
        Me.veOnInitResync.CustomEnumItems.Add(ValueEditorItem1)
        Me.veOnInitResync.CustomEnumItems.Add(ValueEditorItem2)
        Me.veOnInitResync.EditorLeft = 110
        Me.veOnInitResync.EditorSize = New System.Drawing.Size(172, 20)
        Me.veOnInitResync.FieldName = "On init resync:"
        Me.veOnInitResync.Location = New System.Drawing.Point(0, 84)
        Me.veOnInitResync.Name = "veOnInitResync"
        Me.veOnInitResync.ObjectQuery = "Direction/RootFieldNode/Nodes(1)"
        Me.veOnInitResync.RangeVisible = False
        Me.veOnInitResync.Size = New System.Drawing.Size(496, 22)
        Me.veOnInitResync.TabIndex = 3
        Me.veOnInitResync.UnitsVisible = False
        '
        'veDriveTime
        '
        Me.veDriveTime.AllowComboEditing = False
        Me.veDriveTime.CustomUnits = "seconds"
        Me.veDriveTime.EditorLeft = 110
        Me.veDriveTime.EditorSize = New System.Drawing.Size(172, 20)
        Me.veDriveTime.FieldName = "Drive time:"
        Me.veDriveTime.Location = New System.Drawing.Point(0, 56)
        Me.veDriveTime.MaximumValue = 1000.0R
        Me.veDriveTime.MinimumValue = 0.0R
        Me.veDriveTime.Name = "veDriveTime"
        Me.veDriveTime.NumericScaling = 0.1R
        Me.veDriveTime.ObjectQuery = "DriveTime"
        Me.veDriveTime.Size = New System.Drawing.Size(496, 22)
        Me.veDriveTime.TabIndex = 2
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 209)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(549, 45)
        Me.Panel2.TabIndex = 8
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
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'FloatingHardwareOutputConfiguration
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(549, 254)
        Me.Controls.Add(Me.objPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "132")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FloatingHardwareOutputConfiguration"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Floating Hardware Output Configuration"
        Me.objPanel.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.pnlSettings.ResumeLayout(False)
        CType(Me.veMinPulseOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veMinPulseOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veOnInitResync, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veDriveTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents objPanel As Network.Win.ObjectPanel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents veMinPulseOn As Network.Win.Lon.ValueEditor
    Friend WithEvents veMinPulseOff As Network.Win.Lon.ValueEditor
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents veOnInitResync As Network.Win.Lon.ValueEditor
    Friend WithEvents veDriveTime As Network.Win.Lon.ValueEditor
    Friend WithEvents pnlSettings As System.Windows.Forms.Panel
    Friend WithEvents cboOpen As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboClose As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
