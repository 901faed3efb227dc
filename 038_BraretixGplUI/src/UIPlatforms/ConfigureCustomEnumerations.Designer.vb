Namespace UIPlatforms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigureCustomEnumerations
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
        Me.components = New System.ComponentModel.Container
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main")
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Import")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Export")
        Dim ButtonTool15 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim ButtonTool22 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Export")
        Dim ButtonTool20 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Import")
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeleteEnumeration")
        Dim ButtonTool19 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumeration")
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Enumeration")
        Dim ButtonTool16 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumeration")
        Dim ButtonTool21 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim ButtonTool23 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeleteEnumeration")
        Dim ButtonTool24 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddMember")
        Dim ButtonTool18 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Duplicate")
        Dim PopupMenuTool2 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Member")
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddMember")
        Dim ButtonTool25 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditMember")
        Dim ButtonTool26 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeleteMember")
        Dim ButtonTool27 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddMember")
        Dim ButtonTool28 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeleteMember")
        Dim ButtonTool29 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditMember")
        Dim ButtonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Duplicate")
    me.ButtonCancel = New System.Windows.Forms.Button
    me.ButtonOK = New System.Windows.Forms.Button
    me.GroupBox1 = New System.Windows.Forms.GroupBox
    me.GroupBox2 = New System.Windows.Forms.GroupBox
    me.ListViewMembers = New Braretix.Win.Controls.ListView
    me.TextValue = CType(New System.Windows.Forms.ColumnHeader,System.Windows.Forms.ColumnHeader)
    me.Value = CType(New System.Windows.Forms.ColumnHeader,System.Windows.Forms.ColumnHeader)
    me.AlternateValue = CType(New System.Windows.Forms.ColumnHeader,System.Windows.Forms.ColumnHeader)
    me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
    me.SplitContainer1 = New System.Windows.Forms.SplitContainer
    me.ConfigureCustomEnumerations_Fill_Panel = New System.Windows.Forms.Panel
    me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider
    me.esTreeView = New Braretix.Gpl.UI.UIPlatforms.EnumerationSelector
    me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
    me.GroupBox1.SuspendLayout
    me.GroupBox2.SuspendLayout
