Namespace PropertyGrid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorDropDown
    Inherits System.Windows.Forms.Control

    'Control overrides dispose to clean up the component list.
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

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents DropDownButton As System.Windows.Forms.Button
    Friend WithEvents ColorSwatch As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DropDownButton = New System.Windows.Forms.Button
        Me.ColorSwatch = New System.Windows.Forms.PictureBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        CType(Me.ColorSwatch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DropDownButton
        '
        Me.DropDownButton.CausesValidation = False
        Me.DropDownButton.Dock = System.Windows.Forms.DockStyle.Right
        Me.DropDownButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DropDownButton.Location = New System.Drawing.Point(117, 0)
        Me.DropDownButton.Name = "DropDownButton"
        Me.DropDownButton.Size = New System.Drawing.Size(20, 34)
        Me.DropDownButton.TabIndex = 0
        Me.DropDownButton.TabStop = False
        Me.DropDownButton.UseVisualStyleBackColor = True
        '
        'ColorSwatch
        '
        Me.ColorSwatch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ColorSwatch.Dock = System.Windows.Forms.DockStyle.Left
        Me.ColorSwatch.Location = New System.Drawing.Point(0, 0)
        Me.ColorSwatch.Name = "ColorSwatch"
        Me.ColorSwatch.Size = New System.Drawing.Size(18, 34)
        Me.ColorSwatch.TabIndex = 1
        Me.ColorSwatch.TabStop = False
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Window
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Location = New System.Drawing.Point(18, 0)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(99, 13)
        Me.TextBox1.TabIndex = 2
        Me.TextBox1.TabStop = False
        '
        'ColorDropDown
        '
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.ColorSwatch)
        Me.Controls.Add(Me.DropDownButton)
        Me.Padding = New System.Windows.Forms.Padding(0, 2, 2, 2)
        Me.Size = New System.Drawing.Size(137, 34)
        CType(Me.ColorSwatch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
