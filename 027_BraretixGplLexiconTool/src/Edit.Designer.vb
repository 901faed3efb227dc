<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Edit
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
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.TextBoxInputFileName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextBoxOutputFileName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ButtonInputFileName = New System.Windows.Forms.Button
        Me.ButtonOutputName = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(475, 168)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 0
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(394, 168)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'TextBoxInputFileName
        '
        Me.TextBoxInputFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxInputFileName.Location = New System.Drawing.Point(89, 37)
        Me.TextBoxInputFileName.Name = "TextBoxInputFileName"
        Me.TextBoxInputFileName.Size = New System.Drawing.Size(412, 20)
        Me.TextBoxInputFileName.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Input File:"
        '
        'TextBoxOutputFileName
        '
        Me.TextBoxOutputFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxOutputFileName.Location = New System.Drawing.Point(89, 87)
        Me.TextBoxOutputFileName.Name = "TextBoxOutputFileName"
        Me.TextBoxOutputFileName.Size = New System.Drawing.Size(412, 20)
        Me.TextBoxOutputFileName.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(22, 90)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Output File:"
        '
        'ButtonInputFileName
        '
        Me.ButtonInputFileName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonInputFileName.Location = New System.Drawing.Point(508, 34)
        Me.ButtonInputFileName.Name = "ButtonInputFileName"
        Me.ButtonInputFileName.Size = New System.Drawing.Size(35, 23)
        Me.ButtonInputFileName.TabIndex = 0
        Me.ButtonInputFileName.Text = "..."
        Me.ButtonInputFileName.UseVisualStyleBackColor = True
        '
        'ButtonOutputName
        '
        Me.ButtonOutputName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOutputName.Location = New System.Drawing.Point(508, 87)
        Me.ButtonOutputName.Name = "ButtonOutputName"
        Me.ButtonOutputName.Size = New System.Drawing.Size(35, 23)
        Me.ButtonOutputName.TabIndex = 0
        Me.ButtonOutputName.Text = "..."
        Me.ButtonOutputName.UseVisualStyleBackColor = True
        '
        'Edit
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(562, 203)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBoxOutputFileName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBoxInputFileName)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonOutputName)
        Me.Controls.Add(Me.ButtonInputFileName)
        Me.Controls.Add(Me.ButtonCancel)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(2000, 242)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 242)
        Me.Name = "Edit"
        Me.ShowIcon = False
        Me.Text = "Edit"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents TextBoxInputFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxOutputFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ButtonInputFileName As System.Windows.Forms.Button
    Friend WithEvents ButtonOutputName As System.Windows.Forms.Button
End Class
