Namespace UIPlatforms.ShortStack.FirmwareUpgrade
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeviceSelection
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
        Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Select")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("UnselectAll")
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("SelectDeviceByType")
        Dim ListTool1 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("ListToolDevice")
        Dim ListTool4 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("ListToolDevice")
        Dim PopupMenuTool2 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("DeviceType")
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Select")
        Dim PopupMenuTool5 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("SelectDeviceByType")
        Dim ButtonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Unselect")
        Dim ButtonTool6 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Unselect")
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectAll")
        Me.chkFilter = New System.Windows.Forms.CheckBox()
        Me.lblNumberOfDevices = New System.Windows.Forms.Label()
        Me.DeviceSelection_Fill_Panel = New System.Windows.Forms.Panel()
        Me._DeviceSelection_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._DeviceSelection_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._DeviceSelection_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._DeviceSelection_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.nweDevice = New Braretix.Gpl.UI.Utils.NetworkExplorer()
        Me.utmSelectToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me.DeviceSelection_Fill_Panel.SuspendLayout()
        CType(Me.nweDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utmSelectToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkFilter
        '
        Me.chkFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkFilter.AutoSize = True
        Me.chkFilter.Checked = True
        Me.chkFilter.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFilter.Location = New System.Drawing.Point(6, 369)
        Me.chkFilter.Name = "chkFilter"
        Me.chkFilter.Size = New System.Drawing.Size(169, 17)
        Me.chkFilter.TabIndex = 12
        Me.chkFilter.Text = "Show only current device type"
        Me.chkFilter.UseVisualStyleBackColor = True
        '
        'lblNumberOfDevices
        '
        Me.lblNumberOfDevices.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblNumberOfDevices.AutoSize = True
        Me.lblNumberOfDevices.Location = New System.Drawing.Point(3, 348)
        Me.lblNumberOfDevices.Name = "lblNumberOfDevices"
        Me.lblNumberOfDevices.Size = New System.Drawing.Size(91, 13)
        Me.lblNumberOfDevices.TabIndex = 11
        Me.lblNumberOfDevices.Text = "0 device selected"
        '
        'DeviceSelection_Fill_Panel
        '
        Me.DeviceSelection_Fill_Panel.Controls.Add(Me.nweDevice)
        Me.DeviceSelection_Fill_Panel.Controls.Add(Me.chkFilter)
        Me.DeviceSelection_Fill_Panel.Controls.Add(Me.lblNumberOfDevices)
        Me.DeviceSelection_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.DeviceSelection_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DeviceSelection_Fill_Panel.Location = New System.Drawing.Point(0, 0)
        Me.DeviceSelection_Fill_Panel.Name = "DeviceSelection_Fill_Panel"
        Me.DeviceSelection_Fill_Panel.Size = New System.Drawing.Size(567, 387)
        Me.DeviceSelection_Fill_Panel.TabIndex = 0
        '
        '_DeviceSelection_Toolbars_Dock_Area_Left
        '
        Me._DeviceSelection_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DeviceSelection_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DeviceSelection_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._DeviceSelection_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DeviceSelection_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._DeviceSelection_Toolbars_Dock_Area_Left.Name = "_DeviceSelection_Toolbars_Dock_Area_Left"
        Me._DeviceSelection_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 387)
        Me._DeviceSelection_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmSelectToolbar
        '
        '_DeviceSelection_Toolbars_Dock_Area_Right
        '
        Me._DeviceSelection_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DeviceSelection_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DeviceSelection_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._DeviceSelection_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DeviceSelection_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(567, 0)
        Me._DeviceSelection_Toolbars_Dock_Area_Right.Name = "_DeviceSelection_Toolbars_Dock_Area_Right"
        Me._DeviceSelection_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 387)
        Me._DeviceSelection_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmSelectToolbar
        '
        '_DeviceSelection_Toolbars_Dock_Area_Top
        '
        Me._DeviceSelection_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DeviceSelection_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DeviceSelection_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._DeviceSelection_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DeviceSelection_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._DeviceSelection_Toolbars_Dock_Area_Top.Name = "_DeviceSelection_Toolbars_Dock_Area_Top"
        Me._DeviceSelection_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(567, 0)
        Me._DeviceSelection_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmSelectToolbar
        '
        '_DeviceSelection_Toolbars_Dock_Area_Bottom
        '
        Me._DeviceSelection_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DeviceSelection_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DeviceSelection_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._DeviceSelection_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DeviceSelection_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 387)
        Me._DeviceSelection_Toolbars_Dock_Area_Bottom.Name = "_DeviceSelection_Toolbars_Dock_Area_Bottom"
        Me._DeviceSelection_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(567, 0)
        Me._DeviceSelection_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmSelectToolbar
        '
        'nweDevice
        '
        Me.nweDevice.AllowMultipleSelection = True
        Me.utmSelectToolbar.SetContextMenuUltra(Me.nweDevice, "DeviceType")
        Me.nweDevice.DeviceQuery = Nothing
        Me.nweDevice.HideSelection = False
        Me.nweDevice.Location = New System.Drawing.Point(3, 3)
        Me.nweDevice.Name = "nweDevice"
        Override1.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.CheckBox
        Me.nweDevice.Override = Override1
        Me.nweDevice.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToFill
        Me.nweDevice.Size = New System.Drawing.Size(556, 318)
        Me.nweDevice.TabIndex = 13
        '
        'utmSelectToolbar
        '
        Me.utmSelectToolbar.AlwaysShowMenusExpanded = Infragistics.Win.DefaultableBoolean.True
        Me.utmSelectToolbar.DesignerFlags = 1
        Me.utmSelectToolbar.DockWithinContainer = Me
        Me.utmSelectToolbar.ShowFullMenusDelay = 500
        Me.utmSelectToolbar.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        ButtonTool1.SharedProps.Caption = "Select"
        ButtonTool2.SharedProps.Caption = "Unselect all"
        PopupMenuTool1.SharedProps.Caption = "Select devices by type"
        PopupMenuTool1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ListTool1})
        ListTool4.DisplayCheckmark = False
        ListTool4.SharedProps.Caption = "ListToolDevice"
        PopupMenuTool2.SharedProps.Caption = "DeviceType"
        ButtonTool5.InstanceProps.IsFirstInGroup = True
        PopupMenuTool2.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool4, PopupMenuTool5, ButtonTool5})
        ButtonTool6.SharedProps.Caption = "Unselect"
        ButtonTool3.SharedProps.Caption = "Select All"
        Me.utmSelectToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool2, PopupMenuTool1, ListTool4, PopupMenuTool2, ButtonTool6, ButtonTool3})
        '
        'DeviceSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DeviceSelection_Fill_Panel)
        Me.Controls.Add(Me._DeviceSelection_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._DeviceSelection_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._DeviceSelection_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._DeviceSelection_Toolbars_Dock_Area_Bottom)
        Me.Name = "DeviceSelection"
        Me.Size = New System.Drawing.Size(567, 387)
        Me.DeviceSelection_Fill_Panel.ResumeLayout(False)
        Me.DeviceSelection_Fill_Panel.PerformLayout()
        CType(Me.nweDevice, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utmSelectToolbar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents nweDevice As Utils.NetworkExplorer
    Friend WithEvents chkFilter As System.Windows.Forms.CheckBox
    Friend WithEvents lblNumberOfDevices As System.Windows.Forms.Label
    Friend WithEvents utmSelectToolbar As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents DeviceSelection_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _DeviceSelection_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _DeviceSelection_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _DeviceSelection_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _DeviceSelection_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea

End Class
End Namespace
