Namespace UIPlatforms.Common
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ResourceConfigurator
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
        Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main")
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("PopupMenuTool")
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.gbResources = New System.Windows.Forms.GroupBox()
        Me.utvResources = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ogbConfiguration = New Braretix.Network.Win.ObjectGroupBox()
        Me.ConfigureCustomEnumerations_Fill_Panel = New System.Windows.Forms.Panel()
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.errProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.UltraToolTipManager = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.gbResources.SuspendLayout()
        CType(Me.utvResources, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.ConfigureCustomEnumerations_Fill_Panel.SuspendLayout()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(617, 607)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(536, 607)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'gbResources
        '
        Me.gbResources.Controls.Add(Me.utvResources)
        Me.gbResources.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbResources.Location = New System.Drawing.Point(0, 0)
        Me.gbResources.Name = "gbResources"
        Me.gbResources.Padding = New System.Windows.Forms.Padding(10, 8, 10, 10)
        Me.gbResources.Size = New System.Drawing.Size(235, 581)
        Me.gbResources.TabIndex = 0
        Me.gbResources.TabStop = False
        Me.gbResources.Text = "Resources"
        '
        'utvResources
        '
        Me.utmMain.SetContextMenuUltra(Me.utvResources, "PopupMenuTool")
        Me.utvResources.DisplayStyle = Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle.WindowsVista
        Me.utvResources.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utvResources.HideSelection = False
        Me.utvResources.Location = New System.Drawing.Point(10, 21)
        Me.utvResources.Name = "utvResources"
        Override1.TipStyleNode = Infragistics.Win.UltraWinTree.TipStyleNode.Hide
        Me.utvResources.Override = Override1
        Me.utvResources.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToLastItem
        Me.utvResources.Size = New System.Drawing.Size(215, 550)
        Me.utvResources.TabIndex = 0
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(13, 12)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gbResources)
        Me.SplitContainer1.Panel1MinSize = 100
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.ogbConfiguration)
        Me.SplitContainer1.Panel2MinSize = 140
        Me.SplitContainer1.Size = New System.Drawing.Size(679, 581)
        Me.SplitContainer1.SplitterDistance = 235
        Me.SplitContainer1.TabIndex = 1
        Me.SplitContainer1.TabStop = False
        '
        'ogbConfiguration
        '
        Me.ogbConfiguration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbConfiguration.InheritObject = False
        Me.ogbConfiguration.Location = New System.Drawing.Point(0, 0)
        Me.ogbConfiguration.Name = "ogbConfiguration"
        Me.ogbConfiguration.Padding = New System.Windows.Forms.Padding(12, 8, 12, 12)
        Me.ogbConfiguration.Size = New System.Drawing.Size(440, 581)
        Me.ogbConfiguration.TabIndex = 0
        Me.ogbConfiguration.TabStop = False
        Me.ogbConfiguration.Text = "Configuration"
        '
        'ConfigureCustomEnumerations_Fill_Panel
        '
        Me.ConfigureCustomEnumerations_Fill_Panel.Controls.Add(Me.SplitContainer1)
        Me.ConfigureCustomEnumerations_Fill_Panel.Controls.Add(Me.btnOK)
        Me.ConfigureCustomEnumerations_Fill_Panel.Controls.Add(Me.btnCancel)
        Me.ConfigureCustomEnumerations_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ConfigureCustomEnumerations_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConfigureCustomEnumerations_Fill_Panel.Location = New System.Drawing.Point(0, 0)
        Me.ConfigureCustomEnumerations_Fill_Panel.Name = "ConfigureCustomEnumerations_Fill_Panel"
        Me.ConfigureCustomEnumerations_Fill_Panel.Size = New System.Drawing.Size(704, 642)
        Me.ConfigureCustomEnumerations_Fill_Panel.TabIndex = 0
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Left
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Left"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 642)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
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
        Me.utmMain.ShowToolTips = False
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.ToolDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
        UltraToolbar1.Text = "Main"
        UltraToolbar1.Visible = False
        Me.utmMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        Me.utmMain.ToolbarSettings.FillEntireRow = Infragistics.Win.DefaultableBoolean.[True]
        PopupMenuTool1.SharedProps.Caption = "PopupMenuTool"
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool1})
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Right
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(704, 0)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Right"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 642)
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
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(704, 0)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 642)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(704, 0)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'UltraToolTipManager
        '
        Me.UltraToolTipManager.ContainingControl = Me
        Me.UltraToolTipManager.InitialDelay = 600
        '
        'ResourceConfigurator
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(704, 642)
        Me.Controls.Add(Me.ConfigureCustomEnumerations_Fill_Panel)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "0")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(720, 680)
        Me.Name = "ResourceConfigurator"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Resources Configurator"
        Me.gbResources.ResumeLayout(False)
        CType(Me.utvResources, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ConfigureCustomEnumerations_Fill_Panel.ResumeLayout(False)
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents gbResources As System.Windows.Forms.GroupBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ConfigureCustomEnumerations_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents utvResources As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents ogbConfiguration As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents UltraToolTipManager As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
End Class
End Namespace
