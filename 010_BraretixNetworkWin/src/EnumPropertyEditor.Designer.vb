<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EnumPropertyEditor
    Inherits Braretix.Network.Win.PropertyEditor

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If (disposing) Then
                m_ComboBox = Nothing

                If Not (components Is Nothing) Then
                    components.Dispose()
                End If

                Call DisposeFlowLayoutControl()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE : The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'EnumPropertyEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Name = "EnumPropertyEditor"
        Me.ResumeLayout(False)

    End Sub

End Class
