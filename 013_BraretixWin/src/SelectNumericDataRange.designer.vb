Partial Class SelectNumericDataRange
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
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.LabelStartValue = New System.Windows.Forms.Label()
        Me.TextBoxMinValue = New System.Windows.Forms.TextBox()
        Me.LabelLength = New System.Windows.Forms.Label()
        Me.TextBoxMaxValue = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(297, 83)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 0
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(216, 83)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'LabelStartValue
        '
        Me.LabelStartValue.AutoSize = True
        Me.LabelStartValue.Location = New System.Drawing.Point(12, 16)
        Me.LabelStartValue.Name = "LabelStartValue"
        Me.LabelStartValue.Size = New System.Drawing.Size(56, 13)
        Me.LabelStartValue.TabIndex = 1
        Me.LabelStartValue.Text = "Min value:"
        '
        'TextBoxMinValue
        '
        Me.TextBoxMinValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxMinValue.Location = New System.Drawing.Point(80, 13)
        Me.TextBoxMinValue.Name = "TextBoxStartValue"
        Me.TextBoxMinValue.Size = New System.Drawing.Size(292, 20)
        Me.TextBoxMinValue.TabIndex = 2
        '
        'LabelLength
        '
        Me.LabelLength.AutoSize = True
        Me.LabelLength.Location = New System.Drawing.Point(12, 42)
        Me.LabelLength.Name = "LabelLength"
        Me.LabelLength.Size = New System.Drawing.Size(59, 13)
        Me.LabelLength.TabIndex = 1
        Me.LabelLength.Text = "Max value:"
        '
        'TextBoxMaxValue
        '
        Me.TextBoxMaxValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxMaxValue.Location = New System.Drawing.Point(80, 39)
        Me.TextBoxMaxValue.Name = "TextBoxLength"
        Me.TextBoxMaxValue.Size = New System.Drawing.Size(292, 20)
        Me.TextBoxMaxValue.TabIndex = 2
        '
        'SelectNumericDataRange
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(384, 118)
        Me.Controls.Add(Me.TextBoxMaxValue)
        Me.Controls.Add(Me.LabelLength)
        Me.Controls.Add(Me.TextBoxMinValue)
        Me.Controls.Add(Me.LabelStartValue)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectNumericDataRange"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Numeric Data Range"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents LabelStartValue As System.Windows.Forms.Label
    Friend WithEvents TextBoxMinValue As System.Windows.Forms.TextBox
    Friend WithEvents LabelLength As System.Windows.Forms.Label
    Friend WithEvents TextBoxMaxValue As System.Windows.Forms.TextBox

End Class
