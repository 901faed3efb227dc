Namespace Panes
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WatchListViewer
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
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main")
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("GoToSource")
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("GoToSource")
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me.UserControl1_Fill_Panel = New System.Windows.Forms.Panel()
        Me.lvwPoints = New Braretix.Win.Controls.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._UserControl1_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._UserControl1_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._UserControl1_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._UserControl1_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UserControl1_Fill_Panel.SuspendLayout()
        Me.SuspendLayout()
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 1
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool2})
        UltraToolbar1.Text = "Main"
        Me.utmMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        ButtonTool3.SharedProps.Caption = "Go To Source"
        ButtonTool3.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
        ButtonTool4.SharedProps.Caption = "Delete"
        ButtonTool4.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool3, ButtonTool4})
        '
        'UserControl1_Fill_Panel
        '
        Me.UserControl1_Fill_Panel.Controls.Add(Me.lvwPoints)
        Me.UserControl1_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.UserControl1_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UserControl1_Fill_Panel.Location = New System.Drawing.Point(0, 26)
        Me.UserControl1_Fill_Panel.Name = "UserControl1_Fill_Panel"
        Me.UserControl1_Fill_Panel.Size = New System.Drawing.Size(807, 264)
        Me.UserControl1_Fill_Panel.TabIndex = 0
        '
        'lvwPoints
        '
        Me.lvwPoints.AutoSortColumns = True
        Me.lvwPoints.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lvwPoints.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwPoints.FullRowSelect = True
        Me.lvwPoints.HideSelection = False
        Me.lvwPoints.LabelEdit = True
        Me.lvwPoints.Location = New System.Drawing.Point(0, 0)
        Me.lvwPoints.Name = "lvwPoints"
        Me.lvwPoints.Size = New System.Drawing.Size(807, 264)
        Me.lvwPoints.TabIndex = 1
        Me.lvwPoints.UseCompatibleStateImageBehavior = False
        Me.lvwPoints.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Variable Name"
        Me.ColumnHeader1.Width = 280
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Value"
        Me.ColumnHeader2.Width = 228
        '
        '_UserControl1_Toolbars_Dock_Area_Left
        '
        Me._UserControl1_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._UserControl1_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._UserControl1_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._UserControl1_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._UserControl1_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 26)
        Me._UserControl1_Toolbars_Dock_Area_Left.Name = "_UserControl1_Toolbars_Dock_Area_Left"
        Me._UserControl1_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 264)
        Me._UserControl1_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        '_UserControl1_Toolbars_Dock_Area_Right
        '
        Me._UserControl1_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._UserControl1_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._UserControl1_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._UserControl1_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._UserControl1_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(807, 26)
        Me._UserControl1_Toolbars_Dock_Area_Right.Name = "_UserControl1_Toolbars_Dock_Area_Right"
        Me._UserControl1_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 264)
        Me._UserControl1_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        '
        '_UserControl1_Toolbars_Dock_Area_Top
        '
        Me._UserControl1_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._UserControl1_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._UserControl1_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._UserControl1_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._UserControl1_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._UserControl1_Toolbars_Dock_Area_Top.Name = "_UserControl1_Toolbars_Dock_Area_Top"
        Me._UserControl1_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(807, 26)
        Me._UserControl1_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        '
        '_UserControl1_Toolbars_Dock_Area_Bottom
        '
        Me._UserControl1_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._UserControl1_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._UserControl1_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._UserControl1_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._UserControl1_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 290)
        Me._UserControl1_Toolbars_Dock_Area_Bottom.Name = "_UserControl1_Toolbars_Dock_Area_Bottom"
        Me._UserControl1_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(807, 0)
        Me._UserControl1_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        'WatchListViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.UserControl1_Fill_Panel)
        Me.Controls.Add(Me._UserControl1_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._UserControl1_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._UserControl1_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._UserControl1_Toolbars_Dock_Area_Bottom)
        Me.Name = "WatchListViewer"
        Me.Size = New System.Drawing.Size(807, 290)
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UserControl1_Fill_Panel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents UserControl1_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _UserControl1_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _UserControl1_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _UserControl1_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _UserControl1_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents lvwPoints As Braretix.Win.Controls.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader

End Class
End Namespace
