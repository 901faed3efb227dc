Namespace PropertyGrid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ListExpressionControl(Of T)
    Inherits BaseExpressionControl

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
        Me.DropDownList1 = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'DropDownList1
        '
        Me.DropDownList1.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.DropDownList1.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.DropDownList1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DropDownList1.FormattingEnabled = True
        Me.DropDownList1.Location = New System.Drawing.Point(25, 50)
        Me.DropDownList1.Name = "DropDownList1"
        Me.DropDownList1.Size = New System.Drawing.Size(80, 21)
        Me.DropDownList1.TabIndex = 5
        Me.DropDownList1.TabStop = False
        '
        'ListExpressionControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DropDownList1)
        Me.Name = "ListExpressionControl"
        Me.Size = New System.Drawing.Size(150, 85)
        Me.Controls.SetChildIndex(Me.DropDownList1, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DropDownList1 As System.Windows.Forms.ComboBox
End Class
End Namespace