ctype(me.ErrorProvider1,System.ComponentModel.ISupportInitialize).BeginInit
ctype(me.SplitContainer1,System.ComponentModel.ISupportInitialize).BeginInit
me.SplitContainer1.Panel1.SuspendLayout
me.SplitContainer1.Panel2.SuspendLayout
me.SplitContainer1.SuspendLayout
me.ConfigureCustomEnumerations_Fill_Panel.SuspendLayout
ctype(me.esTreeView,System.ComponentModel.ISupportInitialize).BeginInit
ctype(me.utmMain,System.ComponentModel.ISupportInitialize).BeginInit
  me.SuspendLayout
  '
  'ButtonCancel
  '
  me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
  me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
  me.ButtonCancel.Location = New System.Drawing.Point(681, 430)
  me.ButtonCancel.Name = "ButtonCancel"
  me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
  me.ButtonCancel.TabIndex = 2
  me.ButtonCancel.Text = "&Cancel"
  me.ButtonCancel.UseVisualStyleBackColor = true
  '
  'ButtonOK
  '
  me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
  me.ButtonOK.Location = New System.Drawing.Point(600, 430)
  me.ButtonOK.Name = "ButtonOK"
  me.ButtonOK.Size = New System.Drawing.Size(75, 23)
  me.ButtonOK.TabIndex = 2
  me.ButtonOK.Text = "&OK"
  me.ButtonOK.UseVisualStyleBackColor = true
  '
  'GroupBox1
  '
  me.GroupBox1.Controls.Add(Me.esTreeView)
  me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
  me.GroupBox1.Location = New System.Drawing.Point(0, 0)
  me.GroupBox1.Name = "GroupBox1"
  me.GroupBox1.Padding = New System.Windows.Forms.Padding(12, 8, 12, 12)
  me.GroupBox1.Size = New System.Drawing.Size(301, 404)
  me.GroupBox1.TabIndex = 0
  me.GroupBox1.TabStop = false
  me.GroupBox1.Text = "Enumerations"
  '
  'GroupBox2
  '
  me.GroupBox2.Controls.Add(Me.ListViewMembers)
  me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
  me.GroupBox2.Location = New System.Drawing.Point(0, 0)
  me.GroupBox2.Name = "GroupBox2"
  me.GroupBox2.Padding = New System.Windows.Forms.Padding(12, 8, 12, 12)
  me.GroupBox2.Size = New System.Drawing.Size(438, 404)
  me.GroupBox2.TabIndex = 0
  me.GroupBox2.TabStop = false
  me.GroupBox2.Text = "Members"
  '
  'ListViewMembers
  '
  me.ListViewMembers.AutoSortColumns = true
  Me.ListViewMembers.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.TextValue, Me.Value, Me.AlternateValue})
  Me.utmMain.SetContextMenuUltra(Me.ListViewMembers, "Member")
  me.ListViewMembers.Cursor = System.Windows.Forms.Cursors.Default
  me.ListViewMembers.Dock = System.Windows.Forms.DockStyle.Fill
  me.ListViewMembers.FullRowSelect = true
  me.ListViewMembers.HideSelection = false
  me.ListViewMembers.Location = New System.Drawing.Point(12, 21)
  me.ListViewMembers.Name = "ListViewMembers"
  me.ListViewMembers.ShowGroups = false
  me.ListViewMembers.Size = New System.Drawing.Size(414, 371)
  me.ListViewMembers.TabIndex = 0
  me.ListViewMembers.UseCompatibleStateImageBehavior = false
  me.ListViewMembers.View = System.Windows.Forms.View.Details
  '
  'TextValue
  '
  me.TextValue.Text = "Name"
  me.TextValue.Width = 214
  '
  'Value
  '
  me.Value.Text = "Value"
  me.Value.Width = 176
  '
  'AlternateValue
  '
  me.AlternateValue.Text = "Alternate Value"
  me.AlternateValue.Width = 105
  '
  'ErrorProvider1
  '
  me.ErrorProvider1.ContainerControl = Me
  '
  'SplitContainer1
  '
  me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
              Or System.Windows.Forms.AnchorStyles.Left) _
              Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
  me.SplitContainer1.Location = New System.Drawing.Point(13, 12)
  me.SplitContainer1.Name = "SplitContainer1"
  '
  'SplitContainer1.Panel1
  '
  me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox1)
  me.SplitContainer1.Panel1MinSize = 100
  '
  'SplitContainer1.Panel2
  '
  me.SplitContainer1.Panel2.Controls.Add(Me.GroupBox2)
  me.SplitContainer1.Panel2MinSize = 140
  me.SplitContainer1.Size = New System.Drawing.Size(743, 404)
  me.SplitContainer1.SplitterDistance = 301
  me.SplitContainer1.TabIndex = 1
  me.SplitContainer1.TabStop = false
  '
  'ConfigureCustomEnumerations_Fill_Panel
  '
  me.ConfigureCustomEnumerations_Fill_Panel.Controls.Add(Me.SplitContainer1)
  me.ConfigureCustomEnumerations_Fill_Panel.Controls.Add(Me.ButtonOK)
  me.ConfigureCustomEnumerations_Fill_Panel.Controls.Add(Me.ButtonCancel)
  me.ConfigureCustomEnumerations_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
  me.ConfigureCustomEnumerations_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
  me.ConfigureCustomEnumerations_Fill_Panel.Location = New System.Drawing.Point(0, 28)
  me.ConfigureCustomEnumerations_Fill_Panel.Name = "ConfigureCustomEnumerations_Fill_Panel"
  me.ConfigureCustomEnumerations_Fill_Panel.Size = New System.Drawing.Size(768, 465)
  me.ConfigureCustomEnumerations_Fill_Panel.TabIndex = 0
  '
  '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Left
  '
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
    Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 28)
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Left"
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 465)
    Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
  '
  '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Right
  '
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
    Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(768, 28)
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Right"
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 465)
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
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(768, 28)
    Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
  '
  '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom
  '
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
    Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 493)
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom"
  Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(768, 0)
    Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
  '
  'HelpProvider1
  '
    Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
  '
  'esTreeView
  '
    me.esTreeView.Application = Nothing
  Me.utmMain.SetContextMenuUltra(Me.esTreeView, "Enumeration")
  me.esTreeView.Dock = System.Windows.Forms.DockStyle.Fill
  me.esTreeView.Location = New System.Drawing.Point(12, 21)
  me.esTreeView.Name = "esTreeView"
  me.esTreeView.Size = New System.Drawing.Size(277, 371)
  me.esTreeView.TabIndex = 1
  '
  'utmMain
  '
    Me.utmMain.DesignerFlags = 1
    Me.utmMain.DockWithinContainer = Me
    Me.utmMain.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
  Me.utmMain.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None
    Me.utmMain.SettingsKey = "ConfigureCustomEnumerations.utmMain"
  Me.utmMain.ShowFullMenusDelay = 500
  Me.utmMain.ShowQuickCustomizeButton = False
  Me.utmMain.ShowToolTips = False
  Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
    UltraToolbar1.DockedColumn = 0
    UltraToolbar1.DockedRow = 0
    UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool2})
    UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False
    UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False
    UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False
    UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False
    UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False
    UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False
    UltraToolbar1.Settings.ToolDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
    UltraToolbar1.Text = "Main"
  Me.utmMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
    ButtonTool15.SharedPropsInternal.Caption = "Rename"
    ButtonTool22.SharedPropsInternal.Caption = "Export Enumeration"
    ButtonTool22.SharedPropsInternal.Enabled = False
    ButtonTool20.SharedPropsInternal.Caption = "Import Enumeration"
    ButtonTool20.SharedPropsInternal.Enabled = False
    ButtonTool4.SharedPropsInternal.Caption = "Delete"
    ButtonTool19.SharedPropsInternal.Caption = "Add Enumeration"
    PopupMenuTool1.SharedPropsInternal.Caption = "Enumeration"
    ButtonTool16.InstanceProps.IsFirstInGroup = True
    ButtonTool18.InstanceProps.IsFirstInGroup = True
    PopupMenuTool1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool16, ButtonTool21, ButtonTool23, ButtonTool24, ButtonTool18})
    PopupMenuTool2.SharedPropsInternal.Caption = "Member"
    PopupMenuTool2.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool3, ButtonTool25, ButtonTool26})
    ButtonTool27.SharedPropsInternal.Caption = "Add Member"
    ButtonTool28.SharedPropsInternal.Caption = "Delete"
    ButtonTool29.SharedPropsInternal.Caption = "Edit..."
    ButtonTool5.SharedPropsInternal.Caption = "Duplicate"
    Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool15, ButtonTool22, ButtonTool20, ButtonTool4, ButtonTool19, PopupMenuTool1, PopupMenuTool2, ButtonTool27, ButtonTool28, ButtonTool29, ButtonTool5})
  '
  'ConfigureCustomEnumerations
  '
  Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
  Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
  Me.CancelButton = Me.ButtonCancel
  Me.ClientSize = New System.Drawing.Size(768, 493)
  Me.Controls.Add(Me.ConfigureCustomEnumerations_Fill_Panel)
  Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left)
  Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right)
  Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom)
  Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top)
    Me.HelpButton = True
    Me.HelpProvider1.SetHelpKeyword(Me, "385")
    Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
  Me.MaximizeBox = false
  Me.MinimizeBox = false
  Me.MinimumSize = New System.Drawing.Size(527, 327)
  Me.Name = "ConfigureCustomEnumerations"
  Me.ShowIcon = false
  Me.ShowInTaskbar = false
  Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
  Me.Text = "Enumerations Configuration"
  me.GroupBox1.ResumeLayout(false)
  me.GroupBox2.ResumeLayout(false)
ctype(me.ErrorProvider1,System.ComponentModel.ISupportInitialize).EndInit
me.SplitContainer1.Panel1.ResumeLayout(false)
me.SplitContainer1.Panel2.ResumeLayout(false)
ctype(me.SplitContainer1,System.ComponentModel.ISupportInitialize).EndInit
me.SplitContainer1.ResumeLayout(false)
me.ConfigureCustomEnumerations_Fill_Panel.ResumeLayout(false)
ctype(me.esTreeView,System.ComponentModel.ISupportInitialize).EndInit
ctype(me.utmMain,System.ComponentModel.ISupportInitialize).EndInit
  me.ResumeLayout(false)

End Sub
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ListViewMembers As Braretix.Win.Controls.ListView
    Friend WithEvents TextValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents Value As System.Windows.Forms.ColumnHeader
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ConfigureCustomEnumerations_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents AlternateValue As System.Windows.Forms.ColumnHeader
    Private WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Private WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents esTreeView As EnumerationSelector
End Class
End Namespace
