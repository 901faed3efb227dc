<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BinaryTextEditor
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
        Me.PanelTextBox = New System.Windows.Forms.Panel()
        Me.LabelFalseText = New System.Windows.Forms.Label()
        Me.LabelTrueText = New System.Windows.Forms.Label()
        Me.TextBoxFalseText = New System.Windows.Forms.TextBox()
        Me.TextBoxTrueText = New System.Windows.Forms.TextBox()
        Me.PanelButton = New System.Windows.Forms.Panel()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.TextBoxTypeName = New System.Windows.Forms.TextBox()
        Me.LabelTypeName = New System.Windows.Forms.Label()
        Me.PanelTextBox.SuspendLayout()
        Me.PanelButton.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTextBox
        '
        Me.PanelTextBox.Controls.Add(Me.LabelFalseText)
        Me.PanelTextBox.Controls.Add(Me.LabelTypeName)
        Me.PanelTextBox.Controls.Add(Me.LabelTrueText)
        Me.PanelTextBox.Controls.Add(Me.TextBoxFalseText)
        Me.PanelTextBox.Controls.Add(Me.TextBoxTypeName)
        Me.PanelTextBox.Controls.Add(Me.TextBoxTrueText)
        Me.PanelTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTextBox.Location = New System.Drawing.Point(0, 0)
        Me.PanelTextBox.Name = "PanelTextBox"
        Me.PanelTextBox.Size = New System.Drawing.Size(284, 150)
        Me.PanelTextBox.TabIndex = 0
        '
        'LabelFalseText
        '
        Me.LabelFalseText.AutoSize = True
        Me.LabelFalseText.Location = New System.Drawing.Point(12, 74)
        Me.LabelFalseText.Name = "LabelFalseText"
        Me.LabelFalseText.Size = New System.Drawing.Size(59, 13)
        Me.LabelFalseText.TabIndex = 1
        Me.LabelFalseText.Text = "False Text:"
        '
        'LabelTrueText
        '
        Me.LabelTrueText.AutoSize = True
        Me.LabelTrueText.Location = New System.Drawing.Point(12, 48)
        Me.LabelTrueText.Name = "LabelTrueText"
        Me.LabelTrueText.Size = New System.Drawing.Size(56, 13)
        Me.LabelTrueText.TabIndex = 1
        Me.LabelTrueText.Text = "True Text:"
        '
        'TextBoxFalseText
        '
        Me.TextBoxFalseText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxFalseText.Location = New System.Drawing.Point(74, 71)
        Me.TextBoxFalseText.Name = "TextBoxFalseText"
        Me.TextBoxFalseText.Size = New System.Drawing.Size(198, 20)
        Me.TextBoxFalseText.TabIndex = 0
        '
        'TextBoxTrueText
        '
        Me.TextBoxTrueText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxTrueText.Location = New System.Drawing.Point(74, 45)
        Me.TextBoxTrueText.Name = "TextBoxTrueText"
        Me.TextBoxTrueText.Size = New System.Drawing.Size(198, 20)
        Me.TextBoxTrueText.TabIndex = 0
        '
        'PanelButton
        '
        Me.PanelButton.Controls.Add(Me.ButtonOK)
        Me.PanelButton.Controls.Add(Me.ButtonCancel)
        Me.PanelButton.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelButton.Location = New System.Drawing.Point(0, 111)
        Me.PanelButton.Name = "PanelButton"
        Me.PanelButton.Size = New System.Drawing.Size(284, 39)
        Me.PanelButton.TabIndex = 0
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(123, 10)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(204, 10)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 0
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'TextBoxTypeName
        '
        Me.TextBoxTypeName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxTypeName.Location = New System.Drawing.Point(74, 19)
        Me.TextBoxTypeName.Name = "TextBoxTypeName"
        Me.TextBoxTypeName.Size = New System.Drawing.Size(198, 20)
        Me.TextBoxTypeName.TabIndex = 0
        '
        'LabelTypeName
        '
        Me.LabelTypeName.AutoSize = True
        Me.LabelTypeName.Location = New System.Drawing.Point(12, 22)
        Me.LabelTypeName.Name = "LabelTypeName"
        Me.LabelTypeName.Size = New System.Drawing.Size(38, 13)
        Me.LabelTypeName.TabIndex = 1
        Me.LabelTypeName.Text = "Name:"
        '
        'BinaryTextEditor
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(284, 150)
        Me.Controls.Add(Me.PanelButton)
        Me.Controls.Add(Me.PanelTextBox)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(300, 189)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(300, 189)
        Me.Name = "BinaryTextEditor"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Binary Type Text Editor"
        Me.PanelTextBox.ResumeLayout(False)
        Me.PanelTextBox.PerformLayout()
        Me.PanelButton.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelTextBox As System.Windows.Forms.Panel
    Friend WithEvents LabelFalseText As System.Windows.Forms.Label
    Friend WithEvents LabelTrueText As System.Windows.Forms.Label
    Friend WithEvents TextBoxFalseText As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxTrueText As System.Windows.Forms.TextBox
    Friend WithEvents PanelButton As System.Windows.Forms.Panel
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents LabelTypeName As System.Windows.Forms.Label
    Friend WithEvents TextBoxTypeName As System.Windows.Forms.TextBox

End Class
