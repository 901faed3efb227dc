<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GenericSelectionForm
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
        Dim EditorButton1 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GenericSelectionForm))
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main")
        Me.btnOk = New System.Windows.Forms.Button()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lbSelectionCount = New System.Windows.Forms.Label()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.txtFilter = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.UltraPanel1 = New Infragistics.Win.Misc.UltraPanel()
        Me.treeView = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me.GenericSelectionForm_Fill_Panel = New Infragistics.Win.Misc.UltraPanel()
        Me._GenericSelectionForm_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._GenericSelectionForm_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._GenericSelectionForm_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._GenericSelectionForm_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.pnlBottom.SuspendLayout()
        CType(Me.txtFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraPanel1.ClientArea.SuspendLayout()
        Me.UltraPanel1.SuspendLayout()
        CType(Me.treeView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GenericSelectionForm_Fill_Panel.ClientArea.SuspendLayout()
        Me.GenericSelectionForm_Fill_Panel.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnOk.Location = New System.Drawing.Point(487, 7)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(67, 24)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.btnCancel)
        Me.pnlBottom.Controls.Add(Me.lbSelectionCount)
        Me.pnlBottom.Controls.Add(Me.btnOk)
        Me.pnlBottom.Controls.Add(Me.btnAdd)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 409)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(636, 37)
        Me.pnlBottom.TabIndex = 2
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(560, 7)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(67, 24)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'lbSelectionCount
        '
        Me.lbSelectionCount.AutoSize = True
        Me.lbSelectionCount.Location = New System.Drawing.Point(82, 12)
        Me.lbSelectionCount.Name = "lbSelectionCount"
        Me.lbSelectionCount.Size = New System.Drawing.Size(0, 13)
        Me.lbSelectionCount.TabIndex = 5
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnAdd.Location = New System.Drawing.Point(11, 7)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(67, 24)
        Me.btnAdd.TabIndex = 0
        Me.btnAdd.Text = "Add"
        Me.btnAdd.UseVisualStyleBackColor = False
        '
        'txtFilter
        '
        Me.txtFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance1.BackColor = System.Drawing.Color.Transparent
        Appearance1.Image = CType(resources.GetObject("Appearance1.Image"), Object)
        EditorButton1.Appearance = Appearance1
        EditorButton1.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsXPCommandButton
        EditorButton1.Visible = False
        Me.txtFilter.ButtonsRight.Add(EditorButton1)
        Me.txtFilter.Location = New System.Drawing.Point(10, 9)
        Me.txtFilter.Margin = New System.Windows.Forms.Padding(0)
        Me.txtFilter.Name = "txtFilter"
        Me.txtFilter.NullText = "Type filter here"
        Appearance2.FontData.ItalicAsString = "True"
        Appearance2.ForeColor = System.Drawing.Color.DimGray
        Me.txtFilter.NullTextAppearance = Appearance2
        Me.txtFilter.Size = New System.Drawing.Size(617, 19)
        Me.txtFilter.TabIndex = 0
        Me.txtFilter.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.txtFilter.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'UltraPanel1
        '
        Me.UltraPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UltraPanel1.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        '
        'UltraPanel1.ClientArea
        '
        Me.UltraPanel1.ClientArea.Controls.Add(Me.treeView)
        Me.UltraPanel1.Location = New System.Drawing.Point(10, 37)
        Me.UltraPanel1.Name = "UltraPanel1"
        Me.UltraPanel1.Size = New System.Drawing.Size(617, 372)
        Me.UltraPanel1.TabIndex = 1
        '
        'treeView
        '
        Me.treeView.ColumnSettings.AutoFitColumns = Infragistics.Win.UltraWinTree.AutoFitColumns.ResizeAllColumns
        Me.treeView.ColumnSettings.TabNavigation = Infragistics.Win.UltraWinTree.TabNavigation.AdvanceUsingArrowKeys
        Me.treeView.DisplayStyle = Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle.Office2007
        Me.treeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeView.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.treeView.Location = New System.Drawing.Point(0, 0)
        Me.treeView.Name = "treeView"
        Me.treeView.NodeConnectorColor = System.Drawing.SystemColors.ControlDark
        Me.treeView.Size = New System.Drawing.Size(615, 370)
        Me.treeView.TabIndex = 1
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 1
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.utmMain.LockToolbars = True
        Me.utmMain.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.ShowQuickCustomizeButton = False
        Me.utmMain.ShowShortcutsInToolTips = True
        Me.utmMain.ShowToolTips = False
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2003
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.ShowToolTips = Infragistics.Win.DefaultableBoolean.[True]
        UltraToolbar1.Text = "Main"
        Me.utmMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        Me.utmMain.Visible = False
        '
        'GenericSelectionForm_Fill_Panel
        '
        '
        'GenericSelectionForm_Fill_Panel.ClientArea
        '
        Me.GenericSelectionForm_Fill_Panel.ClientArea.Controls.Add(Me.txtFilter)
        Me.GenericSelectionForm_Fill_Panel.ClientArea.Controls.Add(Me.pnlBottom)
        Me.GenericSelectionForm_Fill_Panel.ClientArea.Controls.Add(Me.UltraPanel1)
        Me.GenericSelectionForm_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.GenericSelectionForm_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GenericSelectionForm_Fill_Panel.Location = New System.Drawing.Point(0, 20)
        Me.GenericSelectionForm_Fill_Panel.Name = "GenericSelectionForm_Fill_Panel"
        Me.GenericSelectionForm_Fill_Panel.Size = New System.Drawing.Size(636, 446)
        Me.GenericSelectionForm_Fill_Panel.TabIndex = 0
        '
        '_GenericSelectionForm_Toolbars_Dock_Area_Left
        '
        Me._GenericSelectionForm_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._GenericSelectionForm_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._GenericSelectionForm_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._GenericSelectionForm_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._GenericSelectionForm_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 20)
        Me._GenericSelectionForm_Toolbars_Dock_Area_Left.Name = "_GenericSelectionForm_Toolbars_Dock_Area_Left"
        Me._GenericSelectionForm_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 446)
        Me._GenericSelectionForm_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        '_GenericSelectionForm_Toolbars_Dock_Area_Right
        '
        Me._GenericSelectionForm_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._GenericSelectionForm_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._GenericSelectionForm_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._GenericSelectionForm_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._GenericSelectionForm_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(636, 20)
        Me._GenericSelectionForm_Toolbars_Dock_Area_Right.Name = "_GenericSelectionForm_Toolbars_Dock_Area_Right"
        Me._GenericSelectionForm_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 446)
        Me._GenericSelectionForm_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        '
        '_GenericSelectionForm_Toolbars_Dock_Area_Top
        '
        Me._GenericSelectionForm_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._GenericSelectionForm_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._GenericSelectionForm_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._GenericSelectionForm_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._GenericSelectionForm_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._GenericSelectionForm_Toolbars_Dock_Area_Top.Name = "_GenericSelectionForm_Toolbars_Dock_Area_Top"
        Me._GenericSelectionForm_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(636, 20)
        Me._GenericSelectionForm_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        '
        '_GenericSelectionForm_Toolbars_Dock_Area_Bottom
        '
        Me._GenericSelectionForm_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._GenericSelectionForm_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._GenericSelectionForm_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._GenericSelectionForm_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._GenericSelectionForm_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 466)
        Me._GenericSelectionForm_Toolbars_Dock_Area_Bottom.Name = "_GenericSelectionForm_Toolbars_Dock_Area_Bottom"
        Me._GenericSelectionForm_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(636, 0)
        Me._GenericSelectionForm_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        'GenericSelectionForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(636, 466)
        Me.Controls.Add(Me.GenericSelectionForm_Fill_Panel)
        Me.Controls.Add(Me._GenericSelectionForm_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._GenericSelectionForm_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._GenericSelectionForm_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._GenericSelectionForm_Toolbars_Dock_Area_Top)
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GenericSelectionForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Object Selector"
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlBottom.PerformLayout()
        CType(Me.txtFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraPanel1.ClientArea.ResumeLayout(False)
        Me.UltraPanel1.ResumeLayout(False)
        CType(Me.treeView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GenericSelectionForm_Fill_Panel.ClientArea.ResumeLayout(False)
        Me.GenericSelectionForm_Fill_Panel.ClientArea.PerformLayout()
        Me.GenericSelectionForm_Fill_Panel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Private WithEvents txtFilter As Infragistics.Win.UltraWinEditors.UltraTextEditor

    Friend WithEvents UltraPanel1 As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents treeView As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents lbSelectionCount As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GenericSelectionForm_Fill_Panel As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents _GenericSelectionForm_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _GenericSelectionForm_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _GenericSelectionForm_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _GenericSelectionForm_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
End Class
