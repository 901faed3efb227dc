Namespace Lon
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChangeType
    Inherits Braretix.Win.Forms.ScalableForm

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ChangeType))
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.LabelCurrentType = New System.Windows.Forms.Label()
        Me.PanelLevel5 = New System.Windows.Forms.Panel()
        Me.CheckBoxSISDData = New System.Windows.Forms.CheckBox()
        Me.PanelLevel6 = New System.Windows.Forms.Panel()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.TextBoxCurrentType = New System.Windows.Forms.TextBox()
        Me.LabelNetworkVariableName = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TextBoxNetworkVariableName = New System.Windows.Forms.TextBox()
        Me.TextBoxCurrentTypeLength = New System.Windows.Forms.TextBox()
        Me.LabelCurrentTypeLength = New System.Windows.Forms.Label()
        Me.PanelLevel4 = New System.Windows.Forms.Panel()
        Me.ListViewTypes = New Braretix.Win.Controls.ListView()
        Me.ColumnHeaderName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderField = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderLength = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.LabelTypes = New System.Windows.Forms.Label()
        Me.GroupBoxLevel2 = New System.Windows.Forms.GroupBox()
        Me.CheckBoxTypeMatchingLength = New System.Windows.Forms.CheckBox()
        Me.ComboBoxTypeFile = New System.Windows.Forms.ComboBox()
        Me.LabelTypeFile = New System.Windows.Forms.Label()
        Me.PanelLevel3 = New System.Windows.Forms.Panel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.PanelLevel5.SuspendLayout()
        Me.PanelLevel6.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.PanelLevel4.SuspendLayout()
        Me.GroupBoxLevel2.SuspendLayout()
        Me.PanelLevel3.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(151, 3)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(76, 23)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'LabelCurrentType
        '
        Me.LabelCurrentType.AutoSize = True
        Me.LabelCurrentType.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelCurrentType.Location = New System.Drawing.Point(169, 6)
        Me.LabelCurrentType.Name = "LabelCurrentType"
        Me.LabelCurrentType.Size = New System.Drawing.Size(150, 13)
        Me.LabelCurrentType.TabIndex = 0
        Me.LabelCurrentType.Text = "Current type"
        '
        'PanelLevel5
        '
        Me.PanelLevel5.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PanelLevel5.Controls.Add(Me.CheckBoxSISDData)
        Me.PanelLevel5.Location = New System.Drawing.Point(10, 368)
        Me.PanelLevel5.Name = "PanelLevel5"
        Me.PanelLevel5.Size = New System.Drawing.Size(155, 24)
        Me.PanelLevel5.TabIndex = 18
        Me.PanelLevel5.Visible = False
        '
        'CheckBoxSISDData
        '
        Me.CheckBoxSISDData.AutoSize = True
        Me.CheckBoxSISDData.Location = New System.Drawing.Point(1, 5)
        Me.CheckBoxSISDData.Name = "CheckBoxSISDData"
        Me.CheckBoxSISDData.Size = New System.Drawing.Size(118, 17)
        Me.CheckBoxSISDData.TabIndex = 0
        Me.CheckBoxSISDData.Text = "Update SI/SD data"
        Me.CheckBoxSISDData.UseVisualStyleBackColor = True
        '
        'PanelLevel6
        '
        Me.PanelLevel6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelLevel6.Controls.Add(Me.ButtonCancel)
        Me.PanelLevel6.Controls.Add(Me.ButtonOK)
        Me.PanelLevel6.Location = New System.Drawing.Point(276, 365)
        Me.PanelLevel6.Name = "PanelLevel6"
        Me.PanelLevel6.Size = New System.Drawing.Size(230, 28)
        Me.PanelLevel6.TabIndex = 17
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(70, 3)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'TextBoxCurrentType
        '
        Me.TextBoxCurrentType.Dock = System.Windows.Forms.DockStyle.Top
        Me.TextBoxCurrentType.Location = New System.Drawing.Point(169, 22)
        Me.TextBoxCurrentType.Name = "TextBoxCurrentType"
        Me.TextBoxCurrentType.ReadOnly = True
        Me.TextBoxCurrentType.Size = New System.Drawing.Size(150, 20)
        Me.TextBoxCurrentType.TabIndex = 1
        '
        'LabelNetworkVariableName
        '
        Me.LabelNetworkVariableName.AutoSize = True
        Me.LabelNetworkVariableName.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelNetworkVariableName.Location = New System.Drawing.Point(3, 6)
        Me.LabelNetworkVariableName.Name = "LabelNetworkVariableName"
        Me.LabelNetworkVariableName.Size = New System.Drawing.Size(150, 13)
        Me.LabelNetworkVariableName.TabIndex = 0
        Me.LabelNetworkVariableName.Text = "Network variable name"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxCurrentType, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelCurrentType, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelNetworkVariableName, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxNetworkVariableName, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxCurrentTypeLength, 4, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelCurrentTypeLength, 4, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(490, 48)
        Me.TableLayoutPanel1.TabIndex = 19
        '
        'TextBoxNetworkVariableName
        '
        Me.TextBoxNetworkVariableName.Dock = System.Windows.Forms.DockStyle.Top
        Me.TextBoxNetworkVariableName.Location = New System.Drawing.Point(3, 22)
        Me.TextBoxNetworkVariableName.Name = "TextBoxNetworkVariableName"
        Me.TextBoxNetworkVariableName.ReadOnly = True
        Me.TextBoxNetworkVariableName.Size = New System.Drawing.Size(150, 20)
        Me.TextBoxNetworkVariableName.TabIndex = 2
        '
        'TextBoxCurrentTypeLength
        '
        Me.TextBoxCurrentTypeLength.Dock = System.Windows.Forms.DockStyle.Top
        Me.TextBoxCurrentTypeLength.Location = New System.Drawing.Point(335, 22)
        Me.TextBoxCurrentTypeLength.Name = "TextBoxCurrentTypeLength"
        Me.TextBoxCurrentTypeLength.ReadOnly = True
        Me.TextBoxCurrentTypeLength.Size = New System.Drawing.Size(152, 20)
        Me.TextBoxCurrentTypeLength.TabIndex = 4
        '
        'LabelCurrentTypeLength
        '
        Me.LabelCurrentTypeLength.AutoSize = True
        Me.LabelCurrentTypeLength.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelCurrentTypeLength.Location = New System.Drawing.Point(335, 6)
        Me.LabelCurrentTypeLength.Name = "LabelCurrentTypeLength"
        Me.LabelCurrentTypeLength.Size = New System.Drawing.Size(152, 13)
        Me.LabelCurrentTypeLength.TabIndex = 3
        Me.LabelCurrentTypeLength.Text = "Current type length"
        '
        'PanelLevel4
        '
        Me.PanelLevel4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelLevel4.Controls.Add(Me.ListViewTypes)
        Me.PanelLevel4.Controls.Add(Me.LabelTypes)
        Me.PanelLevel4.Location = New System.Drawing.Point(3, 57)
        Me.PanelLevel4.Name = "PanelLevel4"
        Me.PanelLevel4.Size = New System.Drawing.Size(490, 187)
        Me.PanelLevel4.TabIndex = 15
        '
        'ListViewTypes
        '
        Me.ListViewTypes.Alignment = System.Windows.Forms.ListViewAlignment.SnapToGrid
        Me.ListViewTypes.AllowColumnReorder = True
        Me.ListViewTypes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewTypes.AutoArrange = False
        Me.ListViewTypes.AutoSortColumns = True
        Me.ListViewTypes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderName, Me.ColumnHeaderField, Me.ColumnHeaderLength})
        Me.ListViewTypes.Cursor = System.Windows.Forms.Cursors.Default
        Me.ListViewTypes.FullRowSelect = True
        Me.ListViewTypes.HideSelection = False
        Me.ListViewTypes.Location = New System.Drawing.Point(3, 21)
        Me.ListViewTypes.MultiSelect = False
        Me.ListViewTypes.Name = "ListViewTypes"
        Me.ListViewTypes.Size = New System.Drawing.Size(486, 166)
        Me.ListViewTypes.SmallImageList = Me.ImageList1
        Me.ListViewTypes.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListViewTypes.TabIndex = 2
        Me.ListViewTypes.UseCompatibleStateImageBehavior = False
        Me.ListViewTypes.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderName
        '
        Me.ColumnHeaderName.Text = "Name"
        Me.ColumnHeaderName.Width = 251
        '
        'ColumnHeaderField
        '
        Me.ColumnHeaderField.Text = "Type"
        Me.ColumnHeaderField.Width = 137
        '
        'ColumnHeaderLength
        '
        Me.ColumnHeaderLength.Text = "Length"
        Me.ColumnHeaderLength.Width = 69
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "DownDirection.png")
        Me.ImageList1.Images.SetKeyName(1, "UpDirection.png")
        '
        'LabelTypes
        '
        Me.LabelTypes.AutoSize = True
        Me.LabelTypes.Location = New System.Drawing.Point(1, 4)
        Me.LabelTypes.Name = "LabelTypes"
        Me.LabelTypes.Size = New System.Drawing.Size(36, 13)
        Me.LabelTypes.TabIndex = 1
        Me.LabelTypes.Text = "Types"
        '
        'GroupBoxLevel2
        '
        Me.GroupBoxLevel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxLevel2.Controls.Add(Me.CheckBoxTypeMatchingLength)
        Me.GroupBoxLevel2.Location = New System.Drawing.Point(3, 57)
        Me.GroupBoxLevel2.Name = "GroupBoxLevel2"
        Me.GroupBoxLevel2.Size = New System.Drawing.Size(490, 46)
        Me.GroupBoxLevel2.TabIndex = 16
        Me.GroupBoxLevel2.TabStop = False
        Me.GroupBoxLevel2.Text = "Option"
        '
        'CheckBoxTypeMatchingLength
        '
        Me.CheckBoxTypeMatchingLength.AutoSize = True
        Me.CheckBoxTypeMatchingLength.Location = New System.Drawing.Point(13, 20)
        Me.CheckBoxTypeMatchingLength.Name = "CheckBoxTypeMatchingLength"
        Me.CheckBoxTypeMatchingLength.Size = New System.Drawing.Size(294, 17)
        Me.CheckBoxTypeMatchingLength.TabIndex = 0
        Me.CheckBoxTypeMatchingLength.Text = "Show only types with the same length as the current type"
        Me.CheckBoxTypeMatchingLength.UseVisualStyleBackColor = True
        '
        'ComboBoxTypeFile
        '
        Me.ComboBoxTypeFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxTypeFile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTypeFile.FormattingEnabled = True
        Me.ComboBoxTypeFile.Location = New System.Drawing.Point(3, 19)
        Me.ComboBoxTypeFile.Name = "ComboBoxTypeFile"
        Me.ComboBoxTypeFile.Size = New System.Drawing.Size(487, 21)
        Me.ComboBoxTypeFile.TabIndex = 0
        '
        'LabelTypeFile
        '
        Me.LabelTypeFile.AutoSize = True
        Me.LabelTypeFile.Location = New System.Drawing.Point(1, 3)
        Me.LabelTypeFile.Name = "LabelTypeFile"
        Me.LabelTypeFile.Size = New System.Drawing.Size(47, 13)
        Me.LabelTypeFile.TabIndex = 1
        Me.LabelTypeFile.Text = "Type file"
        '
        'PanelLevel3
        '
        Me.PanelLevel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelLevel3.Controls.Add(Me.LabelTypeFile)
        Me.PanelLevel3.Controls.Add(Me.ComboBoxTypeFile)
        Me.PanelLevel3.Location = New System.Drawing.Point(3, 3)
        Me.PanelLevel3.Name = "PanelLevel3"
        Me.PanelLevel3.Size = New System.Drawing.Size(490, 48)
        Me.PanelLevel3.TabIndex = 14
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(10, 6)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TableLayoutPanel1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBoxLevel2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.PanelLevel3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.PanelLevel4)
        Me.SplitContainer1.Size = New System.Drawing.Size(496, 353)
        Me.SplitContainer1.SplitterDistance = 102
        Me.SplitContainer1.TabIndex = 20
        '
        'ChangeType
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(518, 405)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.PanelLevel6)
        Me.Controls.Add(Me.PanelLevel5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 340)
        Me.Name = "ChangeType"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Change Type"
        Me.PanelLevel5.ResumeLayout(False)
        Me.PanelLevel5.PerformLayout()
        Me.PanelLevel6.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.PanelLevel4.ResumeLayout(False)
        Me.PanelLevel4.PerformLayout()
        Me.GroupBoxLevel2.ResumeLayout(False)
        Me.GroupBoxLevel2.PerformLayout()
        Me.PanelLevel3.ResumeLayout(False)
        Me.PanelLevel3.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents LabelCurrentType As System.Windows.Forms.Label
    Friend WithEvents PanelLevel5 As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxSISDData As System.Windows.Forms.CheckBox
    Friend WithEvents PanelLevel6 As System.Windows.Forms.Panel
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents TextBoxCurrentType As System.Windows.Forms.TextBox
    Friend WithEvents LabelNetworkVariableName As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TextBoxNetworkVariableName As System.Windows.Forms.TextBox
    Friend WithEvents PanelLevel4 As System.Windows.Forms.Panel
    Friend WithEvents LabelTypes As System.Windows.Forms.Label
    Friend WithEvents GroupBoxLevel2 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBoxTypeFile As System.Windows.Forms.ComboBox
    Friend WithEvents LabelTypeFile As System.Windows.Forms.Label
    Friend WithEvents PanelLevel3 As System.Windows.Forms.Panel
    Friend WithEvents ListViewTypes As Braretix.Win.Controls.ListView
    Friend WithEvents ColumnHeaderName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderField As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderLength As System.Windows.Forms.ColumnHeader
    Friend WithEvents LabelCurrentTypeLength As System.Windows.Forms.Label
    Friend WithEvents TextBoxCurrentTypeLength As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxTypeMatchingLength As System.Windows.Forms.CheckBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
End Class
End Namespace
