<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FirstScreenPage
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.RadioButtonCreateExcelFile = New System.Windows.Forms.RadioButton
        Me.RadioButtonTranslateGfxProject = New System.Windows.Forms.RadioButton
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.RadioButtonCreateExcelFile)
        Me.Panel1.Controls.Add(Me.RadioButtonTranslateGfxProject)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(491, 312)
        Me.Panel1.TabIndex = 0
        '
        'RadioButtonCreateExcelFile
        '
        Me.RadioButtonCreateExcelFile.AutoSize = True
        Me.RadioButtonCreateExcelFile.Checked = True
        Me.RadioButtonCreateExcelFile.Location = New System.Drawing.Point(66, 68)
        Me.RadioButtonCreateExcelFile.Name = "RadioButtonCreateExcelFile"
        Me.RadioButtonCreateExcelFile.Size = New System.Drawing.Size(183, 17)
        Me.RadioButtonCreateExcelFile.TabIndex = 0
        Me.RadioButtonCreateExcelFile.TabStop = True
        Me.RadioButtonCreateExcelFile.Text = "Create lexicon from gfx project file"
        Me.RadioButtonCreateExcelFile.UseVisualStyleBackColor = True
        '
        'RadioButtonTranslateGfxProject
        '
        Me.RadioButtonTranslateGfxProject.AutoSize = True
        Me.RadioButtonTranslateGfxProject.Location = New System.Drawing.Point(66, 113)
        Me.RadioButtonTranslateGfxProject.Name = "RadioButtonTranslateGfxProject"
        Me.RadioButtonTranslateGfxProject.Size = New System.Drawing.Size(184, 17)
        Me.RadioButtonTranslateGfxProject.TabIndex = 0
        Me.RadioButtonTranslateGfxProject.Text = "Translate projects from lexicon file"
        Me.RadioButtonTranslateGfxProject.UseVisualStyleBackColor = True
        '
        'FirstScreenPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Name = "FirstScreenPage"
        Me.Size = New System.Drawing.Size(491, 312)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Protected WithEvents RadioButtonCreateExcelFile As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonTranslateGfxProject As System.Windows.Forms.RadioButton

End Class
