<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PropertyEditor
    Inherits Braretix.Win.Controls.ScalableUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If (disposing AndAlso components IsNot Nothing) Then
                components.Dispose()
            End If
            Me.m_BoundProperty = Nothing

            If Me.m_ExtraControls IsNot Nothing Then
                RemoveHandler Me.m_ExtraControls.Inserted, AddressOf Me.OnExtraControlAdded
                RemoveHandler Me.m_ExtraControls.Removed, AddressOf Me.OnExtraControlRemoved
                Me.m_ExtraControls = Nothing
            End If

            Me.m_ParentControl = Nothing
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblPropertyName As System.Windows.Forms.Label
    Protected WithEvents pnlControls As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPropertyName = New System.Windows.Forms.Label()
        Me.pnlControls = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'lblPropertyName
        '
        Me.lblPropertyName.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblPropertyName.Location = New System.Drawing.Point(0, 0)
        Me.lblPropertyName.Name = "lblPropertyName"
        Me.lblPropertyName.Size = New System.Drawing.Size(97, 23)
        Me.lblPropertyName.TabIndex = 0
        Me.lblPropertyName.Text = "Property name"
        Me.lblPropertyName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlControls
        '
        Me.pnlControls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlControls.Location = New System.Drawing.Point(97, 0)
        Me.pnlControls.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlControls.Name = "pnlControls"
        Me.pnlControls.Size = New System.Drawing.Size(223, 23)
        Me.pnlControls.TabIndex = 1
        '
        'PropertyEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlControls)
        Me.Controls.Add(Me.lblPropertyName)
        Me.Name = "PropertyEditor"
        Me.Size = New System.Drawing.Size(320, 23)
        Me.ResumeLayout(False)

    End Sub

End Class
