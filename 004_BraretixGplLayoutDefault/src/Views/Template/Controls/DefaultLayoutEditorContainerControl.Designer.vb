Namespace Views.Template.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DefaultLayoutEditorContainerControl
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
        Me.pnlUIBuilder = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'pnlUIBuilder
        '
        Me.pnlUIBuilder.BackColor = System.Drawing.Color.White
        Me.pnlUIBuilder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlUIBuilder.Location = New System.Drawing.Point(0, 0)
        Me.pnlUIBuilder.Name = "pnlUIBuilder"
        Me.pnlUIBuilder.Size = New System.Drawing.Size(1350, 624)
        Me.pnlUIBuilder.TabIndex = 0
        '
        'DefaultLayoutEditorContainerControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlUIBuilder)
        Me.Name = "DefaultLayoutEditorContainerControl"
        Me.Size = New System.Drawing.Size(1350, 624)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlUIBuilder As System.Windows.Forms.Panel

End Class
End Namespace
