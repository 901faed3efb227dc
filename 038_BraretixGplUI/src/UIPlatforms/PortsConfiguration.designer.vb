Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinEditors
Namespace UIPlatforms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PortsConfiguration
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
        Me.components = New System.ComponentModel.Container
        Dim EditorButton1 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim EditorButton2 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main")
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CheckAll")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("UncheckAll")
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("MoveUp")
        Dim ButtonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("MoveDown")
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Format")
        Dim ButtonTool6 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim ButtonTool7 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("MoveUp")
        Dim ButtonTool8 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("MoveDown")
        Dim PopupMenuTool2 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Format")
        Dim LabelTool1 As Infragistics.Win.UltraWinToolbars.LabelTool = New Infragistics.Win.UltraWinToolbars.LabelTool("FavoriteFormatsLabel")
        Dim ListTool1 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("FavoriteFormatList")
        Dim ButtonTool9 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddToFavoriteFormats")
        Dim ButtonTool10 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ManageFavoriteFormats")
        Dim LabelTool2 As Infragistics.Win.UltraWinToolbars.LabelTool = New Infragistics.Win.UltraWinToolbars.LabelTool("RecentFormatsLabel")
        Dim ListTool2 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("RecentFormatList")
        Dim ButtonTool11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClearList")
        Dim ButtonTool12 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CreateNewFormat")
        Dim ButtonTool13 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClearFormat")
        Dim ListTool3 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("RecentFormatList")
        Dim ButtonTool14 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CreateNewFormat")
        Dim ButtonTool15 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClearList")
        Dim ButtonTool16 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClearFormat")
        Dim ButtonTool17 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CheckAll")
        Dim ButtonTool18 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("UncheckAll")
        Dim ListTool4 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("FavoriteFormatList")
        Dim LabelTool3 As Infragistics.Win.UltraWinToolbars.LabelTool = New Infragistics.Win.UltraWinToolbars.LabelTool("FavoriteFormatsLabel")
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim LabelTool4 As Infragistics.Win.UltraWinToolbars.LabelTool = New Infragistics.Win.UltraWinToolbars.LabelTool("RecentFormatsLabel")
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool19 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddToFavoriteFormats")
        Dim ButtonTool20 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ManageFavoriteFormats")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PortsConfiguration))
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.UltraDropDownButton1 = New Infragistics.Win.Misc.UltraDropDownButton
        Me.ReorderPorts_Fill_Panel = New System.Windows.Forms.Panel
        Me.lvwOutputs = New Braretix.Win.Controls.ListView
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.lvwInputs = New Braretix.Win.Controls.ListView
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.m_OutputSearchBox = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.m_InputSearchBox = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me._ReorderPorts_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._ReorderPorts_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._ReorderPorts_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._ReorderPorts_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider
        Me.Panel2.SuspendLayout()
        Me.ReorderPorts_Fill_Panel.SuspendLayout()
        CType(Me.m_OutputSearchBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.m_InputSearchBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(321, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(47, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Outputs:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Inputs:"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 371)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(674, 45)
        Me.Panel2.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(508, 10)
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
        Me.btnCancel.Location = New System.Drawing.Point(589, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'UltraDropDownButton1
        '
        Me.UltraDropDownButton1.Location = New System.Drawing.Point(0, 0)
        Me.UltraDropDownButton1.Name = "UltraDropDownButton1"
        Me.UltraDropDownButton1.Size = New System.Drawing.Size(144, 28)
        Me.UltraDropDownButton1.TabIndex = 0
        '
        'ReorderPorts_Fill_Panel
        '
        Me.ReorderPorts_Fill_Panel.AutoSize = True
        Me.ReorderPorts_Fill_Panel.Controls.Add(Me.lvwOutputs)
        Me.ReorderPorts_Fill_Panel.Controls.Add(Me.lvwInputs)
        Me.ReorderPorts_Fill_Panel.Controls.Add(Me.m_OutputSearchBox)
        Me.ReorderPorts_Fill_Panel.Controls.Add(Me.m_InputSearchBox)
        Me.ReorderPorts_Fill_Panel.Controls.Add(Me.Panel2)
        Me.ReorderPorts_Fill_Panel.Controls.Add(Me.Label3)
        Me.ReorderPorts_Fill_Panel.Controls.Add(Me.Label2)
        Me.ReorderPorts_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ReorderPorts_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReorderPorts_Fill_Panel.Location = New System.Drawing.Point(0, 28)
        Me.ReorderPorts_Fill_Panel.Name = "ReorderPorts_Fill_Panel"
        Me.ReorderPorts_Fill_Panel.Size = New System.Drawing.Size(674, 416)
        Me.ReorderPorts_Fill_Panel.TabIndex = 0
        '
        'lvwOutputs
        '
        Me.lvwOutputs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwOutputs.AutoCheck = False
        Me.lvwOutputs.AutoSizeColumns = False
        Me.lvwOutputs.CheckBoxes = True
        Me.lvwOutputs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2, Me.ColumnHeader3})
        Me.utmMain.SetContextMenuUltra(Me.lvwOutputs, "Format")
        Me.lvwOutputs.FullRowSelect = True
        Me.lvwOutputs.HideSelection = False
        Me.lvwOutputs.LabelEdit = True
        Me.lvwOutputs.Location = New System.Drawing.Point(324, 32)
        Me.lvwOutputs.Name = "lvwOutputs"
        Me.lvwOutputs.Size = New System.Drawing.Size(329, 338)
        Me.lvwOutputs.TabIndex = 13
        Me.lvwOutputs.UseCompatibleStateImageBehavior = False
        Me.lvwOutputs.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Name"
        Me.ColumnHeader2.Width = 116
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Format"
        Me.ColumnHeader3.Width = 192
        '
        'lvwInputs
        '
        Me.lvwInputs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lvwInputs.AutoCheck = False
        Me.lvwInputs.AutoSizeColumns = False
        Me.lvwInputs.CheckBoxes = True
        Me.lvwInputs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvwInputs.FullRowSelect = True
        Me.lvwInputs.HideSelection = False
        Me.lvwInputs.LabelEdit = True
        Me.lvwInputs.Location = New System.Drawing.Point(15, 32)
        Me.lvwInputs.Name = "lvwInputs"
        Me.lvwInputs.Size = New System.Drawing.Size(265, 338)
        Me.lvwInputs.TabIndex = 12
        Me.lvwInputs.UseCompatibleStateImageBehavior = False
        Me.lvwInputs.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Name"
        Me.ColumnHeader1.Width = 234
        '
        'm_OutputSearchBox
        '
        Me.m_OutputSearchBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance1.AlphaLevel = CType(255, Short)
        Appearance1.BackColor = System.Drawing.Color.Transparent
        Appearance1.Image = My.Resources.Graphics.ApplicationImages.DeleteGray
        EditorButton1.Appearance = Appearance1
        EditorButton1.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        EditorButton1.Visible = False
        Me.m_OutputSearchBox.ButtonsRight.Add(EditorButton1)
        Me.m_OutputSearchBox.Location = New System.Drawing.Point(375, 6)
        Me.m_OutputSearchBox.Name = "m_OutputSearchBox"
        Me.m_OutputSearchBox.NullText = "Search In Output Ports"
        Appearance3.FontData.ItalicAsString = "True"
        Appearance3.FontData.StrikeoutAsString = "False"
        Appearance3.ForeColor = System.Drawing.Color.DimGray
        Me.m_OutputSearchBox.NullTextAppearance = Appearance3
        Me.m_OutputSearchBox.Size = New System.Drawing.Size(278, 19)
        Me.m_OutputSearchBox.TabIndex = 11
        Me.m_OutputSearchBox.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.m_OutputSearchBox.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'm_InputSearchBox
        '
        Appearance2.AlphaLevel = CType(255, Short)
        Appearance2.BackColor = System.Drawing.Color.Transparent
        Appearance2.Image = My.Resources.Graphics.ApplicationImages.DeleteGray
        EditorButton2.Appearance = Appearance2
        EditorButton2.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        EditorButton2.Visible = False
        Me.m_InputSearchBox.ButtonsRight.Add(EditorButton2)
        Me.m_InputSearchBox.Location = New System.Drawing.Point(58, 7)
        Me.m_InputSearchBox.Name = "m_InputSearchBox"
        Me.m_InputSearchBox.NullText = "Search In Input Ports"
        Appearance4.FontData.ItalicAsString = "True"
        Appearance4.ForeColor = System.Drawing.Color.DimGray
        Me.m_InputSearchBox.NullTextAppearance = Appearance4
        Me.m_InputSearchBox.Size = New System.Drawing.Size(222, 19)
        Me.m_InputSearchBox.TabIndex = 10
        Me.m_InputSearchBox.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.m_InputSearchBox.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        '_ReorderPorts_Toolbars_Dock_Area_Left
        '
        Me._ReorderPorts_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ReorderPorts_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ReorderPorts_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._ReorderPorts_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ReorderPorts_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 28)
        Me._ReorderPorts_Toolbars_Dock_Area_Left.Name = "_ReorderPorts_Toolbars_Dock_Area_Left"
        Me._ReorderPorts_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 416)
        Me._ReorderPorts_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 1
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.utmMain.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.ShowQuickCustomizeButton = False
        Me.utmMain.ShowToolTips = False
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        ButtonTool1.InstanceProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
        ButtonTool2.InstanceProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool2, ButtonTool3, ButtonTool4, ButtonTool5, PopupMenuTool1})
        UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.ToolDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars
        UltraToolbar1.Text = "Main"
        Me.utmMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        ButtonTool6.SharedPropsInternal.Caption = "Rename"
        ButtonTool6.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F2
        ButtonTool7.SharedPropsInternal.Caption = "Move Up"
        ButtonTool8.SharedPropsInternal.Caption = "Move Down"
        PopupMenuTool2.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented
        PopupMenuTool2.SharedPropsInternal.Caption = "Format"
        ListTool1.InstanceProps.IsFirstInGroup = False
        ButtonTool9.InstanceProps.IsFirstInGroup = True
        ListTool2.InstanceProps.IsFirstInGroup = False
        ButtonTool11.InstanceProps.IsFirstInGroup = True
        ButtonTool12.InstanceProps.IsFirstInGroup = True
        PopupMenuTool2.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {LabelTool1, ListTool1, ButtonTool9, ButtonTool10, LabelTool2, ListTool2, ButtonTool11, ButtonTool12, ButtonTool13})
        ListTool3.DisplayCheckmark = False
        ListTool3.MaxItemsToDisplay = 10
        ListTool3.SharedPropsInternal.Caption = "ListTool1"
        ButtonTool14.SharedPropsInternal.Caption = "Edit..."
        ButtonTool15.SharedPropsInternal.Caption = "Clear Recent List"
        ButtonTool16.SharedPropsInternal.Caption = "Clear Format"
        ButtonTool17.SharedPropsInternal.Caption = "Check All"
        ButtonTool18.SharedPropsInternal.Caption = "Uncheck All"
        ListTool4.DisplayCheckmark = False
        ListTool4.SharedPropsInternal.Caption = "ListTool2"
        Appearance7.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Appearance7.FontData.BoldAsString = "True"
        Appearance7.ForeColor = System.Drawing.Color.RoyalBlue
        Appearance7.TextHAlignAsString = "Center"
        LabelTool3.SharedPropsInternal.AppearancesSmall.AppearanceOnMenu = Appearance7
        LabelTool3.SharedPropsInternal.Caption = "Favorite Formats"
        LabelTool3.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
        Appearance8.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Appearance8.FontData.BoldAsString = "True"
        Appearance8.ForeColor = System.Drawing.Color.RoyalBlue
        Appearance8.TextHAlignAsString = "Center"
        LabelTool4.SharedPropsInternal.AppearancesSmall.AppearanceOnMenu = Appearance8
        LabelTool4.SharedPropsInternal.Caption = "Recent Formats"
        ButtonTool19.SharedPropsInternal.Caption = "Add to Favorites"
        ButtonTool20.SharedPropsInternal.Caption = "Manage Favorites..."
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool6, ButtonTool7, ButtonTool8, PopupMenuTool2, ListTool3, ButtonTool14, ButtonTool15, ButtonTool16, ButtonTool17, ButtonTool18, ListTool4, LabelTool3, LabelTool4, ButtonTool19, ButtonTool20})
        '
        '_ReorderPorts_Toolbars_Dock_Area_Right
        '
        Me._ReorderPorts_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ReorderPorts_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ReorderPorts_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._ReorderPorts_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ReorderPorts_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(674, 28)
        Me._ReorderPorts_Toolbars_Dock_Area_Right.Name = "_ReorderPorts_Toolbars_Dock_Area_Right"
        Me._ReorderPorts_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 416)
        Me._ReorderPorts_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        '
        '_ReorderPorts_Toolbars_Dock_Area_Top
        '
        Me._ReorderPorts_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ReorderPorts_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ReorderPorts_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._ReorderPorts_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ReorderPorts_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._ReorderPorts_Toolbars_Dock_Area_Top.Name = "_ReorderPorts_Toolbars_Dock_Area_Top"
        Me._ReorderPorts_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(674, 28)
        Me._ReorderPorts_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        '
        '_ReorderPorts_Toolbars_Dock_Area_Bottom
        '
        Me._ReorderPorts_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ReorderPorts_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ReorderPorts_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._ReorderPorts_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ReorderPorts_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 444)
        Me._ReorderPorts_Toolbars_Dock_Area_Bottom.Name = "_ReorderPorts_Toolbars_Dock_Area_Bottom"
        Me._ReorderPorts_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(674, 0)
        Me._ReorderPorts_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'PortsConfiguration
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(674, 444)
        Me.Controls.Add(Me.ReorderPorts_Fill_Panel)
        Me.Controls.Add(Me._ReorderPorts_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._ReorderPorts_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._ReorderPorts_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._ReorderPorts_Toolbars_Dock_Area_Top)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "75")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(680, 472)
        Me.Name = "PortsConfiguration"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configure Ports"
        Me.Panel2.ResumeLayout(False)
        Me.ReorderPorts_Fill_Panel.ResumeLayout(False)
        Me.ReorderPorts_Fill_Panel.PerformLayout()
        CType(Me.m_OutputSearchBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.m_InputSearchBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents UltraDropDownButton1 As UltraDropDownButton
    Friend WithEvents utmMain As UltraToolbarsManager
    Friend WithEvents ReorderPorts_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _ReorderPorts_Toolbars_Dock_Area_Left As UltraToolbarsDockArea
    Friend WithEvents _ReorderPorts_Toolbars_Dock_Area_Right As UltraToolbarsDockArea
    Friend WithEvents _ReorderPorts_Toolbars_Dock_Area_Top As UltraToolbarsDockArea
    Friend WithEvents _ReorderPorts_Toolbars_Dock_Area_Bottom As UltraToolbarsDockArea
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents m_OutputSearchBox As UltraTextEditor
    Friend WithEvents m_InputSearchBox As UltraTextEditor
    Friend WithEvents lvwOutputs As Braretix.Win.Controls.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvwInputs As Braretix.Win.Controls.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader

End Class
End Namespace
