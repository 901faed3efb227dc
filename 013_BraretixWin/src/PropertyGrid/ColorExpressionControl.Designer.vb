Namespace PropertyGrid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorExpressionControl
  Inherits BaseExpressionControl

  Friend WithEvents ColorDropDown1 As ColorDropDown

  'Control overrides dispose to clean up the component list.
  <Global.System.Diagnostics.DebuggerNonUserCode()> _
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

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <Global.System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.ColorDropDown1 = New ColorDropDown()
    Me.SuspendLayout()
    '
    'ColorDropDown1
    '
    Me.ColorDropDown1.BackColor = System.Drawing.SystemColors.Window
    Me.ColorDropDown1.Color = System.Drawing.Color.Empty
    Me.ColorDropDown1.Location = New System.Drawing.Point(35, 60)
    Me.ColorDropDown1.Name = "ColorDropDown1"
    Me.ColorDropDown1.Padding = New System.Windows.Forms.Padding(2)
    Me.ColorDropDown1.Size = New System.Drawing.Size(65, 20)
    Me.ColorDropDown1.TabIndex = 5
    Me.ColorDropDown1.TabStop = False
    '
    'ColorExpressionControl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Window
    Me.Controls.Add(Me.ColorDropDown1)
    Me.Name = "ColorExpressionControl"
    Me.Size = New System.Drawing.Size(150, 101)
    Me.Controls.SetChildIndex(Me.ColorDropDown1, 0)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

End Class
End Namespace
