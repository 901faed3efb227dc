Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TimeSyncServiceConfiguration
    Inherits BacnetResourceConfiguration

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
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main")
        Dim ButtonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("RecipientsPopupMenu")
        Dim ButtonTool10 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim ButtonTool11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Add")
        Dim ButtonTool12 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Add")
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTreeNode1 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TimeSyncServiceConfiguration))
        Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim UltraTreeNode2 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Override2 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me.utTimeSyncRecipients = New Infragistics.Win.UltraWinTree.UltraTree
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.ogbRecipientsList = New Braretix.Network.Win.ObjectGroupBox
        Me.rcRecipient = New Braretix.Gpl.UI.UIPlatforms.Bacnet.RecipientConfigurator
        Me.ogbSynchronizationOptions = New Braretix.Network.Win.ObjectGroupBox
        Me.npeSynchronizationInterval = New Braretix.Network.Win.NumericPropertyEditor
        Me.bpeAlignInterval = New Braretix.Network.Win.BooleanPropertyEditor
        Me.npeIntervalOffset = New Braretix.Network.Win.NumericPropertyEditor
        Me.Panel1.SuspendLayout()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utTimeSyncRecipients, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.ogbRecipientsList.SuspendLayout()
        Me.ogbSynchronizationOptions.SuspendLayout()
        CType(Me.npeSynchronizationInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeIntervalOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(8, 320)
        Me.Panel1.Size = New System.Drawing.Size(603, 38)
        Me.Panel1.TabIndex = 1
        '
        'CancelButton
        '
        Me.btnCancel.Location = New System.Drawing.Point(788, 3)
        Me.btnCancel.TabIndex = 36
        '
        'OKButton
        '
        Me.btnOK.Location = New System.Drawing.Point(707, 3)
        Me.btnOK.TabIndex = 35
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Top
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(8, 8)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Top"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(603, 0)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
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
        UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.ToolDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
        UltraToolbar1.Text = "Main"
        UltraToolbar1.Visible = False
        Me.utmMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        Appearance1.Image = resources.GetObject("Appearance1.Image")
        ButtonTool5.SharedPropsInternal.AppearancesSmall.Appearance = Appearance1
        ButtonTool5.SharedPropsInternal.Caption = "Rename"
        ButtonTool5.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F2
        PopupMenuTool1.SharedPropsInternal.Caption = "Recipients"
        PopupMenuTool1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool10, ButtonTool11, ButtonTool12})
        Appearance2.Image = resources.GetObject("Appearance2.Image")
        ButtonTool1.SharedPropsInternal.AppearancesSmall.Appearance = Appearance2
        ButtonTool1.SharedPropsInternal.Caption = "Add"
        Appearance3.Image = resources.GetObject("Appearance3.Image")
        ButtonTool2.SharedPropsInternal.AppearancesSmall.Appearance = Appearance3
        ButtonTool2.SharedPropsInternal.Caption = "Delete"
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool5, PopupMenuTool1, ButtonTool1, ButtonTool2})
        '
        'utTimeSyncRecipients
        '
        Me.utTimeSyncRecipients.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.utmMain.SetContextMenuUltra(Me.utTimeSyncRecipients, "RecipientsPopupMenu")
        Me.utTimeSyncRecipients.HideSelection = False
        Me.utTimeSyncRecipients.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.utTimeSyncRecipients.Location = New System.Drawing.Point(14, 19)
        Me.utTimeSyncRecipients.Name = "utTimeSyncRecipients"
        Me.utTimeSyncRecipients.NodeConnectorColor = System.Drawing.SystemColors.ControlDark
        UltraTreeNode1.Key = "TimeSyncRecipients"
        UltraTreeNode1.LeftImages.Add(resources.GetObject("UltraTreeNode3.LeftImages"))
        Override1.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        UltraTreeNode1.Override = Override1
        UltraTreeNode1.Text = "Time Sync Recipients"
        UltraTreeNode2.Key = "UtcTimeSyncRecipients"
        UltraTreeNode2.LeftImages.Add(resources.GetObject("UltraTreeNode4.LeftImages"))
        Override2.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        UltraTreeNode2.Override = Override2
        UltraTreeNode2.Text = "UTC Time Sync Recipients"
        Me.utTimeSyncRecipients.Nodes.AddRange(New Infragistics.Win.UltraWinTree.UltraTreeNode() {UltraTreeNode1, UltraTreeNode2})
        Me.utTimeSyncRecipients.Scrollable = Infragistics.Win.UltraWinTree.Scrollbar.Always
        Me.utTimeSyncRecipients.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToFill
        Me.utTimeSyncRecipients.ShowRootLines = False
        Me.utTimeSyncRecipients.Size = New System.Drawing.Size(178, 161)
        Me.utTimeSyncRecipients.TabIndex = 1
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(8, 358)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(603, 0)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Left
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(8, 8)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Left"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 350)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Right
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(611, 8)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Right"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 350)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ogbRecipientsList)
        Me.Panel2.Controls.Add(Me.ogbSynchronizationOptions)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(8, 8)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(603, 350)
        Me.Panel2.TabIndex = 0
        '
        'ogbRecipientsList
        '
        Me.ogbRecipientsList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbRecipientsList.Controls.Add(Me.utTimeSyncRecipients)
        Me.ogbRecipientsList.Controls.Add(Me.rcRecipient)
        Me.ogbRecipientsList.Location = New System.Drawing.Point(4, 119)
        Me.ogbRecipientsList.Name = "ogbRecipientsList"
        Me.ogbRecipientsList.Size = New System.Drawing.Size(587, 190)
        Me.ogbRecipientsList.TabIndex = 3
        Me.ogbRecipientsList.TabStop = False
        Me.ogbRecipientsList.Text = "Recipients List"
        '
        'rcRecipient
        '
        Me.rcRecipient.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rcRecipient.Location = New System.Drawing.Point(198, 19)
        Me.rcRecipient.MinimumSize = New System.Drawing.Size(375, 135)
        Me.rcRecipient.Name = "rcRecipient"
        Me.rcRecipient.Size = New System.Drawing.Size(375, 161)
        Me.rcRecipient.TabIndex = 2
        '
        'ogbSynchronizationOptions
        '
        Me.ogbSynchronizationOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ogbSynchronizationOptions.Controls.Add(Me.npeSynchronizationInterval)
        Me.ogbSynchronizationOptions.Controls.Add(Me.bpeAlignInterval)
        Me.ogbSynchronizationOptions.Controls.Add(Me.npeIntervalOffset)
        Me.ogbSynchronizationOptions.Location = New System.Drawing.Point(4, 4)
        Me.ogbSynchronizationOptions.Name = "ogbSynchronizationOptions"
        Me.ogbSynchronizationOptions.Size = New System.Drawing.Size(596, 108)
        Me.ogbSynchronizationOptions.TabIndex = 0
        Me.ogbSynchronizationOptions.TabStop = False
        Me.ogbSynchronizationOptions.Text = "Synchronization Options"
        '
        'npeSynchronizationInterval
        '
        Me.npeSynchronizationInterval.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.npeSynchronizationInterval.AutoResizePropertyNameInContainer = True
        Me.npeSynchronizationInterval.Location = New System.Drawing.Point(14, 19)
        Me.npeSynchronizationInterval.MaximumValue = 604800000.0R
        Me.npeSynchronizationInterval.MinimumValue = 0.0R
        Me.npeSynchronizationInterval.Name = "npeSynchronizationInterval"
        Me.npeSynchronizationInterval.ObjectQuery = "TimeSyncInterval"
        Me.npeSynchronizationInterval.PropertyName = "Synchronization Interval:"
        Me.npeSynchronizationInterval.RangeVisible = False
        Me.npeSynchronizationInterval.Size = New System.Drawing.Size(539, 23)
        Me.npeSynchronizationInterval.TabIndex = 0
        Me.npeSynchronizationInterval.UnitsChangeable = False
        '
        'bpeAlignInterval
        '
        Me.bpeAlignInterval.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bpeAlignInterval.AutoResizePropertyNameInContainer = True
        Me.bpeAlignInterval.BitMask = CType(0, Long)
        Me.bpeAlignInterval.Location = New System.Drawing.Point(14, 47)
        Me.bpeAlignInterval.Name = "bpeAlignInterval"
        Me.bpeAlignInterval.ObjectQuery = "AlignInterval"
        Me.bpeAlignInterval.PropertyName = "Align Interval:"
        Me.bpeAlignInterval.Size = New System.Drawing.Size(539, 23)
        Me.bpeAlignInterval.TabIndex = 1
        '
        'npeIntervalOffset
        '
        Me.npeIntervalOffset.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.npeIntervalOffset.AutoResizePropertyNameInContainer = True
        Me.npeIntervalOffset.Location = New System.Drawing.Point(14, 75)
        Me.npeIntervalOffset.MaximumValue = 604800000.0R
        Me.npeIntervalOffset.MinimumValue = 0.0R
        Me.npeIntervalOffset.Name = "npeIntervalOffset"
        Me.npeIntervalOffset.ObjectQuery = "IntervalOffset"
        Me.npeIntervalOffset.PropertyName = "Interval Offset:"
        Me.npeIntervalOffset.RangeVisible = False
        Me.npeIntervalOffset.Size = New System.Drawing.Size(539, 23)
        Me.npeIntervalOffset.TabIndex = 2
        Me.npeIntervalOffset.UnitsChangeable = False
        '
        'TimeSyncServiceConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(619, 358)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "941")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "TimeSyncServiceConfiguration"
        Me.Padding = New System.Windows.Forms.Padding(8, 8, 8, 0)
        Me.Text = "Time Sync Service Configuration"
        Me.Controls.SetChildIndex(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top, 0)
        Me.Controls.SetChildIndex(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom, 0)
        Me.Controls.SetChildIndex(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right, 0)
        Me.Controls.SetChildIndex(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left, 0)
        Me.Controls.SetChildIndex(Me.Panel2, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utTimeSyncRecipients, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.ogbRecipientsList.ResumeLayout(False)
        Me.ogbSynchronizationOptions.ResumeLayout(False)
        CType(Me.npeSynchronizationInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeIntervalOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents npeSynchronizationInterval As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents bpeAlignInterval As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents npeIntervalOffset As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents Panel2 As Panel
    Friend WithEvents utTimeSyncRecipients As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents rcRecipient As Braretix.Gpl.UI.UIPlatforms.Bacnet.RecipientConfigurator
    Friend WithEvents ogbSynchronizationOptions As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents ogbRecipientsList As Braretix.Network.Win.ObjectGroupBox
End Class
End Namespace
