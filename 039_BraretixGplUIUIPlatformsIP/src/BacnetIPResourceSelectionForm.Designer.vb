<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BacnetIPResourceSelectionForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim EditorButton1 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BacnetIPResourceSelectionForm))
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnSelect = New System.Windows.Forms.Button()
        Me.dgvResources = New Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPResourceSelectionForm.DataGridViewOverrideSortCompare()
        Me.colResourceImage = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colResourceNumber = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colResourceName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colResourceDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DummyCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtFilter = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.UltraPanel1 = New Infragistics.Win.Misc.UltraPanel()
        Me.Panel1.SuspendLayout()
        CType(Me.dgvResources, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraPanel1.ClientArea.SuspendLayout()
        Me.UltraPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnOk.Location = New System.Drawing.Point(356, 6)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(67, 24)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(429, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(67, 24)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnSelect)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(5, 424)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(505, 37)
        Me.Panel1.TabIndex = 2
        '
        'btnSelect
        '
        Me.btnSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSelect.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnSelect.Location = New System.Drawing.Point(6, 6)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(67, 24)
        Me.btnSelect.TabIndex = 0
        Me.btnSelect.Text = "Add"
        Me.btnSelect.UseVisualStyleBackColor = False
        '
        'dgvResources
        '
        Me.dgvResources.AllowUserToAddRows = False
        Me.dgvResources.AllowUserToDeleteRows = False
        Me.dgvResources.AllowUserToResizeRows = False
        Me.dgvResources.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgvResources.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvResources.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dgvResources.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvResources.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colResourceImage, Me.colResourceNumber, Me.colResourceName, Me.colResourceDescription, Me.DummyCol})
        Me.dgvResources.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvResources.Location = New System.Drawing.Point(0, 0)
        Me.dgvResources.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.dgvResources.Name = "dgvResources"
        Me.dgvResources.ReadOnly = True
        Me.dgvResources.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvResources.RowHeadersVisible = False
        Me.dgvResources.Size = New System.Drawing.Size(493, 379)
        Me.dgvResources.TabIndex = 0
        '
        'colResourceImage
        '
        Me.colResourceImage.HeaderText = ""
        Me.colResourceImage.Name = "colResourceImage"
        Me.colResourceImage.ReadOnly = True
        Me.colResourceImage.Width = 20
        '
        'colResourceNumber
        '
        Me.colResourceNumber.HeaderText = "Number"
        Me.colResourceNumber.Name = "colResourceNumber"
        Me.colResourceNumber.ReadOnly = True
        Me.colResourceNumber.Width = 150
        '
        'colResourceName
        '
        Me.colResourceName.HeaderText = "Name"
        Me.colResourceName.Name = "colResourceName"
        Me.colResourceName.ReadOnly = True
        Me.colResourceName.Width = 150
        '
        'colResourceDescription
        '
        Me.colResourceDescription.HeaderText = "Description"
        Me.colResourceDescription.Name = "colResourceDescription"
        Me.colResourceDescription.ReadOnly = True
        Me.colResourceDescription.Width = 150
        '
        'DummyCol
        '
        Me.DummyCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DummyCol.HeaderText = ""
        Me.DummyCol.Name = "DummyCol"
        Me.DummyCol.ReadOnly = True
        Me.DummyCol.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DummyCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'txtFilter
        '
        Me.txtFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance2.BackColor = System.Drawing.Color.Transparent
        Appearance2.Image = CType(resources.GetObject("Appearance1.Image"), Object)
        EditorButton1.Appearance = Appearance2
        EditorButton1.ButtonStyle = CType(9, Infragistics.Win.UIElementButtonStyle)
        EditorButton1.Visible = False
        Me.txtFilter.ButtonsRight.Add(EditorButton1)
        Me.txtFilter.Location = New System.Drawing.Point(10, 9)
        Me.txtFilter.Margin = New System.Windows.Forms.Padding(0)
        Me.txtFilter.Name = "txtFilter"
        Me.txtFilter.NullText = "Type filter here"
        Appearance3.FontData.ItalicAsString = "True"
        Appearance3.ForeColor = System.Drawing.Color.DimGray
        Me.txtFilter.NullTextAppearance = Appearance3
        Me.txtFilter.Size = New System.Drawing.Size(495, 19)
        Me.txtFilter.TabIndex = 0
        Me.txtFilter.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.txtFilter.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'UltraPanel1
        '
        Me.UltraPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UltraPanel1.BorderStyle = CType(4, Infragistics.Win.UIElementBorderStyle)
        '
        'UltraPanel1.ClientArea
        '
        Me.UltraPanel1.ClientArea.Controls.Add(Me.dgvResources)
        Me.UltraPanel1.Location = New System.Drawing.Point(10, 37)
        Me.UltraPanel1.Name = "UltraPanel1"
        Me.UltraPanel1.Size = New System.Drawing.Size(495, 381)
        Me.UltraPanel1.TabIndex = 1
        '
        'BacnetIPResourceSelectionForm
        '
        Me.AcceptButton = Me.btnSelect
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(515, 466)
        Me.Controls.Add(Me.txtFilter)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.UltraPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BacnetIPResourceSelectionForm"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Resource Selector"
        Me.Panel1.ResumeLayout(False)
        CType(Me.dgvResources, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraPanel1.ClientArea.ResumeLayout(False)
        Me.UltraPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents dgvResources As DataGridViewOverrideSortCompare
    Private WithEvents txtFilter As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents UltraPanel1 As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents colResourceImage As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colResourceNumber As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colResourceName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colResourceDescription As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DummyCol As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
