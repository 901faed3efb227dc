<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NumericPropertyEditor

    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If (disposing) Then
                Me.m_TextBox = Nothing
                Me.cbUnits = Nothing
                Me.lblUnits = Nothing
                Me.lblRange = Nothing
                If (Me.components IsNot Nothing) Then components.Dispose()
            End If

        Finally
            ' Call base implementation.
            MyBase.Dispose(disposing)
        End Try

    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the component designer
    'It can be modified using the component designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'NumericPropertyEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Name = "NumericPropertyEditor"
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents m_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents cbUnits As System.Windows.Forms.ComboBox
    Friend WithEvents lblUnits As System.Windows.Forms.Label
    Friend WithEvents lblRange As System.Windows.Forms.Label

End Class
