<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectLexiconFilesPage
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectLexiconFilesPage))
        Me.PanelBrowse = New System.Windows.Forms.Panel()
        Me.GroupBoxOutputs = New System.Windows.Forms.GroupBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.TextBoxOutputFileDirectory = New System.Windows.Forms.TextBox()
        Me.ComboBoxExcelColumns = New System.Windows.Forms.ComboBox()
        Me.ListViewProjectFiles = New System.Windows.Forms.ListView()
        Me.ColumnNumber = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnExtension = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnPath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnOutput = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LabelProjectFiles = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LabelLexiconFile = New System.Windows.Forms.Label()
        Me.TextBoxLexiconExcelFile = New System.Windows.Forms.TextBox()
        Me.ButtonBrowseFolder = New System.Windows.Forms.Button()
        Me.ButtonEdit = New System.Windows.Forms.Button()
        Me.ButtonRemove = New System.Windows.Forms.Button()
        Me.ButtonBrowseProjectFiles = New System.Windows.Forms.Button()
        Me.ButtonOutputFolderBrowse = New System.Windows.Forms.Button()
        Me.ButtonBrowseLexiconFile = New System.Windows.Forms.Button()
        Me.PanelBase = New System.Windows.Forms.Panel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelBrowse.SuspendLayout()
        Me.GroupBoxOutputs.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.PanelBase.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBrowse
        '
        Me.PanelBrowse.Controls.Add(Me.GroupBoxOutputs)
        Me.PanelBrowse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBrowse.Location = New System.Drawing.Point(16, 16)
        Me.PanelBrowse.Name = "PanelBrowse"
        Me.PanelBrowse.Size = New System.Drawing.Size(610, 377)
        Me.PanelBrowse.TabIndex = 0
        '
        'GroupBoxOutputs
        '
        Me.GroupBoxOutputs.Controls.Add(Me.ToolStrip1)
        Me.GroupBoxOutputs.Controls.Add(Me.TextBoxOutputFileDirectory)
        Me.GroupBoxOutputs.Controls.Add(Me.ComboBoxExcelColumns)
        Me.GroupBoxOutputs.Controls.Add(Me.ListViewProjectFiles)
        Me.GroupBoxOutputs.Controls.Add(Me.Label1)
        Me.GroupBoxOutputs.Controls.Add(Me.LabelProjectFiles)
        Me.GroupBoxOutputs.Controls.Add(Me.Label2)
        Me.GroupBoxOutputs.Controls.Add(Me.LabelLexiconFile)
        Me.GroupBoxOutputs.Controls.Add(Me.TextBoxLexiconExcelFile)
        Me.GroupBoxOutputs.Controls.Add(Me.ButtonBrowseFolder)
        Me.GroupBoxOutputs.Controls.Add(Me.ButtonEdit)
        Me.GroupBoxOutputs.Controls.Add(Me.ButtonRemove)
        Me.GroupBoxOutputs.Controls.Add(Me.ButtonBrowseProjectFiles)
        Me.GroupBoxOutputs.Controls.Add(Me.ButtonOutputFolderBrowse)
        Me.GroupBoxOutputs.Controls.Add(Me.ButtonBrowseLexiconFile)
        Me.GroupBoxOutputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxOutputs.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxOutputs.Margin = New System.Windows.Forms.Padding(9)
        Me.GroupBoxOutputs.Name = "GroupBoxOutputs"
        Me.GroupBoxOutputs.Padding = New System.Windows.Forms.Padding(9)
        Me.GroupBoxOutputs.Size = New System.Drawing.Size(610, 377)
        Me.GroupBoxOutputs.TabIndex = 2
        Me.GroupBoxOutputs.TabStop = False
        Me.GroupBoxOutputs.Text = "Select Lexicon Files"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1})
        Me.ToolStrip1.Location = New System.Drawing.Point(9, 22)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(592, 25)
        Me.ToolStrip1.TabIndex = 17
        Me.ToolStrip1.Text = "ToolStrip1"
        Me.ToolStrip1.Visible = False
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        '
        'TextBoxOutputFileDirectory
        '
        Me.TextBoxOutputFileDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxOutputFileDirectory.Location = New System.Drawing.Point(124, 335)
        Me.TextBoxOutputFileDirectory.Name = "TextBoxOutputFileDirectory"
        Me.TextBoxOutputFileDirectory.Size = New System.Drawing.Size(431, 20)
        Me.TextBoxOutputFileDirectory.TabIndex = 16
        '
        'ComboBoxExcelColumns
        '
        Me.ComboBoxExcelColumns.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxExcelColumns.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxExcelColumns.FormattingEnabled = True
        Me.ComboBoxExcelColumns.Location = New System.Drawing.Point(180, 69)
        Me.ComboBoxExcelColumns.Name = "ComboBoxExcelColumns"
        Me.ComboBoxExcelColumns.Size = New System.Drawing.Size(375, 21)
        Me.ComboBoxExcelColumns.TabIndex = 15
        '
        'ListViewProjectFiles
        '
        Me.ListViewProjectFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewProjectFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnNumber, Me.ColumnName, Me.ColumnExtension, Me.ColumnPath, Me.ColumnOutput})
        Me.ListViewProjectFiles.FullRowSelect = True
        Me.ListViewProjectFiles.HideSelection = False
        Me.ListViewProjectFiles.Location = New System.Drawing.Point(15, 119)
        Me.ListViewProjectFiles.Name = "ListViewProjectFiles"
        Me.ListViewProjectFiles.ShowGroups = False
        Me.ListViewProjectFiles.Size = New System.Drawing.Size(540, 210)
        Me.ListViewProjectFiles.TabIndex = 14
        Me.ListViewProjectFiles.UseCompatibleStateImageBehavior = False
        Me.ListViewProjectFiles.View = System.Windows.Forms.View.Details
        '
        'ColumnNumber
        '
        Me.ColumnNumber.Text = "#"
        Me.ColumnNumber.Width = 40
        '
        'ColumnName
        '
        Me.ColumnName.Text = "Name"
        Me.ColumnName.Width = 150
        '
        'ColumnExtension
        '
        Me.ColumnExtension.Text = "Extension"
        '
        'ColumnPath
        '
        Me.ColumnPath.Text = "Input Path"
        Me.ColumnPath.Width = 300
        '
        'ColumnOutput
        '
        Me.ColumnOutput.Text = "Output Name"
        Me.ColumnOutput.Width = 260
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 72)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(109, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Excel lexicon column:"
        '
        'LabelProjectFiles
        '
        Me.LabelProjectFiles.AutoSize = True
        Me.LabelProjectFiles.Location = New System.Drawing.Point(12, 101)
        Me.LabelProjectFiles.Name = "LabelProjectFiles"
        Me.LabelProjectFiles.Size = New System.Drawing.Size(147, 13)
        Me.LabelProjectFiles.TabIndex = 10
        Me.LabelProjectFiles.Text = "Gfx and/or DG5 projects files:"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 338)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(101, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Output file directory:"
        '
        'LabelLexiconFile
        '
        Me.LabelLexiconFile.AutoSize = True
        Me.LabelLexiconFile.Location = New System.Drawing.Point(12, 27)
        Me.LabelLexiconFile.Name = "LabelLexiconFile"
        Me.LabelLexiconFile.Size = New System.Drawing.Size(92, 13)
        Me.LabelLexiconFile.TabIndex = 12
        Me.LabelLexiconFile.Text = "Lexicon Excel file:"
        '
        'TextBoxLexiconExcelFile
        '
        Me.TextBoxLexiconExcelFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxLexiconExcelFile.Location = New System.Drawing.Point(15, 43)
        Me.TextBoxLexiconExcelFile.Name = "TextBoxLexiconExcelFile"
        Me.TextBoxLexiconExcelFile.Size = New System.Drawing.Size(540, 20)
        Me.TextBoxLexiconExcelFile.TabIndex = 6
        '
        'ButtonBrowseFolder
        '
        Me.ButtonBrowseFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseFolder.Image = My.Resources.Resources.OpenFolder
        Me.ButtonBrowseFolder.Location = New System.Drawing.Point(561, 208)
        Me.ButtonBrowseFolder.Name = "ButtonBrowseFolder"
        Me.ButtonBrowseFolder.Size = New System.Drawing.Size(37, 24)
        Me.ButtonBrowseFolder.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.ButtonBrowseFolder, "Browses a folder to select recursively all the files and sibfolders")
        Me.ButtonBrowseFolder.UseVisualStyleBackColor = True
        '
        'ButtonEdit
        '
        Me.ButtonEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonEdit.Location = New System.Drawing.Point(561, 178)
        Me.ButtonEdit.Name = "ButtonEdit"
        Me.ButtonEdit.Size = New System.Drawing.Size(37, 24)
        Me.ButtonEdit.TabIndex = 7
        Me.ButtonEdit.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.ButtonEdit, "Edit selected file")
        Me.ButtonEdit.UseVisualStyleBackColor = True
        '
        'ButtonRemove
        '
        Me.ButtonRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRemove.Location = New System.Drawing.Point(561, 148)
        Me.ButtonRemove.Name = "ButtonRemove"
        Me.ButtonRemove.Size = New System.Drawing.Size(37, 24)
        Me.ButtonRemove.TabIndex = 7
        Me.ButtonRemove.Text = "-"
        Me.ToolTip1.SetToolTip(Me.ButtonRemove, "Removes selected files")
        Me.ButtonRemove.UseVisualStyleBackColor = True
        '
        'ButtonBrowseProjectFiles
        '
        Me.ButtonBrowseProjectFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseProjectFiles.Location = New System.Drawing.Point(561, 118)
        Me.ButtonBrowseProjectFiles.Name = "ButtonBrowseProjectFiles"
        Me.ButtonBrowseProjectFiles.Size = New System.Drawing.Size(37, 22)
        Me.ButtonBrowseProjectFiles.TabIndex = 7
        Me.ButtonBrowseProjectFiles.Text = "+"
        Me.ToolTip1.SetToolTip(Me.ButtonBrowseProjectFiles, "Browses files")
        Me.ButtonBrowseProjectFiles.UseVisualStyleBackColor = True
        '
        'ButtonOutputFolderBrowse
        '
        Me.ButtonOutputFolderBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOutputFolderBrowse.Location = New System.Drawing.Point(561, 334)
        Me.ButtonOutputFolderBrowse.Name = "ButtonOutputFolderBrowse"
        Me.ButtonOutputFolderBrowse.Size = New System.Drawing.Size(37, 20)
        Me.ButtonOutputFolderBrowse.TabIndex = 9
        Me.ButtonOutputFolderBrowse.Text = "..."
        Me.ToolTip1.SetToolTip(Me.ButtonOutputFolderBrowse, "Chooses output file folder")
        Me.ButtonOutputFolderBrowse.UseVisualStyleBackColor = True
        '
        'ButtonBrowseLexiconFile
        '
        Me.ButtonBrowseLexiconFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseLexiconFile.Location = New System.Drawing.Point(561, 42)
        Me.ButtonBrowseLexiconFile.Name = "ButtonBrowseLexiconFile"
        Me.ButtonBrowseLexiconFile.Size = New System.Drawing.Size(37, 20)
        Me.ButtonBrowseLexiconFile.TabIndex = 9
        Me.ButtonBrowseLexiconFile.Text = "..."
        Me.ToolTip1.SetToolTip(Me.ButtonBrowseLexiconFile, "Browses excel file")
        Me.ButtonBrowseLexiconFile.UseVisualStyleBackColor = True
        '
        'PanelBase
        '
        Me.PanelBase.Controls.Add(Me.PanelBrowse)
        Me.PanelBase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBase.Location = New System.Drawing.Point(0, 0)
        Me.PanelBase.Name = "PanelBase"
        Me.PanelBase.Padding = New System.Windows.Forms.Padding(16)
        Me.PanelBase.Size = New System.Drawing.Size(642, 409)
        Me.PanelBase.TabIndex = 1
        '
        'SelectLexiconFilesPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelBase)
        Me.Name = "SelectLexiconFilesPage"
        Me.Size = New System.Drawing.Size(642, 409)
        Me.PanelBrowse.ResumeLayout(False)
        Me.GroupBoxOutputs.ResumeLayout(False)
        Me.GroupBoxOutputs.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.PanelBase.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelBrowse As System.Windows.Forms.Panel
    Friend WithEvents PanelBase As System.Windows.Forms.Panel
    Friend WithEvents GroupBoxOutputs As System.Windows.Forms.GroupBox
    Friend WithEvents ListViewProjectFiles As System.Windows.Forms.ListView
    Friend WithEvents LabelProjectFiles As System.Windows.Forms.Label
    Friend WithEvents LabelLexiconFile As System.Windows.Forms.Label
    Friend WithEvents TextBoxLexiconExcelFile As System.Windows.Forms.TextBox
    Friend WithEvents ButtonBrowseProjectFiles As System.Windows.Forms.Button
    Friend WithEvents ButtonBrowseLexiconFile As System.Windows.Forms.Button
    Friend WithEvents ColumnNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnExtension As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents ButtonEdit As System.Windows.Forms.Button
    Friend WithEvents ButtonRemove As System.Windows.Forms.Button
    Friend WithEvents ColumnOutput As System.Windows.Forms.ColumnHeader
    Friend WithEvents ComboBoxExcelColumns As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxOutputFileDirectory As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ButtonOutputFolderBrowse As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonBrowseFolder As System.Windows.Forms.Button

End Class
