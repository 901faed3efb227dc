Namespace Panes.CodeLibrary
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CodeLibraryManager
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            For Each library As Model.CodeLibrary.CodeLibrary In m_LoadedLibraries
                RemoveHandler library.NodeAdded, AddressOf OnCodeLibraryNodeAdded
                RemoveHandler library.NodeRemoved, AddressOf OnCodeLibraryNodeRemoved
            Next

            m_CursorManager.Dispose()
            m_LoadedLibraries.Clear()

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
        Me.components = New System.ComponentModel.Container
        Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddPopup")
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddFolder")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddCodeSnippetFromFile")
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddProjectFromFile")
        Dim ButtonTool7 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddFolder")
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool8 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddCodeSnippetFromFile")
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool9 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddProjectFromFile")
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool18 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool19 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim PopupMenuTool2 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("CodeLibraryPopup")
        Dim ButtonTool23 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OpenProject")
        Dim PopupMenuTool3 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddPopup")
        Dim ButtonTool24 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExportToFile")
        Dim ButtonTool25 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
        Dim ButtonTool26 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim ButtonTool27 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OpenContainingFolder")
        Dim ButtonTool28 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RefreshLibrary")
        Dim ButtonTool29 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OpenProject")
        Dim ButtonTool30 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExportToFile")
        Dim ButtonTool31 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RefreshLibrary")
        Dim ButtonTool32 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OpenContainingFolder")
        Dim ButtonTool33 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandAll")
        Dim ButtonTool34 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CollapseAll")
        Dim ButtonTool37 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandAll")
        Dim ButtonTool38 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CollapseAll")
        Dim EditorButton1 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton("Delete")
        Me.searchTextBox = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.treeView = New Infragistics.Win.UltraWinTree.UltraTree
        Me._CodeLibraryManager_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._CodeLibraryManager_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._CodeLibraryManager_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._CodeLibraryManager_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.ofdBrowse = New System.Windows.Forms.OpenFileDialog
        Me.sfdExport = New System.Windows.Forms.SaveFileDialog
        CType(Me.searchTextBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.treeView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'searchTextBox
        '
        Me.searchTextBox.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        Me.searchTextBox.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.searchTextBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.searchTextBox.NullText = "Search In All Libraries"
        Me.searchTextBox.NullTextAppearance.FontData.Italic = Infragistics.Win.DefaultableBoolean.[True]
        Me.searchTextBox.NullTextAppearance.ForeColor = System.Drawing.Color.DimGray
        Me.searchTextBox.ButtonsRight.Add(EditorButton1)
        EditorButton1.ButtonStyle = Infragistics.Win.UIElementButtonStyle.PopupSoftBorderless
        EditorButton1.Appearance.Image = Global.Braretix.Gpl.UI.My.Resources.Graphics.ApplicationImages.DeleteGray
        EditorButton1.Appearance.BackColor = System.Drawing.Color.Transparent
        EditorButton1.Visible = False
        '
        'treeView
        '
        Me.utmMain.SetContextMenuUltra(Me.treeView, "CodeLibraryPopup")
        Me.treeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeView.HideSelection = False
        Me.treeView.Location = New System.Drawing.Point(0, 0)
        Me.treeView.Name = "treeView"
        Override1.SelectionType = Infragistics.Win.UltraWinTree.SelectType.ExtendedAutoDrag
        Override1.Sort = Infragistics.Win.UltraWinTree.SortType.Ascending
        Me.treeView.Override = Override1
        Me.treeView.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToFill
        Me.treeView.Size = New System.Drawing.Size(231, 345)
        Me.treeView.TabIndex = 0
        '
        '_CodeLibraryManager_Toolbars_Dock_Area_Left
        '
        Me._CodeLibraryManager_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._CodeLibraryManager_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._CodeLibraryManager_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._CodeLibraryManager_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._CodeLibraryManager_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._CodeLibraryManager_Toolbars_Dock_Area_Left.Name = "_CodeLibraryManager_Toolbars_Dock_Area_Left"
        Me._CodeLibraryManager_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 345)
        Me._CodeLibraryManager_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 0
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        PopupMenuTool1.SharedPropsInternal.Caption = "Add"
        PopupMenuTool1.SharedPropsInternal.Category = "CodeLibraryPopup"
        PopupMenuTool1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool2, ButtonTool3})
        ButtonTool7.SharedPropsInternal.Caption = "New Folder"
        ButtonTool7.SharedPropsInternal.Category = "CodeLibraryPopup"
        Appearance4.Image = Global.Braretix.Gpl.UI.My.Resources.Graphics.ApplicationImages.NewFolder
        ButtonTool7.SharedPropsInternal.AppearancesSmall.Appearance = Appearance4
        ButtonTool8.SharedPropsInternal.Caption = "Code Snippet From File..."
        ButtonTool8.SharedPropsInternal.Category = "CodeLibraryPopup"
        Appearance5.Image = Global.Braretix.Gpl.UI.My.Resources.Graphics.ApplicationImages.CodeSnippet
        ButtonTool8.SharedPropsInternal.AppearancesSmall.Appearance = Appearance5
        ButtonTool9.SharedPropsInternal.Caption = "Project From File..."
        ButtonTool9.SharedPropsInternal.Category = "CodeLibraryPopup"
        Appearance6.Image = Global.Braretix.Gpl.UI.My.Resources.Graphics.ApplicationImages.Project
        ButtonTool9.SharedPropsInternal.AppearancesSmall.Appearance = Appearance6
        ButtonTool18.SharedPropsInternal.Caption = "Delete"
        ButtonTool18.SharedPropsInternal.Category = "CodeLibraryPopup"
        ButtonTool18.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.Del
        Appearance1.Image = Global.Braretix.Gpl.UI.My.Resources.Graphics.ApplicationImages.Delete
        ButtonTool18.SharedPropsInternal.AppearancesSmall.Appearance = Appearance1
        ButtonTool19.SharedPropsInternal.Caption = "Rename"
        ButtonTool19.SharedPropsInternal.Category = "CodeLibraryPopup"
        Appearance3.Image = Global.Braretix.Gpl.UI.My.Resources.Graphics.ApplicationImages.Rename
        ButtonTool19.SharedPropsInternal.AppearancesSmall.Appearance = Appearance3
        PopupMenuTool2.SharedPropsInternal.Caption = "CodeLibraryPopup"
        PopupMenuTool2.SharedPropsInternal.Category = "CodeLibraryPopup"
        PopupMenuTool3.InstanceProps.IsFirstInGroup = True
        ButtonTool25.InstanceProps.IsFirstInGroup = True
        ButtonTool27.InstanceProps.IsFirstInGroup = True
        ButtonTool28.InstanceProps.IsFirstInGroup = True
        ButtonTool37.InstanceProps.IsFirstInGroup = True
        PopupMenuTool2.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool23, PopupMenuTool3, ButtonTool24, ButtonTool25, ButtonTool26, ButtonTool27, ButtonTool28, ButtonTool37, ButtonTool38})
        ButtonTool29.SharedPropsInternal.Caption = "Open"
        ButtonTool29.SharedPropsInternal.Category = "CodeLibraryPopup"
        ButtonTool30.SharedPropsInternal.Caption = "Export To File..."
        ButtonTool30.SharedPropsInternal.Category = "CodeLibraryPopup"
        ButtonTool31.SharedPropsInternal.Caption = "Refresh Library"
        ButtonTool31.SharedPropsInternal.Category = "CodeLibraryPopup"
        ButtonTool32.SharedPropsInternal.Caption = "Open Containing Folder"
        ButtonTool32.SharedPropsInternal.Category = "CodeLibraryPopup"
        ButtonTool33.SharedPropsInternal.Caption = "Expand All"
        ButtonTool33.SharedPropsInternal.Category = "CodeLibraryPopup"
        ButtonTool34.SharedPropsInternal.Caption = "Collapse All"
        ButtonTool34.SharedPropsInternal.Category = "CodeLibraryPopup"
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool1, ButtonTool7, ButtonTool8, ButtonTool9, ButtonTool18, ButtonTool19, PopupMenuTool2, ButtonTool29, ButtonTool30, ButtonTool31, ButtonTool32, ButtonTool33, ButtonTool34})
        '
        '_CodeLibraryManager_Toolbars_Dock_Area_Right
        '
        Me._CodeLibraryManager_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._CodeLibraryManager_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._CodeLibraryManager_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._CodeLibraryManager_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._CodeLibraryManager_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(231, 0)
        Me._CodeLibraryManager_Toolbars_Dock_Area_Right.Name = "_CodeLibraryManager_Toolbars_Dock_Area_Right"
        Me._CodeLibraryManager_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 345)
        Me._CodeLibraryManager_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        '
        '_CodeLibraryManager_Toolbars_Dock_Area_Top
        '
        Me._CodeLibraryManager_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._CodeLibraryManager_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._CodeLibraryManager_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._CodeLibraryManager_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._CodeLibraryManager_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._CodeLibraryManager_Toolbars_Dock_Area_Top.Name = "_CodeLibraryManager_Toolbars_Dock_Area_Top"
        Me._CodeLibraryManager_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(231, 0)
        Me._CodeLibraryManager_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        '
        '_CodeLibraryManager_Toolbars_Dock_Area_Bottom
        '
        Me._CodeLibraryManager_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._CodeLibraryManager_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._CodeLibraryManager_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._CodeLibraryManager_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._CodeLibraryManager_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 345)
        Me._CodeLibraryManager_Toolbars_Dock_Area_Bottom.Name = "_CodeLibraryManager_Toolbars_Dock_Area_Bottom"
        Me._CodeLibraryManager_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(231, 0)
        Me._CodeLibraryManager_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        'ofdBrowse
        '
        Me.ofdBrowse.Filter = "GPI Projects (*.gpi)|*.gpi|Code Snippets (*.cst)|*.cst"
        Me.ofdBrowse.Title = "Import From File"
        '
        'sfdExport
        '
        Me.sfdExport.Filter = "Code Library Snippet|*.spt"
        '
        'CodeLibraryManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.searchTextBox)
        Me.Controls.Add(Me.treeView)
        Me.Controls.Add(Me._CodeLibraryManager_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._CodeLibraryManager_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._CodeLibraryManager_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._CodeLibraryManager_Toolbars_Dock_Area_Bottom)
        Me.Name = "CodeLibraryManager"
        Me.Size = New System.Drawing.Size(231, 345)
        CType(Me.searchTextBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.treeView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents searchTextBox As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents treeView As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _CodeLibraryManager_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _CodeLibraryManager_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _CodeLibraryManager_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _CodeLibraryManager_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents ofdBrowse As System.Windows.Forms.OpenFileDialog
    Friend WithEvents sfdExport As System.Windows.Forms.SaveFileDialog

End Class
End Namespace
