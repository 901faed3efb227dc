Namespace UIPlatforms.Common
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LcdScreenFavoritesGroupPermissions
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
        Me.lblFavoritesGroups = New System.Windows.Forms.Label()
        Me.lblGuest = New System.Windows.Forms.Label()
        Me.lblOperator = New System.Windows.Forms.Label()
        Me.dgvFavoritesGroupAccess = New System.Windows.Forms.DataGridView()
        Me.favoritesGroup = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.operatorRead = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.operatorWrite = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.guestRead = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.guestWrite = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        CType(Me.dgvFavoritesGroupAccess, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblFavoritesGroups
        '
        Me.lblFavoritesGroups.AutoSize = True
        Me.lblFavoritesGroups.Location = New System.Drawing.Point(0, 3)
        Me.lblFavoritesGroups.Name = "lblFavoritesGroups"
        Me.lblFavoritesGroups.Size = New System.Drawing.Size(87, 13)
        Me.lblFavoritesGroups.TabIndex = 15
        Me.lblFavoritesGroups.Text = "Favorites Groups"
        '
        'lblGuest
        '
        Me.lblGuest.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblGuest.Location = New System.Drawing.Point(220, 3)
        Me.lblGuest.Name = "lblGuest"
        Me.lblGuest.Size = New System.Drawing.Size(50, 13)
        Me.lblGuest.TabIndex = 14
        Me.lblGuest.Text = "Guest"
        Me.lblGuest.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblOperator
        '
        Me.lblOperator.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblOperator.Location = New System.Drawing.Point(171, 3)
        Me.lblOperator.Name = "lblOperator"
        Me.lblOperator.Size = New System.Drawing.Size(50, 13)
        Me.lblOperator.TabIndex = 13
        Me.lblOperator.Text = "Operator"
        Me.lblOperator.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'dgvFavoritesGroupAccess
        '
        Me.dgvFavoritesGroupAccess.AllowUserToAddRows = False
        Me.dgvFavoritesGroupAccess.AllowUserToDeleteRows = False
        Me.dgvFavoritesGroupAccess.AllowUserToResizeRows = False
        Me.dgvFavoritesGroupAccess.BackgroundColor = System.Drawing.Color.White
        Me.dgvFavoritesGroupAccess.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvFavoritesGroupAccess.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.favoritesGroup, Me.operatorRead, Me.operatorWrite, Me.guestRead, Me.guestWrite})
        Me.dgvFavoritesGroupAccess.Location = New System.Drawing.Point(3, 22)
        Me.dgvFavoritesGroupAccess.Name = "dgvFavoritesGroupAccess"
        Me.dgvFavoritesGroupAccess.RowHeadersVisible = False
        Me.dgvFavoritesGroupAccess.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvFavoritesGroupAccess.Size = New System.Drawing.Size(267, 179)
        Me.dgvFavoritesGroupAccess.TabIndex = 12
        '
        'favoritesGroup
        '
        Me.favoritesGroup.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.favoritesGroup.HeaderText = ""
        Me.favoritesGroup.Name = "favoritesGroup"
        Me.favoritesGroup.ReadOnly = True
        Me.favoritesGroup.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.favoritesGroup.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'operatorRead
        '
        Me.operatorRead.FalseValue = "False"
        Me.operatorRead.HeaderText = "R"
        Me.operatorRead.Name = "operatorRead"
        Me.operatorRead.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.operatorRead.TrueValue = "True"
        Me.operatorRead.Width = 25
        '
        'operatorWrite
        '
        Me.operatorWrite.FalseValue = "False"
        Me.operatorWrite.HeaderText = "W"
        Me.operatorWrite.Name = "operatorWrite"
        Me.operatorWrite.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.operatorWrite.TrueValue = "True"
        Me.operatorWrite.Width = 25
        '
        'guestRead
        '
        Me.guestRead.FalseValue = "False"
        Me.guestRead.HeaderText = "R"
        Me.guestRead.Name = "guestRead"
        Me.guestRead.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.guestRead.TrueValue = "True"
        Me.guestRead.Width = 25
        '
        'guestWrite
        '
        Me.guestWrite.FalseValue = "False"
        Me.guestWrite.HeaderText = "W"
        Me.guestWrite.Name = "guestWrite"
        Me.guestWrite.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.guestWrite.TrueValue = "True"
        Me.guestWrite.Width = 25
        '
        'LcdScreenFavoritesGroupPermissions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.lblFavoritesGroups)
        Me.Controls.Add(Me.lblGuest)
        Me.Controls.Add(Me.lblOperator)
        Me.Controls.Add(Me.dgvFavoritesGroupAccess)
        Me.Name = "LcdScreenFavoritesGroupPermissions"
        Me.Size = New System.Drawing.Size(273, 204)
        CType(Me.dgvFavoritesGroupAccess, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFavoritesGroups As System.Windows.Forms.Label
    Friend WithEvents lblGuest As System.Windows.Forms.Label
    Friend WithEvents lblOperator As System.Windows.Forms.Label
    Friend WithEvents dgvFavoritesGroupAccess As System.Windows.Forms.DataGridView
    Friend WithEvents favoritesGroup As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents operatorRead As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents operatorWrite As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents guestRead As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents guestWrite As System.Windows.Forms.DataGridViewCheckBoxColumn
End Class
End Namespace
