<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PanelWithDockedListView
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim SubItemColumn1_1 As Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn = New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("SubItemColumn 0")
        Dim SubItemColumn1_2 As Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn = New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("SubItemColumn 1")
        Dim DockAreaPane1 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedBottom, New System.Guid("dbd41380-f12b-4258-87ac-1fbc8f1e9c7f"))
        Dim DockableControlPane1 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("85c8ddc2-a35b-4101-840e-fe88dcd5aa9b"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("dbd41380-f12b-4258-87ac-1fbc8f1e9c7f"), -1)
        Me.UltraTree1 = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.pnlLayoutTemplate = New System.Windows.Forms.Panel()
        Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._DefaultLayoutTemplateWithErrorListAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
        Me.DockableWindow1 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.WindowDockingArea1 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        CType(Me.UltraTree1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._DefaultLayoutTemplateWithErrorListAutoHideControl.SuspendLayout()
        Me.DockableWindow1.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraTree1
        '
        Me.UltraTree1.ColumnSettings.AutoFitColumns = Infragistics.Win.UltraWinTree.AutoFitColumns.ResizeAllColumns
        Me.UltraTree1.DisplayStyle = Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle.WindowsVista
        Me.UltraTree1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraTree1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.UltraTree1.Location = New System.Drawing.Point(0, 0)
        Me.UltraTree1.Name = "UltraTree1"
        Me.UltraTree1.NodeConnectorColor = System.Drawing.SystemColors.ControlDark
        Me.UltraTree1.Size = New System.Drawing.Size(614, 379)
        Me.UltraTree1.TabIndex = 1
        '
        'pnlLayoutTemplate
        '
        Me.pnlLayoutTemplate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLayoutTemplate.Location = New System.Drawing.Point(0, 0)
        Me.pnlLayoutTemplate.Name = "pnlLayoutTemplate"
        Me.pnlLayoutTemplate.Size = New System.Drawing.Size(452, 308)
        Me.pnlLayoutTemplate.TabIndex = 0
        '
        'UltraDockManager1
        '
        Me.UltraDockManager1.CompressUnpinnedTabs = False
        Me.UltraDockManager1.DefaultPaneSettings.AllowClose = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraDockManager1.DefaultPaneSettings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.[True]
        Me.UltraDockManager1.DefaultPaneSettings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraDockManager1.DefaultPaneSettings.AllowDockRight = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraDockManager1.DefaultPaneSettings.AllowDockTop = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraDockManager1.DefaultPaneSettings.AllowDragging = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraDockManager1.DefaultPaneSettings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
        DockableControlPane1.Control = Me.UltraTree1
        DockableControlPane1.FlyoutSize = New System.Drawing.Size(-1, 95)
        DockableControlPane1.OriginalControlBounds = New System.Drawing.Rectangle(149, 474, 121, 97)
        DockableControlPane1.Pinned = False
        DockableControlPane1.Size = New System.Drawing.Size(100, 100)
        DockableControlPane1.Text = "ErrorList"
        DockAreaPane1.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane1})
        DockAreaPane1.Size = New System.Drawing.Size(651, 95)
        Me.UltraDockManager1.DockAreas.AddRange(New Infragistics.Win.UltraWinDock.DockAreaPane() {DockAreaPane1})
        Me.UltraDockManager1.HostControl = Me
        Me.UltraDockManager1.WindowStyle = Infragistics.Win.UltraWinDock.WindowStyle.Office2003
        '
        '_DefaultLayoutTemplateWithErrorListUnpinnedTabAreaLeft
        '
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaLeft.Name = "_DefaultLayoutTemplateWithErrorListUnpinnedTabAreaLeft"
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 329)
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaLeft.TabIndex = 1
        '
        '_DefaultLayoutTemplateWithErrorListUnpinnedTabAreaRight
        '
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaRight.Location = New System.Drawing.Point(452, 0)
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaRight.Name = "_DefaultLayoutTemplateWithErrorListUnpinnedTabAreaRight"
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 329)
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaRight.TabIndex = 2
        '
        '_DefaultLayoutTemplateWithErrorListUnpinnedTabAreaTop
        '
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaTop.Name = "_DefaultLayoutTemplateWithErrorListUnpinnedTabAreaTop"
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaTop.Size = New System.Drawing.Size(452, 0)
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaTop.TabIndex = 3
        '
        '_DefaultLayoutTemplateWithErrorListUnpinnedTabAreaBottom
        '
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 308)
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaBottom.Name = "_DefaultLayoutTemplateWithErrorListUnpinnedTabAreaBottom"
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaBottom.Size = New System.Drawing.Size(452, 21)
        Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaBottom.TabIndex = 4
        '
        '_DefaultLayoutTemplateWithErrorListAutoHideControl
        '
        Me._DefaultLayoutTemplateWithErrorListAutoHideControl.Controls.Add(Me.DockableWindow1)
        Me._DefaultLayoutTemplateWithErrorListAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._DefaultLayoutTemplateWithErrorListAutoHideControl.Location = New System.Drawing.Point(0, 208)
        Me._DefaultLayoutTemplateWithErrorListAutoHideControl.Name = "_DefaultLayoutTemplateWithErrorListAutoHideControl"
        Me._DefaultLayoutTemplateWithErrorListAutoHideControl.Owner = Me.UltraDockManager1
        Me._DefaultLayoutTemplateWithErrorListAutoHideControl.Size = New System.Drawing.Size(452, 100)
        Me._DefaultLayoutTemplateWithErrorListAutoHideControl.TabIndex = 5
        '
        'DockableWindow1
        '
        Me.DockableWindow1.Controls.Add(Me.UltraTree1)
        Me.DockableWindow1.Location = New System.Drawing.Point(0, 5)
        Me.DockableWindow1.Name = "DockableWindow1"
        Me.DockableWindow1.Owner = Me.UltraDockManager1
        Me.DockableWindow1.Size = New System.Drawing.Size(452, 95)
        Me.DockableWindow1.TabIndex = 8
        '
        'WindowDockingArea1
        '
        Me.WindowDockingArea1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WindowDockingArea1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WindowDockingArea1.Location = New System.Drawing.Point(0, 461)
        Me.WindowDockingArea1.Name = "WindowDockingArea1"
        Me.WindowDockingArea1.Owner = Me.UltraDockManager1
        Me.WindowDockingArea1.Size = New System.Drawing.Size(651, 100)
        Me.WindowDockingArea1.TabIndex = 7
        '
        'PanelWithDockedListView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._DefaultLayoutTemplateWithErrorListAutoHideControl)
        Me.Controls.Add(Me.pnlLayoutTemplate)
        Me.Controls.Add(Me.WindowDockingArea1)
        Me.Controls.Add(Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaTop)
        Me.Controls.Add(Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaBottom)
        Me.Controls.Add(Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaLeft)
        Me.Controls.Add(Me._DefaultLayoutTemplateWithErrorListUnpinnedTabAreaRight)
        Me.Name = "PanelWithDockedListView"
        Me.Size = New System.Drawing.Size(452, 329)
        CType(Me.UltraTree1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me._DefaultLayoutTemplateWithErrorListAutoHideControl.ResumeLayout(False)
        Me.DockableWindow1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlLayoutTemplate As Panel
    Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
    Friend WithEvents UltraTree1 As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents _DefaultLayoutTemplateWithErrorListAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
    Friend WithEvents WindowDockingArea1 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents DockableWindow1 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents _DefaultLayoutTemplateWithErrorListUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _DefaultLayoutTemplateWithErrorListUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _DefaultLayoutTemplateWithErrorListUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _DefaultLayoutTemplateWithErrorListUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
End Class
