Namespace Panes
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TasksViewer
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
        Me.components = New System.ComponentModel.Container
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main")
        Dim Cancel1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cancel")
        Dim ExecuteNext1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExecuteNext")
        Dim ExecuteAll1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExecuteAll")
        Dim ViewDetails1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ViewDetails")
        Dim Cancel2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cancel")
        Dim ExecuteAll2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExecuteAll")
        Dim ExecuteNext2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExecuteNext")
        Me.UserControl1_Fill_Panel = New System.Windows.Forms.Panel
        Me.lvwTasks = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me._UserControl1_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._UserControl1_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._UserControl1_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._UserControl1_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.UserControl1_Fill_Panel.SuspendLayout()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UserControl1_Fill_Panel
        '
        Me.UserControl1_Fill_Panel.Controls.Add(Me.lvwTasks)
        Me.UserControl1_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.UserControl1_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UserControl1_Fill_Panel.Location = New System.Drawing.Point(0, 53)
        Me.UserControl1_Fill_Panel.Name = "UserControl1_Fill_Panel"
        Me.UserControl1_Fill_Panel.Size = New System.Drawing.Size(807, 237)
        Me.UserControl1_Fill_Panel.TabIndex = 0
        '
        'lvwTasks
        '
        Me.lvwTasks.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvwTasks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwTasks.FullRowSelect = True
        Me.lvwTasks.HideSelection = False
        Me.lvwTasks.Location = New System.Drawing.Point(0, 0)
        Me.lvwTasks.Name = "lvwTasks"
        Me.lvwTasks.Size = New System.Drawing.Size(807, 237)
        Me.lvwTasks.TabIndex = 1
        Me.lvwTasks.UseCompatibleStateImageBehavior = False
        Me.lvwTasks.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Task Name"
        Me.ColumnHeader1.Width = 222
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Status"
        Me.ColumnHeader2.Width = 185
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Current Action"
        Me.ColumnHeader3.Width = 362
        '
        '_UserControl1_Toolbars_Dock_Area_Left
        '
        Me._UserControl1_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._UserControl1_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._UserControl1_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._UserControl1_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._UserControl1_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 53)
        Me._UserControl1_Toolbars_Dock_Area_Left.Name = "_UserControl1_Toolbars_Dock_Area_Left"
        Me._UserControl1_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 237)
        Me._UserControl1_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 1
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {Cancel1, ExecuteNext1, ExecuteAll1})
        UltraToolbar1.Text = "Main"
        Me.utmMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        ViewDetails1.SharedPropsInternal.Caption = "View Details"
        ViewDetails1.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
        Cancel2.SharedPropsInternal.Caption = "Cancel"
        Cancel2.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
        ExecuteAll2.SharedPropsInternal.Caption = "Execute All"
        ExecuteAll2.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
        ExecuteAll2.SharedPropsInternal.Enabled = False
        ExecuteAll2.SharedPropsInternal.Visible = False
        ExecuteNext2.SharedPropsInternal.Caption = "Execute Next"
        ExecuteNext2.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
        ExecuteNext2.SharedPropsInternal.Enabled = False
        ExecuteNext2.SharedPropsInternal.Visible = False
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ViewDetails1, Cancel2, ExecuteAll2, ExecuteNext2})
        '
        '_UserControl1_Toolbars_Dock_Area_Right
        '
        Me._UserControl1_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._UserControl1_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._UserControl1_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._UserControl1_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._UserControl1_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(807, 53)
        Me._UserControl1_Toolbars_Dock_Area_Right.Name = "_UserControl1_Toolbars_Dock_Area_Right"
        Me._UserControl1_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 237)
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
        Me._UserControl1_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(807, 53)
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
        'TasksViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.UserControl1_Fill_Panel)
        Me.Controls.Add(Me._UserControl1_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._UserControl1_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._UserControl1_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._UserControl1_Toolbars_Dock_Area_Top)
        Me.Name = "TasksViewer"
        Me.Size = New System.Drawing.Size(807, 290)
        Me.UserControl1_Fill_Panel.ResumeLayout(False)
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents UserControl1_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _UserControl1_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _UserControl1_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _UserControl1_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _UserControl1_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents lvwTasks As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader

End Class
End Namespace
