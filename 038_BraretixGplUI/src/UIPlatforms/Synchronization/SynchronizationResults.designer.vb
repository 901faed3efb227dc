Namespace UIPlatforms.Synchronization
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SynchronizationResults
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
        Me.ListView1 = New Braretix.Win.Controls.ListView()
        Me.DevicePathColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ResultColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ErrorColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DetailsColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SuspendLayout()
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DevicePathColumn, Me.ResultColumn, Me.ErrorColumn, Me.DetailsColumn})
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(0, 0)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.ShowItemToolTips = True
        Me.ListView1.Size = New System.Drawing.Size(550, 311)
        Me.ListView1.TabIndex = 0
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'DevicePathColumn
        '
        Me.DevicePathColumn.Text = "Device Path"
        Me.DevicePathColumn.Width = 208
        '
        'ResultColumn
        '
        Me.ResultColumn.Text = "Result"
        Me.ResultColumn.Width = 86
        '
        'ErrorColumn
        '
        Me.ErrorColumn.Text = "Error Message"
        Me.ErrorColumn.Width = 165
        '
        'DetailsColumn
        '
        Me.DetailsColumn.Text = "Details"
        Me.DetailsColumn.Width = 72
        '
        'SynchronizationResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ListView1)
        Me.Name = "SynchronizationResults"
        Me.Size = New System.Drawing.Size(550, 311)
        Me.ResumeLayout(False)

    End Sub


    Friend WithEvents ListView1 As Braretix.Win.Controls.ListView
    Friend WithEvents DevicePathColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents ResultColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents ErrorColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents DetailsColumn As System.Windows.Forms.ColumnHeader

End Class
End Namespace
