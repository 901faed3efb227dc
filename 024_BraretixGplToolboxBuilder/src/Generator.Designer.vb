<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Generator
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main")
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("File")
        Dim PopupMenuTool2 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Toolbox")
        Dim PopupMenuTool3 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Build")
        Dim PopupMenuTool4 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Help")
        Dim PopupMenuTool5 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("File")
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NewToolbox")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OpenToolboxProject")
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Close")
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Save")
        Dim ButtonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SaveAs")
        Dim ButtonTool6 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OpenToolboxFolder")
        Dim PopupMenuTool1a As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("MRUProjectItems")
        Dim ButtonTool7 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Quit")
        Dim ButtonTool13 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Quit")
        Dim PopupMenuTool6 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Build")
        Dim ButtonTool8 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("BuildToolbox")
        Dim ButtonTool9 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ShowBuildWindow")
        Dim ButtonTool10 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("BuildToolbox")
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ShowBuildWindow")
        Dim PopupMenuTool2a As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Toolbox")
        Dim ButtonTool3a As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddContainer")
        Dim ButtonTool4a As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddSnippet")
        Dim ButtonTool5a As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Remove")
        Dim ButtonTool6a As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim ButtonTool7a As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Properties")
        Dim ButtonTool1a As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddContainer")
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool2a As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddSnippet")
        Dim Appearance1a As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool3b As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Remove")
        Dim Appearance2a As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool4b As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Properties")
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool7b As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NewToolbox")
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool3c As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Close")
        Dim ButtonTool4c As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OpenToolboxProject")
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool8a As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Save")
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim PopupMenuTool7 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("MRUProjectItems")
        Dim ButtonTool9a As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SaveAs")
        Dim ButtonTool10a As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim ButtonTool5b As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OpenToolboxFolder")
        Dim PopupMenuTool1b As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Help")
        Dim ButtonTool6b As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Contents")
        Dim ButtonTool11a As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Contents")
        Dim Appearance3a As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool12a As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClearText")
        Dim PopupMenuTool8 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("RichText")
        Dim ButtonTool14 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClearText")
        Dim DockAreaPane1 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedBottom, New System.Guid("c2ee6cd3-edca-4ece-8697-d9a3639a34b8"))
        Dim DockableControlPane3 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("6f61fca5-4bd6-4510-be69-cfc72cb7a3bf"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("c2ee6cd3-edca-4ece-8697-d9a3639a34b8"), -1)
        Dim Appearance29 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Generator))
        Me.pnlBuild = New System.Windows.Forms.Panel()
        Me.rtbBuildOutput = New System.Windows.Forms.RichTextBox()
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager()
        Me.utvToolbox = New Infragistics.Win.UltraWinTree.UltraTree()
        Me._Generator_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._Generator_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._Generator_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._Generator_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.usbMain = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar()
        Me.udmMain = New Infragistics.Win.UltraWinDock.UltraDockManager()
        Me._GeneratorUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._GeneratorUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._GeneratorUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._GeneratorUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._GeneratorAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
        Me.DockableWindow1 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.WindowDockingArea1 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.uExp = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar()
        Me.pgProperties = New System.Windows.Forms.PropertyGrid()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.pnlBuild.SuspendLayout()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utvToolbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._GeneratorAutoHideControl.SuspendLayout()
        Me.DockableWindow1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.uExp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlBuild
        '
        Me.pnlBuild.Controls.Add(Me.rtbBuildOutput)
        Me.pnlBuild.Location = New System.Drawing.Point(0, 18)
        Me.pnlBuild.Name = "pnlBuild"
        Me.pnlBuild.Size = New System.Drawing.Size(677, 215)
        Me.pnlBuild.TabIndex = 19
        '
        'rtbBuildOutput
        '
        Me.utmMain.SetContextMenuUltra(Me.rtbBuildOutput, "RichText")
        Me.rtbBuildOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbBuildOutput.Location = New System.Drawing.Point(0, 0)
        Me.rtbBuildOutput.Name = "rtbBuildOutput"
        Me.rtbBuildOutput.Size = New System.Drawing.Size(677, 215)
        Me.rtbBuildOutput.TabIndex = 8
        Me.rtbBuildOutput.Text = ""
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 1
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.FloatingLocation = New System.Drawing.Point(271, 351)
        UltraToolbar1.FloatingSize = New System.Drawing.Size(149, 40)
        UltraToolbar1.IsMainMenuBar = True
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool1, PopupMenuTool2, PopupMenuTool3, PopupMenuTool4})
        UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.GrabHandleStyle = CType(5, Infragistics.Win.UltraWinToolbars.GrabHandleStyle)
        UltraToolbar1.Text = "Main"
        Me.utmMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        PopupMenuTool5.SharedPropsInternal.Caption = "&File"
        ButtonTool4.InstanceProps.IsFirstInGroup = True
        ButtonTool6.InstanceProps.IsFirstInGroup = True
        ButtonTool7.InstanceProps.IsFirstInGroup = True
        PopupMenuTool5.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool2, ButtonTool3, ButtonTool4, ButtonTool5, ButtonTool6, PopupMenuTool1a, ButtonTool7})
        ButtonTool13.SharedPropsInternal.Caption = "&Quit"
        PopupMenuTool6.SharedPropsInternal.Caption = "Build"
        PopupMenuTool6.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool8, ButtonTool9})
        Appearance2.Image = CType(resources.GetObject("Appearance2.Image"), Object)
        ButtonTool10.SharedPropsInternal.AppearancesSmall.Appearance = Appearance2
        ButtonTool10.SharedPropsInternal.Caption = "&Build Toolbox"
        ButtonTool10.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F5
        ButtonTool11.SharedPropsInternal.Caption = "Show Build &Output"
        PopupMenuTool2a.SharedPropsInternal.Caption = "&Toolbox"
        ButtonTool5a.InstanceProps.IsFirstInGroup = True
        PopupMenuTool2a.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool3a, ButtonTool4a, ButtonTool5a, ButtonTool6a, ButtonTool7a})
        Appearance1.Image = My.Resources.Resources.NewGroup
        ButtonTool1a.SharedPropsInternal.AppearancesSmall.Appearance = Appearance1
        ButtonTool1a.SharedPropsInternal.Caption = "Add New &Group"
        Appearance1a.Image = My.Resources.Resources.Snipet
        ButtonTool2a.SharedPropsInternal.AppearancesSmall.Appearance = Appearance1a
        ButtonTool2a.SharedPropsInternal.Caption = "Add New &Snippet..."
        Appearance2a.Image = My.Resources.Resources.Remove
        ButtonTool3b.SharedPropsInternal.AppearancesSmall.Appearance = Appearance2a
        ButtonTool3b.SharedPropsInternal.Caption = "&Delete"
        Appearance3.Image = My.Resources.Resources.Properties
        ButtonTool4b.SharedPropsInternal.AppearancesSmall.Appearance = Appearance3
        ButtonTool4b.SharedPropsInternal.Caption = "&Properties"
        ButtonTool4b.SharedPropsInternal.Visible = False
        Appearance9.Image = My.Resources.Resources.NewToolbox
        ButtonTool7b.SharedPropsInternal.AppearancesSmall.Appearance = Appearance9
        ButtonTool7b.SharedPropsInternal.Caption = "New Toolbox"
        ButtonTool3c.SharedPropsInternal.Caption = "&Close"
        Appearance10.Image = My.Resources.Resources.Open
        ButtonTool4c.SharedPropsInternal.AppearancesSmall.Appearance = Appearance10
        ButtonTool4c.SharedPropsInternal.Caption = "&Open Toolbox Project..."
        Appearance11.Image = My.Resources.Resources.Save
        ButtonTool8a.SharedPropsInternal.AppearancesSmall.Appearance = Appearance11
        ButtonTool8a.SharedPropsInternal.Caption = "Save"
        ButtonTool8a.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        PopupMenuTool7.SharedPropsInternal.Caption = "Recent Toolbox Projects"
        ButtonTool9a.SharedPropsInternal.Caption = "Save As..."
        ButtonTool10a.SharedPropsInternal.Caption = "&Rename"
        ButtonTool5b.SharedPropsInternal.Caption = "Open Toolbox &Folder..."
        PopupMenuTool1b.SharedPropsInternal.Caption = "Help"
        PopupMenuTool1b.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool6b})
        Appearance3a.Image = CType(resources.GetObject("Appearance10.Image"), Object)
        ButtonTool11a.SharedPropsInternal.AppearancesSmall.Appearance = Appearance3a
        ButtonTool11a.SharedPropsInternal.Caption = "Contents..."
        ButtonTool11a.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F1
        ButtonTool12a.SharedPropsInternal.Caption = "Clear Text"
        PopupMenuTool8.SharedPropsInternal.Caption = "RichText"
        PopupMenuTool8.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool14})
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool5, ButtonTool13, PopupMenuTool6, ButtonTool10, ButtonTool11, PopupMenuTool2a, ButtonTool1a, ButtonTool2a, ButtonTool3b, ButtonTool4b, ButtonTool7b, ButtonTool3c, ButtonTool4c, ButtonTool8a, PopupMenuTool7, ButtonTool9a, ButtonTool10a, ButtonTool5b, PopupMenuTool1b, ButtonTool11a, ButtonTool12a, PopupMenuTool8})
        '
        'utvToolbox
        '
        Me.utvToolbox.AllowDrop = True
        Me.utmMain.SetContextMenuUltra(Me.utvToolbox, "Toolbox")
        Me.utvToolbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utvToolbox.Location = New System.Drawing.Point(0, 0)
        Me.utvToolbox.Name = "utvToolbox"
        Me.utvToolbox.Size = New System.Drawing.Size(227, 303)
        Me.utvToolbox.TabIndex = 28
        '
        '_Generator_Toolbars_Dock_Area_Left
        '
        Me._Generator_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._Generator_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._Generator_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._Generator_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Generator_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 22)
        Me._Generator_Toolbars_Dock_Area_Left.Name = "_Generator_Toolbars_Dock_Area_Left"
        Me._Generator_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 477)
        Me._Generator_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        '_Generator_Toolbars_Dock_Area_Right
        '
        Me._Generator_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._Generator_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._Generator_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._Generator_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Generator_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(677, 22)
        Me._Generator_Toolbars_Dock_Area_Right.Name = "_Generator_Toolbars_Dock_Area_Right"
        Me._Generator_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 477)
        Me._Generator_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        '
        '_Generator_Toolbars_Dock_Area_Top
        '
        Me._Generator_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._Generator_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._Generator_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._Generator_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Generator_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._Generator_Toolbars_Dock_Area_Top.Name = "_Generator_Toolbars_Dock_Area_Top"
        Me._Generator_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(677, 22)
        Me._Generator_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        '
        '_Generator_Toolbars_Dock_Area_Bottom
        '
        Me._Generator_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._Generator_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._Generator_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._Generator_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Generator_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 499)
        Me._Generator_Toolbars_Dock_Area_Bottom.Name = "_Generator_Toolbars_Dock_Area_Bottom"
        Me._Generator_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(677, 0)
        Me._Generator_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        'usbMain
        '
        Me.usbMain.Location = New System.Drawing.Point(0, 499)
        Me.usbMain.Name = "usbMain"
        Me.usbMain.Size = New System.Drawing.Size(677, 23)
        Me.usbMain.TabIndex = 6
        Me.usbMain.ViewStyle = CType(4, Infragistics.Win.UltraWinStatusBar.ViewStyle)
        '
        'udmMain
        '
        DockableControlPane3.Control = Me.pnlBuild
        DockableControlPane3.FlyoutSize = New System.Drawing.Size(-1, 233)
        DockableControlPane3.OriginalControlBounds = New System.Drawing.Rectangle(263, 155, 200, 100)
        DockableControlPane3.Pinned = False
        Appearance29.Image = CType(resources.GetObject("Appearance1.Image"), Object)
        DockableControlPane3.Settings.TabAppearance = Appearance29
        DockableControlPane3.Size = New System.Drawing.Size(100, 100)
        DockableControlPane3.Text = "Build Output"
        DockAreaPane1.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane3})
        DockAreaPane1.Size = New System.Drawing.Size(677, 147)
        Me.udmMain.DockAreas.AddRange(New Infragistics.Win.UltraWinDock.DockAreaPane() {DockAreaPane1})
        Me.udmMain.HostControl = Me
        Me.udmMain.WindowStyle = CType(6, Infragistics.Win.UltraWinDock.WindowStyle)
        '
        '_GeneratorUnpinnedTabAreaLeft
        '
        Me._GeneratorUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._GeneratorUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._GeneratorUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 22)
        Me._GeneratorUnpinnedTabAreaLeft.Name = "_GeneratorUnpinnedTabAreaLeft"
        Me._GeneratorUnpinnedTabAreaLeft.Owner = Me.udmMain
        Me._GeneratorUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 477)
        Me._GeneratorUnpinnedTabAreaLeft.TabIndex = 8
        '
        '_GeneratorUnpinnedTabAreaRight
        '
        Me._GeneratorUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
        Me._GeneratorUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._GeneratorUnpinnedTabAreaRight.Location = New System.Drawing.Point(677, 22)
        Me._GeneratorUnpinnedTabAreaRight.Name = "_GeneratorUnpinnedTabAreaRight"
        Me._GeneratorUnpinnedTabAreaRight.Owner = Me.udmMain
        Me._GeneratorUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 477)
        Me._GeneratorUnpinnedTabAreaRight.TabIndex = 9
        '
        '_GeneratorUnpinnedTabAreaTop
        '
        Me._GeneratorUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me._GeneratorUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._GeneratorUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 22)
        Me._GeneratorUnpinnedTabAreaTop.Name = "_GeneratorUnpinnedTabAreaTop"
        Me._GeneratorUnpinnedTabAreaTop.Owner = Me.udmMain
        Me._GeneratorUnpinnedTabAreaTop.Size = New System.Drawing.Size(677, 0)
        Me._GeneratorUnpinnedTabAreaTop.TabIndex = 10
        '
        '_GeneratorUnpinnedTabAreaBottom
        '
        Me._GeneratorUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._GeneratorUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._GeneratorUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 478)
        Me._GeneratorUnpinnedTabAreaBottom.Name = "_GeneratorUnpinnedTabAreaBottom"
        Me._GeneratorUnpinnedTabAreaBottom.Owner = Me.udmMain
        Me._GeneratorUnpinnedTabAreaBottom.Size = New System.Drawing.Size(677, 21)
        Me._GeneratorUnpinnedTabAreaBottom.TabIndex = 11
        '
        '_GeneratorAutoHideControl
        '
        Me._GeneratorAutoHideControl.Controls.Add(Me.DockableWindow1)
        Me._GeneratorAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._GeneratorAutoHideControl.Location = New System.Drawing.Point(0, 460)
        Me._GeneratorAutoHideControl.Name = "_GeneratorAutoHideControl"
        Me._GeneratorAutoHideControl.Owner = Me.udmMain
        Me._GeneratorAutoHideControl.Size = New System.Drawing.Size(677, 18)
        Me._GeneratorAutoHideControl.TabIndex = 12
        '
        'DockableWindow1
        '
        Me.DockableWindow1.Controls.Add(Me.pnlBuild)
        Me.DockableWindow1.Location = New System.Drawing.Point(0, 5)
        Me.DockableWindow1.Name = "DockableWindow1"
        Me.DockableWindow1.Owner = Me.udmMain
        Me.DockableWindow1.Size = New System.Drawing.Size(677, 233)
        Me.DockableWindow1.TabIndex = 34
        '
        'WindowDockingArea1
        '
        Me.WindowDockingArea1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WindowDockingArea1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WindowDockingArea1.Location = New System.Drawing.Point(0, 326)
        Me.WindowDockingArea1.Name = "WindowDockingArea1"
        Me.WindowDockingArea1.Owner = Me.udmMain
        Me.WindowDockingArea1.Size = New System.Drawing.Size(677, 152)
        Me.WindowDockingArea1.TabIndex = 20
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 22)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.pgProperties)
        Me.SplitContainer1.Size = New System.Drawing.Size(677, 456)
        Me.SplitContainer1.SplitterDistance = 227
        Me.SplitContainer1.TabIndex = 28
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.utvToolbox)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.uExp)
        Me.SplitContainer2.Size = New System.Drawing.Size(227, 456)
        Me.SplitContainer2.SplitterDistance = 303
        Me.SplitContainer2.TabIndex = 30
        '
        'uExp
        '
        Me.uExp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uExp.ItemSettings.Style = CType(1, Infragistics.Win.UltraWinExplorerBar.ItemStyle)
        Me.uExp.Location = New System.Drawing.Point(0, 0)
        Me.uExp.Name = "uExp"
        Me.uExp.Size = New System.Drawing.Size(227, 149)
        Me.uExp.Style = Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarStyle.VisualStudio2005Toolbox
        Me.uExp.TabIndex = 29
        Me.uExp.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'pgProperties
        '
        Me.pgProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgProperties.Location = New System.Drawing.Point(0, 0)
        Me.pgProperties.Name = "pgProperties"
        Me.pgProperties.Size = New System.Drawing.Size(446, 456)
        Me.pgProperties.TabIndex = 28
        '
        'Generator
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 522)
        Me.Controls.Add(Me._GeneratorAutoHideControl)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.WindowDockingArea1)
        Me.Controls.Add(Me._GeneratorUnpinnedTabAreaTop)
        Me.Controls.Add(Me._GeneratorUnpinnedTabAreaBottom)
        Me.Controls.Add(Me._GeneratorUnpinnedTabAreaLeft)
        Me.Controls.Add(Me._GeneratorUnpinnedTabAreaRight)
        Me.Controls.Add(Me._Generator_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._Generator_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._Generator_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._Generator_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me.usbMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "Generator"
        Me.Tag = "Toolbox Builder"
        Me.Text = "Toolbox Builder"
        Me.pnlBuild.ResumeLayout(False)
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utvToolbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udmMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me._GeneratorAutoHideControl.ResumeLayout(False)
        Me.DockableWindow1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        CType(Me.uExp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _GeneratorAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
    Friend WithEvents udmMain As Infragistics.Win.UltraWinDock.UltraDockManager
    Friend WithEvents _GeneratorUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _GeneratorUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _GeneratorUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _GeneratorUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _Generator_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _Generator_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _Generator_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _Generator_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents usbMain As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
    Friend WithEvents DockableWindow1 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents pnlBuild As System.Windows.Forms.Panel
    Friend WithEvents rtbBuildOutput As System.Windows.Forms.RichTextBox
    Friend WithEvents WindowDockingArea1 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents utvToolbox As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents pgProperties As System.Windows.Forms.PropertyGrid
    Friend WithEvents uExp As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
