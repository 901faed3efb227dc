Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WirelessModuleList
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.NumberColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ModuleTypeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ModuleIdColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DeleteColumn = New System.Windows.Forms.DataGridViewImageColumn()
        Me.lnkAdd = New System.Windows.Forms.LinkLabel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.timSelection = New System.Windows.Forms.Timer(Me.components)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView1.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.NumberColumn, Me.NameColumn, Me.ModuleTypeColumn, Me.ModuleIdColumn, Me.DeleteColumn})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Lucida Handwriting", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGridView1.RowsDefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(436, 135)
        Me.DataGridView1.TabIndex = 0
        '
        'NumberColumn
        '
        Me.NumberColumn.FillWeight = 61.045!
        Me.NumberColumn.HeaderText = "Number"
        Me.NumberColumn.Name = "NumberColumn"
        Me.NumberColumn.ReadOnly = True
        '
        'NameColumn
        '
        Me.NameColumn.FillWeight = 67.82777!
        Me.NameColumn.HeaderText = "Name"
        Me.NameColumn.MinimumWidth = 20
        Me.NameColumn.Name = "NameColumn"
        Me.NameColumn.ReadOnly = True
        '
        'ModuleTypeColumn
        '
        Me.ModuleTypeColumn.FillWeight = 120.0!
        Me.ModuleTypeColumn.HeaderText = "Module Type"
        Me.ModuleTypeColumn.MinimumWidth = 20
        Me.ModuleTypeColumn.Name = "ModuleTypeColumn"
        Me.ModuleTypeColumn.ReadOnly = True
        '
        'ModuleIdColumn
        '
        Me.ModuleIdColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.ModuleIdColumn.DefaultCellStyle = DataGridViewCellStyle3
        Me.ModuleIdColumn.FillWeight = 80.0!
        Me.ModuleIdColumn.HeaderText = "Module ID"
        Me.ModuleIdColumn.MinimumWidth = 20
        Me.ModuleIdColumn.Name = "ModuleIdColumn"
        Me.ModuleIdColumn.ReadOnly = True
        Me.ModuleIdColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ModuleIdColumn.Width = 90
        '
        'DeleteColumn
        '
        Me.DeleteColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DeleteColumn.FillWeight = 50.0!
        Me.DeleteColumn.HeaderText = "Delete"
        Me.DeleteColumn.Image = My.Resources.Graphics.ApplicationImages.Delete
        Me.DeleteColumn.MinimumWidth = 16
        Me.DeleteColumn.Name = "DeleteColumn"
        Me.DeleteColumn.ReadOnly = True
        Me.DeleteColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DeleteColumn.Width = 49
        '
        'lnkAdd
        '
        Me.lnkAdd.AutoSize = True
        Me.lnkAdd.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkAdd.LinkColor = System.Drawing.Color.FromArgb(CType(CType(81, Byte), Integer), CType(CType(120, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.lnkAdd.Location = New System.Drawing.Point(4, 7)
        Me.lnkAdd.Name = "lnkAdd"
        Me.lnkAdd.Size = New System.Drawing.Size(98, 13)
        Me.lnkAdd.TabIndex = 1
        Me.lnkAdd.TabStop = True
        Me.lnkAdd.Text = "Add new module..."
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.lnkAdd)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 135)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(436, 27)
        Me.Panel1.TabIndex = 2
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(436, 1)
        Me.Panel2.TabIndex = 2
        '
        'WirelessModuleList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "WirelessModuleList"
        Me.Size = New System.Drawing.Size(436, 162)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents lnkAdd As LinkLabel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents NumberColumn As DataGridViewTextBoxColumn
    Friend WithEvents NameColumn As DataGridViewTextBoxColumn
    Friend WithEvents ModuleTypeColumn As DataGridViewTextBoxColumn
    Friend WithEvents ModuleIdColumn As DataGridViewTextBoxColumn
    Friend WithEvents DeleteColumn As DataGridViewImageColumn
    Friend WithEvents timSelection As Timer
    Friend WithEvents Panel2 As Panel
End Class
End Namespace
