Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TrendLogBaseForm
    Inherits Braretix.Network.Win.ObjectForm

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
        Dim RibbonTab1 As Infragistics.Win.UltraWinToolbars.RibbonTab = New Infragistics.Win.UltraWinToolbars.RibbonTab("Home")
        Dim RibbonGroup1 As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Zoom")
        Dim RibbonGroup2 As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("View")
        Dim RibbonGroup3 As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Style")
        Dim RibbonGroup4 As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Align")
        Dim RibbonTab2 As Infragistics.Win.UltraWinToolbars.RibbonTab = New Infragistics.Win.UltraWinToolbars.RibbonTab("Tools")
        Dim RibbonGroup5 As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Configuration")
        Dim RibbonGroup6 As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Data")
        Dim RibbonGroup7 As Infragistics.Win.UltraWinToolbars.RibbonGroup = New Infragistics.Win.UltraWinToolbars.RibbonGroup("Settings")
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("ToolBar")
        Dim UltraStatusPanel1 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel2 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel4 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Me.PanelTrendLog = New System.Windows.Forms.Panel()
        Me.TrendLogControl1 = New Braretix.Win.Graphics.TrendLog.TrendLogControl()
        Me.UltraButton1 = New Infragistics.Win.Misc.UltraButton()
        Me._PidMonitorForm_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._PidMonitorForm_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._PidMonitorForm_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._PidMonitorForm_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._PidMonitorFormUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._PidMonitorFormUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._PidMonitorFormUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._PidMonitorFormUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._PidMonitorFormAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
        Me.UltraStatusBar1 = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar()
        Me.PanelTrendLog.SuspendLayout()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraStatusBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTrendLog
        '
        Me.PanelTrendLog.Controls.Add(Me.TrendLogControl1)
        Me.PanelTrendLog.Controls.Add(Me.UltraButton1)
        Me.PanelTrendLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTrendLog.Location = New System.Drawing.Point(8, 176)
        Me.PanelTrendLog.Name = "PanelTrendLog"
        Me.PanelTrendLog.Size = New System.Drawing.Size(784, 386)
        Me.PanelTrendLog.TabIndex = 1
        '
        'TrendLogControl1
        '
        Me.TrendLogControl1.BackColor = System.Drawing.Color.Black
        Me.TrendLogControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TrendLogControl1.Location = New System.Drawing.Point(0, 0)
        Me.TrendLogControl1.Name = "TrendLogControl1"
        Me.TrendLogControl1.Size = New System.Drawing.Size(784, 386)
        Me.TrendLogControl1.TabIndex = 0
        Me.TrendLogControl1.Text = "TrendLogControl1"
        '
        'UltraButton1
        '
        Me.UltraButton1.Location = New System.Drawing.Point(396, 126)
        Me.UltraButton1.Name = "UltraButton1"
        Me.UltraButton1.Size = New System.Drawing.Size(75, 23)
        Me.UltraButton1.TabIndex = 1
        Me.UltraButton1.Text = "UltraButton1"
        '
        '_PidMonitorForm_Toolbars_Dock_Area_Left
        '
        Me._PidMonitorForm_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PidMonitorForm_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._PidMonitorForm_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._PidMonitorForm_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PidMonitorForm_Toolbars_Dock_Area_Left.InitialResizeAreaExtent = 8
        Me._PidMonitorForm_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 176)
        Me._PidMonitorForm_Toolbars_Dock_Area_Left.Name = "_PidMonitorForm_Toolbars_Dock_Area_Left"
        Me._PidMonitorForm_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(8, 386)
        Me._PidMonitorForm_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.UltraToolbarsManager1.LockToolbars = True
        Me.UltraToolbarsManager1.Office2007UICompatibility = False
        Me.UltraToolbarsManager1.Ribbon.FileMenuStyle = Infragistics.Win.UltraWinToolbars.FileMenuStyle.None
        RibbonGroup1.Caption = "Zoom"
        RibbonGroup2.Caption = "View"
        RibbonGroup3.Caption = "Style"
        RibbonGroup4.Caption = "Align"
        RibbonTab1.Caption = "Home"
        RibbonTab1.Groups.AddRange(New Infragistics.Win.UltraWinToolbars.RibbonGroup() {RibbonGroup1, RibbonGroup2, RibbonGroup3, RibbonGroup4})
        RibbonGroup5.Caption = "Configuration"
        RibbonGroup6.Caption = "Data"
        RibbonGroup7.Caption = "Settings"
        RibbonTab2.Caption = "Tools"
        RibbonTab2.Groups.AddRange(New Infragistics.Win.UltraWinToolbars.RibbonGroup() {RibbonGroup5, RibbonGroup6, RibbonGroup7})
        Me.UltraToolbarsManager1.Ribbon.NonInheritedRibbonTabs.AddRange(New Infragistics.Win.UltraWinToolbars.RibbonTab() {RibbonTab1, RibbonTab2})
        Me.UltraToolbarsManager1.Ribbon.QuickAccessToolbar.Visible = False
        Me.UltraToolbarsManager1.Ribbon.Visible = True
        Me.UltraToolbarsManager1.ShowFullMenusDelay = 500
        Me.UltraToolbarsManager1.ShowQuickCustomizeButton = False
        Me.UltraToolbarsManager1.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.Text = "ToolBar"
        Me.UltraToolbarsManager1.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        '
        '_PidMonitorForm_Toolbars_Dock_Area_Right
        '
        Me._PidMonitorForm_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PidMonitorForm_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._PidMonitorForm_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._PidMonitorForm_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PidMonitorForm_Toolbars_Dock_Area_Right.InitialResizeAreaExtent = 8
        Me._PidMonitorForm_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(792, 176)
        Me._PidMonitorForm_Toolbars_Dock_Area_Right.Name = "_PidMonitorForm_Toolbars_Dock_Area_Right"
        Me._PidMonitorForm_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(8, 386)
        Me._PidMonitorForm_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_PidMonitorForm_Toolbars_Dock_Area_Top
        '
        Me._PidMonitorForm_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PidMonitorForm_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._PidMonitorForm_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._PidMonitorForm_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PidMonitorForm_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._PidMonitorForm_Toolbars_Dock_Area_Top.Name = "_PidMonitorForm_Toolbars_Dock_Area_Top"
        Me._PidMonitorForm_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(800, 176)
        Me._PidMonitorForm_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_PidMonitorForm_Toolbars_Dock_Area_Bottom
        '
        Me._PidMonitorForm_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PidMonitorForm_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._PidMonitorForm_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._PidMonitorForm_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PidMonitorForm_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 562)
        Me._PidMonitorForm_Toolbars_Dock_Area_Bottom.Name = "_PidMonitorForm_Toolbars_Dock_Area_Bottom"
        Me._PidMonitorForm_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(800, 0)
        Me._PidMonitorForm_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraDockManager1
        '
        Me.UltraDockManager1.AnimationEnabled = False
        Me.UltraDockManager1.AnimationSpeed = Infragistics.Win.UltraWinDock.AnimationSpeed.VeryFast166Ms
        Me.UltraDockManager1.AutoHideDelay = 200
        Me.UltraDockManager1.CaptionStyle = Infragistics.Win.UltraWinDock.CaptionStyle.ButtonsVisible
        Me.UltraDockManager1.CompressUnpinnedTabs = False
        Me.UltraDockManager1.HostControl = Me
        Me.UltraDockManager1.WindowStyle = Infragistics.Win.UltraWinDock.WindowStyle.Office2010
        '
        '_PidMonitorFormUnpinnedTabAreaLeft
        '
        Me._PidMonitorFormUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._PidMonitorFormUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._PidMonitorFormUnpinnedTabAreaLeft.Location = New System.Drawing.Point(8, 176)
        Me._PidMonitorFormUnpinnedTabAreaLeft.Name = "_PidMonitorFormUnpinnedTabAreaLeft"
        Me._PidMonitorFormUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
        Me._PidMonitorFormUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 386)
        Me._PidMonitorFormUnpinnedTabAreaLeft.TabIndex = 15
        '
        '_PidMonitorFormUnpinnedTabAreaRight
        '
        Me._PidMonitorFormUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
        Me._PidMonitorFormUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._PidMonitorFormUnpinnedTabAreaRight.Location = New System.Drawing.Point(792, 176)
        Me._PidMonitorFormUnpinnedTabAreaRight.Name = "_PidMonitorFormUnpinnedTabAreaRight"
        Me._PidMonitorFormUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
        Me._PidMonitorFormUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 386)
        Me._PidMonitorFormUnpinnedTabAreaRight.TabIndex = 16
        '
        '_PidMonitorFormUnpinnedTabAreaTop
        '
        Me._PidMonitorFormUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me._PidMonitorFormUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._PidMonitorFormUnpinnedTabAreaTop.Location = New System.Drawing.Point(8, 176)
        Me._PidMonitorFormUnpinnedTabAreaTop.Name = "_PidMonitorFormUnpinnedTabAreaTop"
        Me._PidMonitorFormUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
        Me._PidMonitorFormUnpinnedTabAreaTop.Size = New System.Drawing.Size(784, 0)
        Me._PidMonitorFormUnpinnedTabAreaTop.TabIndex = 17
        '
        '_PidMonitorFormUnpinnedTabAreaBottom
        '
        Me._PidMonitorFormUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._PidMonitorFormUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._PidMonitorFormUnpinnedTabAreaBottom.Location = New System.Drawing.Point(8, 562)
        Me._PidMonitorFormUnpinnedTabAreaBottom.Name = "_PidMonitorFormUnpinnedTabAreaBottom"
        Me._PidMonitorFormUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
        Me._PidMonitorFormUnpinnedTabAreaBottom.Size = New System.Drawing.Size(784, 0)
        Me._PidMonitorFormUnpinnedTabAreaBottom.TabIndex = 18
        '
        '_PidMonitorFormAutoHideControl
        '
        Me._PidMonitorFormAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._PidMonitorFormAutoHideControl.Location = New System.Drawing.Point(394, 20)
        Me._PidMonitorFormAutoHideControl.Name = "_PidMonitorFormAutoHideControl"
        Me._PidMonitorFormAutoHideControl.Owner = Me.UltraDockManager1
        Me._PidMonitorFormAutoHideControl.Size = New System.Drawing.Size(320, 392)
        Me._PidMonitorFormAutoHideControl.TabIndex = 19
        '
        'UltraStatusBar1
        '
        Me.UltraStatusBar1.Location = New System.Drawing.Point(0, 562)
        Me.UltraStatusBar1.Name = "UltraStatusBar1"
        UltraStatusPanel1.Key = "Message"
        UltraStatusPanel1.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring
        UltraStatusPanel2.Key = "Device"
        UltraStatusPanel2.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel4.Key = "Time"
        UltraStatusPanel4.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel4.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Time
        Me.UltraStatusBar1.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {UltraStatusPanel1, UltraStatusPanel2, UltraStatusPanel4})
        Me.UltraStatusBar1.Size = New System.Drawing.Size(800, 23)
        Me.UltraStatusBar1.TabIndex = 24
        Me.UltraStatusBar1.Text = "UltraStatusBar1"
        Me.UltraStatusBar1.ViewStyle = Infragistics.Win.UltraWinStatusBar.ViewStyle.Office2007
        '
        'TrendLogBaseForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 585)
        Me.Controls.Add(Me._PidMonitorFormAutoHideControl)
        Me.Controls.Add(Me.PanelTrendLog)
        Me.Controls.Add(Me._PidMonitorFormUnpinnedTabAreaTop)
        Me.Controls.Add(Me._PidMonitorFormUnpinnedTabAreaBottom)
        Me.Controls.Add(Me._PidMonitorFormUnpinnedTabAreaRight)
        Me.Controls.Add(Me._PidMonitorFormUnpinnedTabAreaLeft)
        Me.Controls.Add(Me._PidMonitorForm_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._PidMonitorForm_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._PidMonitorForm_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me.UltraStatusBar1)
        Me.Controls.Add(Me._PidMonitorForm_Toolbars_Dock_Area_Top)
        Me.Name = "TrendLogBaseForm"
        Me.Text = "TrendLogForm"
        Me.PanelTrendLog.ResumeLayout(False)
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraStatusBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelTrendLog As System.Windows.Forms.Panel
    Friend WithEvents TrendLogControl1 As Braretix.Win.Graphics.TrendLog.TrendLogControl
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _PidMonitorForm_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PidMonitorForm_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PidMonitorForm_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PidMonitorForm_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents UltraButton1 As Infragistics.Win.Misc.UltraButton
    Friend WithEvents _PidMonitorFormAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
    Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
    Friend WithEvents _PidMonitorFormUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _PidMonitorFormUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _PidMonitorFormUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _PidMonitorFormUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Protected Friend WithEvents UltraStatusBar1 As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
End Class
End Namespace
