Namespace UIPlatforms.Formats
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BooleanFormat
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboDefaultText = New System.Windows.Forms.ComboBox()
        Me.txtTrueText = New System.Windows.Forms.TextBox()
        Me.txtFalseText = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Quick select:"
        '
        'cboDefaultText
        '
        Me.cboDefaultText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDefaultText.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDefaultText.FormattingEnabled = True
        Me.cboDefaultText.Location = New System.Drawing.Point(88, 11)
        Me.cboDefaultText.Name = "cboDefaultText"
        Me.cboDefaultText.Size = New System.Drawing.Size(234, 21)
        Me.cboDefaultText.TabIndex = 1
        '
        'txtTrueText
        '
        Me.txtTrueText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrueText.Location = New System.Drawing.Point(88, 38)
        Me.txtTrueText.Name = "txtTrueText"
        Me.txtTrueText.Size = New System.Drawing.Size(234, 20)
        Me.txtTrueText.TabIndex = 3
        '
        'txtFalseText
        '
        Me.txtFalseText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFalseText.Location = New System.Drawing.Point(88, 64)
        Me.txtFalseText.Name = "txtFalseText"
        Me.txtFalseText.Size = New System.Drawing.Size(234, 20)
        Me.txtFalseText.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "True text:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "False text:"
        '
        'BooleanFormat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtFalseText)
        Me.Controls.Add(Me.txtTrueText)
        Me.Controls.Add(Me.cboDefaultText)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "BooleanFormat"
        Me.Padding = New System.Windows.Forms.Padding(16, 8, 16, 8)
        Me.Size = New System.Drawing.Size(338, 94)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboDefaultText As System.Windows.Forms.ComboBox
    Friend WithEvents txtTrueText As System.Windows.Forms.TextBox
    Friend WithEvents txtFalseText As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label

End Class
End Namespace
