Namespace Lon
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BitFieldEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        Try
            If (disposing AndAlso (Not (Me.components) Is Nothing)) Then
                Me.components.Dispose()
            End If
            Me.LoadField(Nothing)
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
        Me.SuspendLayout()
        '
        'BitFieldEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "BitFieldEditor"
        Me.Size = New System.Drawing.Size(496, 20)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rbtnValueOff As Braretix.Win.Controls.RadioButton
    Friend WithEvents rbtnValueOn As Braretix.Win.Controls.RadioButton
    Friend WithEvents lblFieldName As System.Windows.Forms.Label
    Friend WithEvents chkValue As Braretix.Win.Controls.CheckBox

End Class
End Namespace
