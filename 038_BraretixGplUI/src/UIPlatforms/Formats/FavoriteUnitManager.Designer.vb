Namespace UIPlatforms.Formats
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FavoriteUnitManager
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

        Me.components = New System.ComponentModel.Container()
        Dim RemoveFromFavoritesTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RemoveFromFavorites")
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FavoriteUnitManager))
        Dim FavoritePopup As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("FavoritePopup")
        Dim RemoveFromFavoritesTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RemoveFromFavorites")
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.epMain = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me._FormatCreator_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._FormatCreator_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._FormatCreator_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._FormatCreator_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.lstFavorites = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.Panel2.SuspendLayout()
        CType(Me.epMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lstFavorites, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnExport)
        Me.Panel2.Controls.Add(Me.btnImport)
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 278)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(400, 45)
        Me.Panel2.TabIndex = 9
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(13, 10)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(75, 23)
        Me.btnExport.TabIndex = 3
        Me.btnExport.Text = "Export..."
        Me.btnExport.UseVisualStyleBackColor = True
        Me.btnExport.Visible = False
        '
        'btnImport
        '
        Me.btnImport.Location = New System.Drawing.Point(94, 10)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(75, 23)
        Me.btnImport.TabIndex = 2
        Me.btnImport.Text = "Import..."
        Me.btnImport.UseVisualStyleBackColor = True
        Me.btnImport.Visible = False
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(234, 10)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(315, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'epMain
        '
        Me.epMain.ContainerControl = Me
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(200, 100)
        '
        '_FormatCreator_Toolbars_Dock_Area_Left
        '
        Me._FormatCreator_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FormatCreator_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FormatCreator_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._FormatCreator_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FormatCreator_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._FormatCreator_Toolbars_Dock_Area_Left.Name = "_FormatCreator_Toolbars_Dock_Area_Left"
        Me._FormatCreator_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 323)
        Me._FormatCreator_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 1
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        '
        'RemoveFromFavoritesTool2
        '
        Appearance1.Image = CType(resources.GetObject("Appearance1.Image"), Object)
        RemoveFromFavoritesTool2.SharedPropsInternal.AppearancesSmall.Appearance = Appearance1
        RemoveFromFavoritesTool2.SharedPropsInternal.Caption = "Remove"
        RemoveFromFavoritesTool2.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.Del
        '
        'FavoritePopup
        '
        FavoritePopup.SharedPropsInternal.Caption = "FavoritePopup"
        FavoritePopup.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {RemoveFromFavoritesTool1})
        '
        'utmMain
        '
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {RemoveFromFavoritesTool2, FavoritePopup})
        '
        '_FormatCreator_Toolbars_Dock_Area_Right
        '
        Me._FormatCreator_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FormatCreator_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FormatCreator_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._FormatCreator_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FormatCreator_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(400, 0)
        Me._FormatCreator_Toolbars_Dock_Area_Right.Name = "_FormatCreator_Toolbars_Dock_Area_Right"
        Me._FormatCreator_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 323)
        Me._FormatCreator_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        '
        '_FormatCreator_Toolbars_Dock_Area_Top
        '
        Me._FormatCreator_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FormatCreator_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FormatCreator_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._FormatCreator_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FormatCreator_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._FormatCreator_Toolbars_Dock_Area_Top.Name = "_FormatCreator_Toolbars_Dock_Area_Top"
        Me._FormatCreator_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(400, 0)
        Me._FormatCreator_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        '
        '_FormatCreator_Toolbars_Dock_Area_Bottom
        '
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 323)
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.Name = "_FormatCreator_Toolbars_Dock_Area_Bottom"
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(400, 0)
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        'lstFavorites
        '
        Me.lstFavorites.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstFavorites.DisplayStyle = Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle.Office2007
        Me.lstFavorites.Location = New System.Drawing.Point(13, 13)
        Me.lstFavorites.Name = "lstFavorites"
        Me.lstFavorites.ShowLines = False
        Me.lstFavorites.ShowRootLines = False
        Me.lstFavorites.Size = New System.Drawing.Size(377, 263)
        Me.lstFavorites.TabIndex = 29
        '
        'FavoriteUnitManager
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(400, 323)
        Me.Controls.Add(Me.lstFavorites)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me._FormatCreator_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._FormatCreator_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._FormatCreator_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._FormatCreator_Toolbars_Dock_Area_Top)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FavoriteUnitManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Favorite Units Manager"
        Me.Panel2.ResumeLayout(False)
        CType(Me.epMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lstFavorites, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents epMain As System.Windows.Forms.ErrorProvider
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents _FormatCreator_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _FormatCreator_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FormatCreator_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FormatCreator_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents lstFavorites As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnImport As System.Windows.Forms.Button
End Class
End Namespace
