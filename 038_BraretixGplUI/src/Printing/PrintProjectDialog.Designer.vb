Imports Braretix.Gpl.UI.Panes

Namespace Printing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrintProjectDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Override2 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim ProjectExplorerPopupMenu As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("ProjectExplorerPopupMenu")
        Dim SelectAll_Popup As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectAll")
        Dim DeselectAll_Popup As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeselectAll")
        Dim SelectAllUnique_Popup As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectAllUnique")
        Dim SelectAll_Toolbar As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectAll")
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrintProjectDialog))
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim DeselectAll_Toolbar As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeselectAll")
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim SelectAllUnique_Toolbar As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectAllUnique")
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.lblSelectWorksheet = New System.Windows.Forms.Label()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnPrintPreview = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ckbPrintReport = New System.Windows.Forms.CheckBox()
        Me.btnOptions = New System.Windows.Forms.Button()
        Me.ckbCoverPage = New System.Windows.Forms.CheckBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.gbCoverPage = New System.Windows.Forms.GroupBox()
        Me.txtImage = New System.Windows.Forms.TextBox()
        Me.lblImage = New System.Windows.Forms.Label()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.gbReport = New System.Windows.Forms.GroupBox()
        Me.btnPageSetup = New System.Windows.Forms.Button()
        Me._PrintProjectDialog_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._PrintProjectDialog_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._PrintProjectDialog_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._PrintProjectDialog_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.peWorksheets = New Braretix.Gpl.UI.Panes.ProjectExplorer()
        Me.toolbarManagerProjectExplorer = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me.gbCoverPage.SuspendLayout()
        Me.gbReport.SuspendLayout()
        CType(Me.peWorksheets, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.toolbarManagerProjectExplorer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblSelectWorksheet
        '
        Me.lblSelectWorksheet.AutoSize = True
        Me.lblSelectWorksheet.Location = New System.Drawing.Point(9, 9)
        Me.lblSelectWorksheet.Name = "lblSelectWorksheet"
        Me.lblSelectWorksheet.Size = New System.Drawing.Size(129, 13)
        Me.lblSelectWorksheet.TabIndex = 0
        Me.lblSelectWorksheet.Text = "Select worksheets to print"
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.Enabled = False
        Me.btnPrint.Location = New System.Drawing.Point(11, 444)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(100, 23)
        Me.btnPrint.TabIndex = 3
        Me.btnPrint.Text = "Print..."
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnPrintPreview
        '
        Me.btnPrintPreview.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrintPreview.Enabled = False
        Me.btnPrintPreview.Location = New System.Drawing.Point(128, 444)
        Me.btnPrintPreview.Name = "btnPrintPreview"
        Me.btnPrintPreview.Size = New System.Drawing.Size(100, 23)
        Me.btnPrintPreview.TabIndex = 4
        Me.btnPrintPreview.Text = "Print Preview..."
        Me.btnPrintPreview.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(246, 444)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 23)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ckbPrintReport
        '
        Me.ckbPrintReport.AutoSize = True
        Me.ckbPrintReport.Location = New System.Drawing.Point(6, 16)
        Me.ckbPrintReport.Name = "ckbPrintReport"
        Me.ckbPrintReport.Size = New System.Drawing.Size(136, 17)
        Me.ckbPrintReport.TabIndex = 8
        Me.ckbPrintReport.Text = "Print Resources Report"
        Me.ckbPrintReport.UseVisualStyleBackColor = True
        '
        'btnOptions
        '
        Me.btnOptions.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOptions.Enabled = False
        Me.btnOptions.Location = New System.Drawing.Point(143, 12)
        Me.btnOptions.Name = "btnOptions"
        Me.btnOptions.Size = New System.Drawing.Size(185, 23)
        Me.btnOptions.TabIndex = 10
        Me.btnOptions.Text = "Resources Report Options..."
        Me.btnOptions.UseVisualStyleBackColor = True
        '
        'ckbCoverPage
        '
        Me.ckbCoverPage.AutoSize = True
        Me.ckbCoverPage.Location = New System.Drawing.Point(6, 17)
        Me.ckbCoverPage.Name = "ckbCoverPage"
        Me.ckbCoverPage.Size = New System.Drawing.Size(106, 17)
        Me.ckbCoverPage.TabIndex = 12
        Me.ckbCoverPage.Text = "Print Cover Page"
        Me.ckbCoverPage.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Enabled = False
        Me.lblTitle.Location = New System.Drawing.Point(3, 43)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(33, 13)
        Me.lblTitle.TabIndex = 13
        Me.lblTitle.Text = "Title :"
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Enabled = False
        Me.lblDescription.Location = New System.Drawing.Point(3, 69)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(66, 13)
        Me.lblDescription.TabIndex = 14
        Me.lblDescription.Text = "Description :"
        '
        'txtTitle
        '
        Me.txtTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTitle.Enabled = False
        Me.txtTitle.Location = New System.Drawing.Point(75, 40)
        Me.txtTitle.MaxLength = 45
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(171, 20)
        Me.txtTitle.TabIndex = 15
        '
        'txtDescription
        '
        Me.txtDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescription.Enabled = False
        Me.txtDescription.Location = New System.Drawing.Point(75, 66)
        Me.txtDescription.MaxLength = 2000
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(171, 20)
        Me.txtDescription.TabIndex = 16
        '
        'gbCoverPage
        '
        Me.gbCoverPage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbCoverPage.Controls.Add(Me.txtImage)
        Me.gbCoverPage.Controls.Add(Me.lblImage)
        Me.gbCoverPage.Controls.Add(Me.ckbCoverPage)
        Me.gbCoverPage.Controls.Add(Me.btnBrowse)
        Me.gbCoverPage.Controls.Add(Me.lblTitle)
        Me.gbCoverPage.Controls.Add(Me.txtDescription)
        Me.gbCoverPage.Controls.Add(Me.lblDescription)
        Me.gbCoverPage.Controls.Add(Me.txtTitle)
        Me.gbCoverPage.Location = New System.Drawing.Point(12, 288)
        Me.gbCoverPage.Name = "gbCoverPage"
        Me.gbCoverPage.Size = New System.Drawing.Size(334, 121)
        Me.gbCoverPage.TabIndex = 17
        Me.gbCoverPage.TabStop = False
        Me.gbCoverPage.Text = "Cover Page"
        '
        'txtImage
        '
        Me.txtImage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtImage.Enabled = False
        Me.txtImage.Location = New System.Drawing.Point(75, 92)
        Me.txtImage.Name = "txtImage"
        Me.txtImage.Size = New System.Drawing.Size(171, 20)
        Me.txtImage.TabIndex = 19
        '
        'lblImage
        '
        Me.lblImage.AutoSize = True
        Me.lblImage.Enabled = False
        Me.lblImage.Location = New System.Drawing.Point(3, 95)
        Me.lblImage.Name = "lblImage"
        Me.lblImage.Size = New System.Drawing.Size(42, 13)
        Me.lblImage.TabIndex = 18
        Me.lblImage.Text = "Image :"
        '
        'btnBrowse
        '
        Me.btnBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowse.Enabled = False
        Me.btnBrowse.Location = New System.Drawing.Point(255, 90)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowse.TabIndex = 17
        Me.btnBrowse.Text = "Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'gbReport
        '
        Me.gbReport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbReport.Controls.Add(Me.ckbPrintReport)
        Me.gbReport.Controls.Add(Me.btnOptions)
        Me.gbReport.Location = New System.Drawing.Point(12, 241)
        Me.gbReport.Name = "gbReport"
        Me.gbReport.Size = New System.Drawing.Size(334, 41)
        Me.gbReport.TabIndex = 18
        Me.gbReport.TabStop = False
        Me.gbReport.Text = "Resources Report"
        '
        'btnPageSetup
        '
        Me.btnPageSetup.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPageSetup.Location = New System.Drawing.Point(12, 415)
        Me.btnPageSetup.Name = "btnPageSetup"
        Me.btnPageSetup.Size = New System.Drawing.Size(99, 23)
        Me.btnPageSetup.TabIndex = 19
        Me.btnPageSetup.Text = "Page Setup..."
        Me.btnPageSetup.UseVisualStyleBackColor = True
        '
        '_PrintProjectDialog_Toolbars_Dock_Area_Left
        '
        Me._PrintProjectDialog_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PrintProjectDialog_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._PrintProjectDialog_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._PrintProjectDialog_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PrintProjectDialog_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._PrintProjectDialog_Toolbars_Dock_Area_Left.Name = "_PrintProjectDialog_Toolbars_Dock_Area_Left"
        Me._PrintProjectDialog_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 472)
        Me._PrintProjectDialog_Toolbars_Dock_Area_Left.ToolbarsManager = Me.toolbarManagerProjectExplorer
        '
        '_PrintProjectDialog_Toolbars_Dock_Area_Right
        '
        Me._PrintProjectDialog_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PrintProjectDialog_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._PrintProjectDialog_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._PrintProjectDialog_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PrintProjectDialog_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(357, 0)
        Me._PrintProjectDialog_Toolbars_Dock_Area_Right.Name = "_PrintProjectDialog_Toolbars_Dock_Area_Right"
        Me._PrintProjectDialog_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 472)
        Me._PrintProjectDialog_Toolbars_Dock_Area_Right.ToolbarsManager = Me.toolbarManagerProjectExplorer
        '
        '_PrintProjectDialog_Toolbars_Dock_Area_Top
        '
        Me._PrintProjectDialog_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PrintProjectDialog_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._PrintProjectDialog_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._PrintProjectDialog_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PrintProjectDialog_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._PrintProjectDialog_Toolbars_Dock_Area_Top.Name = "_PrintProjectDialog_Toolbars_Dock_Area_Top"
        Me._PrintProjectDialog_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(357, 0)
        Me._PrintProjectDialog_Toolbars_Dock_Area_Top.ToolbarsManager = Me.toolbarManagerProjectExplorer
        '
        '_PrintProjectDialog_Toolbars_Dock_Area_Bottom
        '
        Me._PrintProjectDialog_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PrintProjectDialog_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._PrintProjectDialog_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._PrintProjectDialog_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PrintProjectDialog_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 472)
        Me._PrintProjectDialog_Toolbars_Dock_Area_Bottom.Name = "_PrintProjectDialog_Toolbars_Dock_Area_Bottom"
        Me._PrintProjectDialog_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(357, 0)
        Me._PrintProjectDialog_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.toolbarManagerProjectExplorer
        '
        'peWorksheets
        '
        Me.peWorksheets.AllowDrop = True
        Me.peWorksheets.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.toolbarManagerProjectExplorer.SetContextMenuUltra(Me.peWorksheets, "ProjectExplorerPopupMenu")
        Me.peWorksheets.DisplayMode = Braretix.Gpl.UI.Panes.ProjectExplorerDisplayMode.ShowAll
        Me.peWorksheets.HideSelection = False
        Me.peWorksheets.IsOnMainUI = True
        Me.peWorksheets.Location = New System.Drawing.Point(12, 25)
        Me.peWorksheets.Name = "peWorksheets"
        Override2.LabelEdit = Infragistics.Win.DefaultableBoolean.[True]
        Override2.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.Standard
        Override2.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
        Me.peWorksheets.Override = Override2
        Me.peWorksheets.ProjectManager = Nothing
        Me.peWorksheets.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToFill
        Me.peWorksheets.Size = New System.Drawing.Size(334, 210)
        Me.peWorksheets.TabIndex = 9
        '
        'toolbarManagerProjectExplorer
        '
        Me.toolbarManagerProjectExplorer.DesignerFlags = 1
        Me.toolbarManagerProjectExplorer.DockWithinContainer = Me
        Me.toolbarManagerProjectExplorer.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.toolbarManagerProjectExplorer.ShowFullMenusDelay = 500
        ProjectExplorerPopupMenu.SharedProps.Caption = "ProjectExplorerPopupMenu"
        ProjectExplorerPopupMenu.SharedProps.Category = "ProjectExplorerPopupMenu"
        ProjectExplorerPopupMenu.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {SelectAll_Popup, DeselectAll_Popup, SelectAllUnique_Popup})
        Appearance1.Image = CType(resources.GetObject("Appearance1.Image"), Object)
        SelectAll_Toolbar.SharedProps.AppearancesLarge.Appearance = Appearance1
        Appearance2.Image = CType(resources.GetObject("Appearance2.Image"), Object)
        SelectAll_Toolbar.SharedProps.AppearancesSmall.Appearance = Appearance2
        SelectAll_Toolbar.SharedProps.Caption = "Select All"
        SelectAll_Toolbar.SharedProps.Category = "ProjectExplorerPopupMenu"
        Appearance3.Image = CType(resources.GetObject("Appearance3.Image"), Object)
        DeselectAll_Toolbar.SharedProps.AppearancesLarge.Appearance = Appearance3
        Appearance4.Image = CType(resources.GetObject("Appearance4.Image"), Object)
        DeselectAll_Toolbar.SharedProps.AppearancesSmall.Appearance = Appearance4
        DeselectAll_Toolbar.SharedProps.Caption = "Deselect All"
        DeselectAll_Toolbar.SharedProps.Category = "ProjectExplorerPopupMenu"
        Appearance5.Image = CType(resources.GetObject("Appearance5.Image"), Object)
        SelectAllUnique_Toolbar.SharedProps.AppearancesLarge.Appearance = Appearance5
        Appearance6.Image = CType(resources.GetObject("Appearance6.Image"), Object)
        SelectAllUnique_Toolbar.SharedProps.AppearancesSmall.Appearance = Appearance6
        SelectAllUnique_Toolbar.SharedProps.Caption = "Select All Unique"
        SelectAllUnique_Toolbar.SharedProps.Category = "ProjectExplorerPopupMenu"
        Me.toolbarManagerProjectExplorer.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ProjectExplorerPopupMenu, SelectAll_Toolbar, DeselectAll_Toolbar, SelectAllUnique_Toolbar})
        '
        'PrintProjectDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(357, 472)
        Me.Controls.Add(Me.btnPageSetup)
        Me.Controls.Add(Me.gbCoverPage)
        Me.Controls.Add(Me.gbReport)
        Me.Controls.Add(Me.peWorksheets)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnPrintPreview)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.lblSelectWorksheet)
        Me.Controls.Add(Me._PrintProjectDialog_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._PrintProjectDialog_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._PrintProjectDialog_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._PrintProjectDialog_Toolbars_Dock_Area_Top)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(373, 511)
        Me.Name = "PrintProjectDialog"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Print Project"
        Me.gbCoverPage.ResumeLayout(False)
        Me.gbCoverPage.PerformLayout()
        Me.gbReport.ResumeLayout(False)
        Me.gbReport.PerformLayout()
        CType(Me.peWorksheets, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.toolbarManagerProjectExplorer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSelectWorksheet As System.Windows.Forms.Label
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnPrintPreview As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ckbPrintReport As System.Windows.Forms.CheckBox
    Friend WithEvents peWorksheets As ProjectExplorer
    Friend WithEvents btnOptions As System.Windows.Forms.Button
    Friend WithEvents ckbCoverPage As System.Windows.Forms.CheckBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents gbCoverPage As System.Windows.Forms.GroupBox
    Friend WithEvents txtImage As System.Windows.Forms.TextBox
    Friend WithEvents lblImage As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents gbReport As System.Windows.Forms.GroupBox
    Friend WithEvents btnPageSetup As System.Windows.Forms.Button
    Friend WithEvents toolbarManagerProjectExplorer As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _PrintProjectDialog_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PrintProjectDialog_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PrintProjectDialog_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PrintProjectDialog_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
End Class
End Namespace
