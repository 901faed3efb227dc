Option Strict On
Option Explicit On
Option Infer Off
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RenameItem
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
        Me.PanelValueType = New System.Windows.Forms.Panel()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.LabelValueType = New Infragistics.Win.Misc.UltraLabel()
        Me.GroupBoxType = New Infragistics.Win.Misc.UltraGroupBox()
        Me.PanelPaddingAfterGroup = New System.Windows.Forms.Panel()
        Me.PanelWarning = New System.Windows.Forms.Panel()
        Me.LabelWarning = New System.Windows.Forms.Label()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.ButtonOK = New Infragistics.Win.Misc.UltraButton()
        Me.ButtonCancel = New Infragistics.Win.Misc.UltraButton()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.PanelValueType.SuspendLayout()
        CType(Me.GroupBoxType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxType.SuspendLayout()
        Me.PanelPaddingAfterGroup.SuspendLayout()
        Me.PanelWarning.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelValueType
        '
        Me.PanelValueType.Controls.Add(Me.TextBox1)
        Me.PanelValueType.Controls.Add(Me.LabelValueType)
        Me.PanelValueType.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelValueType.Location = New System.Drawing.Point(6, 6)
        Me.PanelValueType.Name = "PanelValueType"
        Me.PanelValueType.Padding = New System.Windows.Forms.Padding(3)
        Me.PanelValueType.Size = New System.Drawing.Size(261, 28)
        Me.PanelValueType.TabIndex = 30
        '
        'TextBox1
        '
        Me.TextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBox1.Location = New System.Drawing.Point(71, 3)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(187, 20)
        Me.TextBox1.TabIndex = 0
        '
        'LabelValueType
        '
        Me.LabelValueType.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelValueType.Location = New System.Drawing.Point(3, 3)
        Me.LabelValueType.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelValueType.Name = "LabelValueType"
        Me.LabelValueType.Padding = New System.Drawing.Size(0, 4)
        Me.LabelValueType.Size = New System.Drawing.Size(68, 22)
        Me.LabelValueType.TabIndex = 0
        Me.LabelValueType.Text = "New Name"
        '
        'GroupBoxType
        '
        Me.GroupBoxType.ContentPadding.Bottom = 3
        Me.GroupBoxType.ContentPadding.Left = 3
        Me.GroupBoxType.ContentPadding.Right = 3
        Me.GroupBoxType.ContentPadding.Top = 6
        Me.GroupBoxType.Controls.Add(Me.PanelPaddingAfterGroup)
        Me.GroupBoxType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxType.Location = New System.Drawing.Point(3, 3)
        Me.GroupBoxType.Name = "GroupBoxType"
        Me.GroupBoxType.Size = New System.Drawing.Size(285, 57)
        Me.GroupBoxType.TabIndex = 31
        '
        'PanelPaddingAfterGroup
        '
        Me.PanelPaddingAfterGroup.Controls.Add(Me.PanelWarning)
        Me.PanelPaddingAfterGroup.Controls.Add(Me.PanelValueType)
        Me.PanelPaddingAfterGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPaddingAfterGroup.Location = New System.Drawing.Point(6, 6)
        Me.PanelPaddingAfterGroup.Name = "PanelPaddingAfterGroup"
        Me.PanelPaddingAfterGroup.Padding = New System.Windows.Forms.Padding(6)
        Me.PanelPaddingAfterGroup.Size = New System.Drawing.Size(273, 45)
        Me.PanelPaddingAfterGroup.TabIndex = 31
        '
        'PanelWarning
        '
        Me.PanelWarning.Controls.Add(Me.LabelWarning)
        Me.PanelWarning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelWarning.Location = New System.Drawing.Point(6, 34)
        Me.PanelWarning.Name = "PanelWarning"
        Me.PanelWarning.Padding = New System.Windows.Forms.Padding(12)
        Me.PanelWarning.Size = New System.Drawing.Size(261, 5)
        Me.PanelWarning.TabIndex = 31
        '
        'LabelWarning
        '
        Me.LabelWarning.AutoSize = True
        Me.LabelWarning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelWarning.Location = New System.Drawing.Point(12, 12)
        Me.LabelWarning.Name = "LabelWarning"
        Me.LabelWarning.Size = New System.Drawing.Size(0, 13)
        Me.LabelWarning.TabIndex = 0
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.ButtonOK)
        Me.PanelButtons.Controls.Add(Me.ButtonCancel)
        Me.PanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelButtons.Location = New System.Drawing.Point(3, 60)
        Me.PanelButtons.MaximumSize = New System.Drawing.Size(2000, 36)
        Me.PanelButtons.MinimumSize = New System.Drawing.Size(0, 36)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(285, 36)
        Me.PanelButtons.TabIndex = 32
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(125, 11)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 1
        Me.ButtonOK.Text = "OK"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(206, 11)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "Cancel"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "D:\Tfs\Gfx\Dev\Software\App\Src\Braretix.Scheduler\OdmFiles\Braretix Controls\GPI C" &
    "alendar-Schedule Tool.chm"
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'RenameItem
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(291, 99)
        Me.Controls.Add(Me.GroupBoxType)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "10")
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(500, 250)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(187, 127)
        Me.Name = "RenameItem"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Rename"
        Me.TopMost = True
        Me.PanelValueType.ResumeLayout(False)
        Me.PanelValueType.PerformLayout()
        CType(Me.GroupBoxType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxType.ResumeLayout(False)
        Me.PanelPaddingAfterGroup.ResumeLayout(False)
        Me.PanelWarning.ResumeLayout(False)
        Me.PanelWarning.PerformLayout()
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelValueType As Panel
    Friend WithEvents LabelValueType As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents GroupBoxType As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents PanelButtons As Panel
    Friend WithEvents ButtonOK As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ButtonCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents PanelPaddingAfterGroup As Panel
    Friend WithEvents PanelWarning As Panel
    Friend WithEvents LabelWarning As Label
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
