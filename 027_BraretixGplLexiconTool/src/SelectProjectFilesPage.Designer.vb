<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectProjectFilesPage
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectProjectFilesPage))
        Me.GroupBoxInputs = New System.Windows.Forms.GroupBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ButtonBrowseFolders = New System.Windows.Forms.Button()
        Me.ButtonRemove = New System.Windows.Forms.Button()
        Me.ButtonBrowseProjectFiles = New System.Windows.Forms.Button()
        Me.ListViewProjectFiles = New System.Windows.Forms.ListView()
        Me.ColumnNumber = DirectCast(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnName = DirectCast(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnExtension = DirectCast(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnPath = DirectCast(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TextBoxOutputFileDirectory = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ButtonOutputFolderBrowse = New System.Windows.Forms.Button()
        Me.LabelExcelfile = New System.Windows.Forms.Label()
        Me.LabelGfxFile = New System.Windows.Forms.Label()
        Me.TextBoxExcelFile = New System.Windows.Forms.TextBox()
        Me.ButtonSaveFileNameSelection = New System.Windows.Forms.Button()
        Me.PanelBrowse = New System.Windows.Forms.Panel()
        Me.PanelBase = New System.Windows.Forms.Panel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBoxInputs.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.PanelBrowse.SuspendLayout()
        Me.PanelBase.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxInputs
        '
        Me.GroupBoxInputs.Controls.Add(Me.ToolStrip1)
        Me.GroupBoxInputs.Controls.Add(Me.ButtonBrowseFolders)
        Me.GroupBoxInputs.Controls.Add(Me.ButtonRemove)
        Me.GroupBoxInputs.Controls.Add(Me.ButtonBrowseProjectFiles)
        Me.GroupBoxInputs.Controls.Add(Me.ListViewProjectFiles)
        Me.GroupBoxInputs.Controls.Add(Me.TextBoxOutputFileDirectory)
        Me.GroupBoxInputs.Controls.Add(Me.Label2)
        Me.GroupBoxInputs.Controls.Add(Me.ButtonOutputFolderBrowse)
        Me.GroupBoxInputs.Controls.Add(Me.LabelExcelfile)
        Me.GroupBoxInputs.Controls.Add(Me.LabelGfxFile)
        Me.GroupBoxInputs.Controls.Add(Me.TextBoxExcelFile)
        Me.GroupBoxInputs.Controls.Add(Me.ButtonSaveFileNameSelection)
        Me.GroupBoxInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxInputs.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxInputs.Margin = New System.Windows.Forms.Padding(9)
        Me.GroupBoxInputs.Name = "GroupBoxInputs"
        Me.GroupBoxInputs.Padding = New System.Windows.Forms.Padding(9)
        Me.GroupBoxInputs.Size = New System.Drawing.Size(619, 356)
        Me.GroupBoxInputs.TabIndex = 0
        Me.GroupBoxInputs.TabStop = False
        Me.GroupBoxInputs.Text = "Select Files"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1})
        Me.ToolStrip1.Location = New System.Drawing.Point(9, 22)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(601, 25)
        Me.ToolStrip1.TabIndex = 23
        Me.ToolStrip1.Text = "Browses folders to include recursively files"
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
        'ButtonBrowseFolders
        '
        Me.ButtonBrowseFolders.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseFolders.Image = Global.Braretix.Gpl.Lexicon.Tool.My.Resources.Resources.OpenFolder
        Me.ButtonBrowseFolders.Location = New System.Drawing.Point(578, 104)
        Me.ButtonBrowseFolders.Name = "ButtonBrowseFolders"
        Me.ButtonBrowseFolders.Size = New System.Drawing.Size(24, 21)
        Me.ButtonBrowseFolders.TabIndex = 21
        Me.ToolTip1.SetToolTip(Me.ButtonBrowseFolders, "Browses a folder to select recursively all the files and sibfolders")
        Me.ButtonBrowseFolders.UseVisualStyleBackColor = True
        '
        'ButtonRemove
        '
        Me.ButtonRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRemove.Location = New System.Drawing.Point(577, 77)
        Me.ButtonRemove.Name = "ButtonRemove"
        Me.ButtonRemove.Size = New System.Drawing.Size(24, 21)
        Me.ButtonRemove.TabIndex = 21
        Me.ButtonRemove.Text = "-"
        Me.ToolTip1.SetToolTip(Me.ButtonRemove, "Remove the selected files")
        Me.ButtonRemove.UseVisualStyleBackColor = True
        '
        'ButtonBrowseProjectFiles
        '
        Me.ButtonBrowseProjectFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseProjectFiles.Location = New System.Drawing.Point(577, 47)
        Me.ButtonBrowseProjectFiles.Name = "ButtonBrowseProjectFiles"
        Me.ButtonBrowseProjectFiles.Size = New System.Drawing.Size(24, 19)
        Me.ButtonBrowseProjectFiles.TabIndex = 22
        Me.ButtonBrowseProjectFiles.Text = "+"
        Me.ToolTip1.SetToolTip(Me.ButtonBrowseProjectFiles, "Browse files")
        Me.ButtonBrowseProjectFiles.UseVisualStyleBackColor = True
        '
        'ListViewProjectFiles
        '
        Me.ListViewProjectFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewProjectFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnNumber, Me.ColumnName, Me.ColumnExtension, Me.ColumnPath})
        Me.ListViewProjectFiles.FullRowSelect = True
        Me.ListViewProjectFiles.HideSelection = False
        Me.ListViewProjectFiles.Location = New System.Drawing.Point(22, 47)
        Me.ListViewProjectFiles.Name = "ListViewProjectFiles"
        Me.ListViewProjectFiles.ShowGroups = False
        Me.ListViewProjectFiles.Size = New System.Drawing.Size(550, 191)
        Me.ListViewProjectFiles.TabIndex = 20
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
        Me.ColumnPath.Width = 800
        '
        'TextBoxOutputFileDirectory
        '
        Me.TextBoxOutputFileDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxOutputFileDirectory.Location = New System.Drawing.Point(22, 325)
        Me.TextBoxOutputFileDirectory.Name = "TextBoxOutputFileDirectory"
        Me.TextBoxOutputFileDirectory.Size = New System.Drawing.Size(548, 20)
        Me.TextBoxOutputFileDirectory.TabIndex = 19
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(19, 309)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(101, 13)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Output file directory:"
        '
        'ButtonOutputFolderBrowse
        '
        Me.ButtonOutputFolderBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOutputFolderBrowse.Location = New System.Drawing.Point(577, 324)
        Me.ButtonOutputFolderBrowse.Name = "ButtonOutputFolderBrowse"
        Me.ButtonOutputFolderBrowse.Size = New System.Drawing.Size(24, 20)
        Me.ButtonOutputFolderBrowse.TabIndex = 17
        Me.ButtonOutputFolderBrowse.Text = "..."
        Me.ToolTip1.SetToolTip(Me.ButtonOutputFolderBrowse, "Chooses output folder")
        Me.ButtonOutputFolderBrowse.UseVisualStyleBackColor = True
        '
        'LabelExcelfile
        '
        Me.LabelExcelfile.AutoSize = True
        Me.LabelExcelfile.Location = New System.Drawing.Point(19, 256)
        Me.LabelExcelfile.Name = "LabelExcelfile"
        Me.LabelExcelfile.Size = New System.Drawing.Size(139, 13)
        Me.LabelExcelfile.TabIndex = 9
        Me.LabelExcelfile.Text = "Output file: lexicon Excel file"
        '
        'LabelGfxFile
        '
        Me.LabelGfxFile.AutoSize = True
        Me.LabelGfxFile.Location = New System.Drawing.Point(19, 29)
        Me.LabelGfxFile.Name = "LabelGfxFile"
        Me.LabelGfxFile.Size = New System.Drawing.Size(221, 13)
        Me.LabelGfxFile.TabIndex = 9
        Me.LabelGfxFile.Text = "Input files: gfx project files or/and snippet files"
        '
        'TextBoxExcelFile
        '
        Me.TextBoxExcelFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxExcelFile.Location = New System.Drawing.Point(22, 272)
        Me.TextBoxExcelFile.Name = "TextBoxExcelFile"
        Me.TextBoxExcelFile.Size = New System.Drawing.Size(550, 20)
        Me.TextBoxExcelFile.TabIndex = 5
        '
        'ButtonSaveFileNameSelection
        '
        Me.ButtonSaveFileNameSelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSaveFileNameSelection.Location = New System.Drawing.Point(577, 271)
        Me.ButtonSaveFileNameSelection.Name = "ButtonSaveFileNameSelection"
        Me.ButtonSaveFileNameSelection.Size = New System.Drawing.Size(24, 20)
        Me.ButtonSaveFileNameSelection.TabIndex = 7
        Me.ButtonSaveFileNameSelection.Text = "..."
        Me.ToolTip1.SetToolTip(Me.ButtonSaveFileNameSelection, "Selects excel file")
        Me.ButtonSaveFileNameSelection.UseVisualStyleBackColor = True
        '
        'PanelBrowse
        '
        Me.PanelBrowse.Controls.Add(Me.GroupBoxInputs)
        Me.PanelBrowse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBrowse.Location = New System.Drawing.Point(16, 16)
        Me.PanelBrowse.Name = "PanelBrowse"
        Me.PanelBrowse.Size = New System.Drawing.Size(619, 356)
        Me.PanelBrowse.TabIndex = 0
        '
        'PanelBase
        '
        Me.PanelBase.Controls.Add(Me.PanelBrowse)
        Me.PanelBase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBase.Location = New System.Drawing.Point(0, 0)
        Me.PanelBase.Name = "PanelBase"
        Me.PanelBase.Padding = New System.Windows.Forms.Padding(16)
        Me.PanelBase.Size = New System.Drawing.Size(651, 388)
        Me.PanelBase.TabIndex = 1
        '
        'SelectProjectFilesPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelBase)
        Me.Name = "SelectProjectFilesPage"
        Me.Size = New System.Drawing.Size(651, 388)
        Me.GroupBoxInputs.ResumeLayout(False)
        Me.GroupBoxInputs.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.PanelBrowse.ResumeLayout(False)
        Me.PanelBase.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBoxInputs As System.Windows.Forms.GroupBox
    Friend WithEvents LabelGfxFile As System.Windows.Forms.Label
    Friend WithEvents PanelBrowse As System.Windows.Forms.Panel
    Friend WithEvents PanelBase As System.Windows.Forms.Panel
    Friend WithEvents LabelExcelfile As System.Windows.Forms.Label
    Friend WithEvents TextBoxExcelFile As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSaveFileNameSelection As System.Windows.Forms.Button
    Friend WithEvents TextBoxOutputFileDirectory As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ButtonOutputFolderBrowse As System.Windows.Forms.Button
    Friend WithEvents ListViewProjectFiles As System.Windows.Forms.ListView
    Friend WithEvents ColumnNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnExtension As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents ButtonRemove As System.Windows.Forms.Button
    Friend WithEvents ButtonBrowseProjectFiles As System.Windows.Forms.Button
    Friend WithEvents ButtonBrowseFolders As System.Windows.Forms.Button
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton

End Class
