Namespace ObjectTree
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ObjectTreeDisplayer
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
        Dim UltraTree_Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim EditorButton1 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main")
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("GoBack")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("GoForward")
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CollapseAll")
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandAll")
        Dim StateButtonTool1 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ShowHideTree", "")
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("PopupMenuTool")
        Dim ButtonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CollapseAll")
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ObjectTreeDisplayer))
        Dim ButtonTool6 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandAll")
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim StateButtonTool2 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ShowHideTree", "")
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim StateButtonTool3 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Search", "")
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool7 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("GoBack")
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool8 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("GoForward")
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.utvObjects = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtFilter = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.pnlRightSide = New System.Windows.Forms.Panel()
        Me.ConfigureCustomEnumerations_Fill_Panel = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.errProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.UltraToolTipManager = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        CType(Me.utvObjects, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.txtFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConfigureCustomEnumerations_Fill_Panel.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(794, 9)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(713, 9)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'utvObjects
        '
        Me.utmMain.SetContextMenuUltra(Me.utvObjects, "PopupMenuTool")
        Me.utvObjects.DisplayStyle = Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle.WindowsVista
        Me.utvObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utvObjects.HideSelection = False
        Me.utvObjects.Location = New System.Drawing.Point(0, 23)
        Me.utvObjects.Margin = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.utvObjects.Name = "utvObjects"
        UltraTree_Override1.LabelEdit = Infragistics.Win.DefaultableBoolean.[True]
        UltraTree_Override1.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
        UltraTree_Override1.TipStyleNode = Infragistics.Win.UltraWinTree.TipStyleNode.[On]
        Me.utvObjects.Override = UltraTree_Override1
        Me.utvObjects.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToFill
        Me.utvObjects.SelectionBehavior = Infragistics.Win.UltraWinTree.SelectionBehavior.FullRow
        Me.utvObjects.Size = New System.Drawing.Size(266, 492)
        Me.utvObjects.TabIndex = 0
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 2)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.utvObjects)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel2)
        Me.SplitContainer1.Panel1MinSize = 100
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlRightSide)
        Me.SplitContainer1.Panel2MinSize = 140
        Me.SplitContainer1.Size = New System.Drawing.Size(869, 515)
        Me.SplitContainer1.SplitterDistance = 266
        Me.SplitContainer1.TabIndex = 1
        Me.SplitContainer1.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.txtFilter)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(266, 23)
        Me.Panel2.TabIndex = 1
        '
        'txtFilter
        '
        Appearance1.BackColor = System.Drawing.Color.Transparent
        Appearance1.Image = Global.Braretix.Network.Win.My.Resources.Resources.DeleteGray
        EditorButton1.Appearance = Appearance1
        EditorButton1.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        EditorButton1.Visible = False
        Me.txtFilter.ButtonsRight.Add(EditorButton1)
        Me.txtFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFilter.Location = New System.Drawing.Point(0, 0)
        Me.txtFilter.Margin = New System.Windows.Forms.Padding(0)
        Me.txtFilter.Name = "txtFilter"
        Me.txtFilter.NullText = "Type filter here"
        Appearance2.FontData.ItalicAsString = "True"
        Appearance2.ForeColor = System.Drawing.Color.DimGray
        Me.txtFilter.NullTextAppearance = Appearance2
        Me.txtFilter.Size = New System.Drawing.Size(266, 19)
        Me.txtFilter.TabIndex = 1
        Me.txtFilter.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.txtFilter.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'pnlRightSide
        '
        Me.pnlRightSide.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlRightSide.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRightSide.Location = New System.Drawing.Point(0, 0)
        Me.pnlRightSide.Name = "pnlRightSide"
        Me.pnlRightSide.Size = New System.Drawing.Size(599, 515)
        Me.pnlRightSide.TabIndex = 0
        '
        'ConfigureCustomEnumerations_Fill_Panel
        '
        Me.ConfigureCustomEnumerations_Fill_Panel.Controls.Add(Me.TableLayoutPanel1)
        Me.ConfigureCustomEnumerations_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ConfigureCustomEnumerations_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConfigureCustomEnumerations_Fill_Panel.Location = New System.Drawing.Point(0, 28)
        Me.ConfigureCustomEnumerations_Fill_Panel.Name = "ConfigureCustomEnumerations_Fill_Panel"
        Me.ConfigureCustomEnumerations_Fill_Panel.Padding = New System.Windows.Forms.Padding(8)
        Me.ConfigureCustomEnumerations_Fill_Panel.Size = New System.Drawing.Size(885, 565)
        Me.ConfigureCustomEnumerations_Fill_Panel.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.SplitContainer1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(8, 8)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(869, 549)
        Me.TableLayoutPanel1.TabIndex = 6
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 517)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(869, 32)
        Me.Panel1.TabIndex = 2
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Left
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 28)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Left"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 565)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 1
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.utmMain.LockToolbars = True
        Me.utmMain.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None
        Me.utmMain.SettingsKey = ""
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.ShowQuickCustomizeButton = False
        Me.utmMain.ShowShortcutsInToolTips = True
        Me.utmMain.ShowToolTips = False
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        StateButtonTool1.Checked = True
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool2, ButtonTool3, ButtonTool4, StateButtonTool1})
        UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.ShowToolTips = Infragistics.Win.DefaultableBoolean.[True]
        UltraToolbar1.Text = "Main"
        Me.utmMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        Me.utmMain.ToolbarSettings.FillEntireRow = Infragistics.Win.DefaultableBoolean.[True]
        PopupMenuTool1.SharedPropsInternal.Caption = "PopupMenuTool"
        Appearance3.Image = CType(resources.GetObject("Appearance3.Image"), Object)
        ButtonTool5.SharedPropsInternal.AppearancesSmall.Appearance = Appearance3
        ButtonTool5.SharedPropsInternal.Caption = "Collapse All"
        Appearance4.Image = CType(resources.GetObject("Appearance4.Image"), Object)
        ButtonTool6.SharedPropsInternal.AppearancesSmall.Appearance = Appearance4
        ButtonTool6.SharedPropsInternal.Caption = "Expand All"
        StateButtonTool2.Checked = True
        Appearance5.Image = CType(resources.GetObject("Appearance5.Image"), Object)
        StateButtonTool2.SharedPropsInternal.AppearancesSmall.Appearance = Appearance5
        StateButtonTool2.SharedPropsInternal.Caption = "Show/Hide Tree"
        StateButtonTool2.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F6
        Appearance6.Image = CType(resources.GetObject("Appearance6.Image"), Object)
        StateButtonTool3.SharedPropsInternal.AppearancesSmall.Appearance = Appearance6
        StateButtonTool3.SharedPropsInternal.Caption = "Search"
        Appearance7.Image = CType(resources.GetObject("Appearance7.Image"), Object)
        ButtonTool7.SharedPropsInternal.AppearancesSmall.Appearance = Appearance7
        ButtonTool7.SharedPropsInternal.Caption = "Go Back"
        ButtonTool7.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.AltLeftArrow
        Appearance8.Image = CType(resources.GetObject("Appearance8.Image"), Object)
        ButtonTool8.SharedPropsInternal.AppearancesSmall.Appearance = Appearance8
        ButtonTool8.SharedPropsInternal.Caption = "Go Forward"
        ButtonTool8.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.AltRightArrow
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool1, ButtonTool5, ButtonTool6, StateButtonTool2, StateButtonTool3, ButtonTool7, ButtonTool8})
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Right
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(885, 28)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Right"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 565)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Top
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Top"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(885, 28)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 593)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(885, 0)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        '
        'UltraToolTipManager
        '
        Me.UltraToolTipManager.ContainingControl = Me
        Me.UltraToolTipManager.InitialDelay = 600
        '
        'ObjectTreeDisplayer
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(885, 593)
        Me.Controls.Add(Me.ConfigureCustomEnumerations_Fill_Panel)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ObjectTreeDisplayer"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Resources Configurator"
        CType(Me.utvObjects, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.txtFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConfigureCustomEnumerations_Fill_Panel.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents btnCancel As System.Windows.Forms.Button
    Protected Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ConfigureCustomEnumerations_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents pnlRightSide As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Private WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Private WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents utvObjects As Infragistics.Win.UltraWinTree.UltraTree
    Private WithEvents UltraToolTipManager As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Private WithEvents txtFilter As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Private WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider

End Class
End Namespace
