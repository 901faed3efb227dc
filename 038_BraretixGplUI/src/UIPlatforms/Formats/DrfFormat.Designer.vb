Namespace UIPlatforms.Formats
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DrfFormat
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
        Me.chkAutoSelectFormat = New System.Windows.Forms.CheckBox()
        Me.btnSelectDrfFormat = New System.Windows.Forms.Button()
        Me.txtUnits = New System.Windows.Forms.TextBox()
        Me.txtFormatName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(163, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Units:"
        '
        'chkAutoSelectFormat
        '
        Me.chkAutoSelectFormat.AutoSize = True
        Me.chkAutoSelectFormat.Checked = True
        Me.chkAutoSelectFormat.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAutoSelectFormat.Location = New System.Drawing.Point(16, 43)
        Me.chkAutoSelectFormat.Name = "chkAutoSelectFormat"
        Me.chkAutoSelectFormat.Size = New System.Drawing.Size(111, 17)
        Me.chkAutoSelectFormat.TabIndex = 8
        Me.chkAutoSelectFormat.Text = "Auto select format"
        Me.chkAutoSelectFormat.UseVisualStyleBackColor = True
        '
        'btnSelectDrfFormat
        '
        Me.btnSelectDrfFormat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelectDrfFormat.Location = New System.Drawing.Point(246, 9)
        Me.btnSelectDrfFormat.Name = "btnSelectDrfFormat"
        Me.btnSelectDrfFormat.Size = New System.Drawing.Size(61, 23)
        Me.btnSelectDrfFormat.TabIndex = 7
        Me.btnSelectDrfFormat.Text = "Select..."
        Me.btnSelectDrfFormat.UseVisualStyleBackColor = True
        '
        'txtUnits
        '
        Me.txtUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUnits.Location = New System.Drawing.Point(203, 41)
        Me.txtUnits.Name = "txtUnits"
        Me.txtUnits.ReadOnly = True
        Me.txtUnits.Size = New System.Drawing.Size(104, 20)
        Me.txtUnits.TabIndex = 5
        '
        'txtFormatName
        '
        Me.txtFormatName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFormatName.Location = New System.Drawing.Point(61, 11)
        Me.txtFormatName.Name = "txtFormatName"
        Me.txtFormatName.ReadOnly = True
        Me.txtFormatName.Size = New System.Drawing.Size(179, 20)
        Me.txtFormatName.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(42, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Format:"
        '
        'DrfFormat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkAutoSelectFormat)
        Me.Controls.Add(Me.btnSelectDrfFormat)
        Me.Controls.Add(Me.txtUnits)
        Me.Controls.Add(Me.txtFormatName)
        Me.Name = "DrfFormat"
        Me.Padding = New System.Windows.Forms.Padding(16, 8, 16, 8)
        Me.Size = New System.Drawing.Size(323, 70)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkAutoSelectFormat As System.Windows.Forms.CheckBox
    Friend WithEvents btnSelectDrfFormat As System.Windows.Forms.Button
    Friend WithEvents txtUnits As System.Windows.Forms.TextBox
    Friend WithEvents txtFormatName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
End Namespace
