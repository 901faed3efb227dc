Namespace PropertyGrid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogExpression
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.JavaScriptEditor1 = New Braretix.Win.JavaScript.Editor.JavaScriptEditor()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ButtonOK)
        Me.Panel1.Controls.Add(Me.ButtonCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(5, 322)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(10)
        Me.Panel1.Size = New System.Drawing.Size(612, 45)
        Me.Panel1.TabIndex = 0
        '
        'ButtonOK
        '
        Me.ButtonOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButtonOK.Location = New System.Drawing.Point(460, 10)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(71, 25)
        Me.ButtonOK.TabIndex = 1
        Me.ButtonOK.Text = "&OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButtonCancel.Location = New System.Drawing.Point(531, 10)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(71, 25)
        Me.ButtonCancel.TabIndex = 0
        Me.ButtonCancel.Text = "&Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'JavaScriptEditor1
        '
        Me.JavaScriptEditor1.BackColor = System.Drawing.SystemColors.Window
        Me.JavaScriptEditor1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.JavaScriptEditor1.CanSplitHorizontally = False
        Me.JavaScriptEditor1.CanSplitVertically = False
        Me.JavaScriptEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.JavaScriptEditor1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!)
        Me.JavaScriptEditor1.Location = New System.Drawing.Point(5, 5)
        Me.JavaScriptEditor1.MultiLine = True
        Me.JavaScriptEditor1.Name = "JavaScriptEditor1"
        Me.JavaScriptEditor1.ReadOnly = False
        Me.JavaScriptEditor1.ShowScrollBars = System.Windows.Controls.ScrollBarVisibility.Visible
        Me.JavaScriptEditor1.Size = New System.Drawing.Size(612, 317)
        Me.JavaScriptEditor1.TabIndex = 1
        '
        'DialogExpression
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(622, 372)
        Me.Controls.Add(Me.JavaScriptEditor1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogExpression"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Expressions"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents JavaScriptEditor1 As JavaScript.Editor.JavaScriptEditor
End Class
End Namespace
