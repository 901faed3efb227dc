Namespace UIPlatforms.Common
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DynamicConfigBuilder
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                For Each file In m_Holder.Files
                    RemoveFileFromView(file)
                Next

                For Each asm In m_Holder.Assemblies
                    RemoveAssemblyFromView(asm)
                Next

                RemoveHandler m_Holder.Assemblies.Inserted, AddressOf OnAssemblyAdded
                RemoveHandler m_Holder.Assemblies.Removed, AddressOf OnAssemblyRemoved
                RemoveHandler m_Holder.Files.Inserted, AddressOf OnFileAdded
                RemoveHandler m_Holder.Files.Removed, AddressOf OnFileRemoved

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DynamicConfigBuilder))
        Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim Override2 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main")
        Dim ButtonTool8 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
        Dim ButtonTool9 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeleteAssemblyObject")
        Dim ButtonTool11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddFile")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddAssembly")
        Dim ButtonTool18 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddGoTo")
        Dim ButtonTool6 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddWriteFlashToFlash")
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddWriteInputToFlash")
        Dim ButtonTool13 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddWriteResourceProperty")
        Dim ButtonTool14 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddWriteStringProperty")
        Dim ButtonTool19 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddLink")
        Dim ButtonTool20 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("MoveUp")
        Dim ButtonTool15 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("MoveDown")
        Dim ButtonTool7 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("GoToSource")
        Dim ButtonTool16 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Build")
        Dim ButtonTool17 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("BuildAndSend")
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("ObjectsPopup")
        Dim ButtonTool21 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddFile")
        Dim ButtonTool22 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RemoveFile")
        Dim PopupMenuTool2 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AssembliesPopup")
        Dim ButtonTool23 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddAssembly")
        Dim ButtonTool24 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ImportAssemblyFromFile")
        Dim ButtonTool25 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SaveAssemblyToFile")
        Dim ButtonTool26 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddGoTo")
        Dim ButtonTool27 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddWriteFlashToFlash")
        Dim ButtonTool28 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddWriteInputToFlash")
        Dim ButtonTool29 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddWriteResourceProperty")
        Dim ButtonTool30 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddWriteStringProperty")
        Dim ButtonTool31 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddLink")
        Dim ButtonTool32 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("MoveUp")
        Dim ButtonTool33 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("MoveDown")
        Dim ButtonTool34 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("GoToSource")
        Dim ButtonTool35 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
        Dim ButtonTool36 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
        Dim ButtonTool37 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeleteAssemblyObject")
        Dim ButtonTool38 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RemoveFile")
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool39 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddFile")
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool40 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddAssembly")
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool41 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddGoTo")
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool42 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddWriteFlashToFlash")
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool43 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddWriteInputToFlash")
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool44 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeleteAssemblyObject")
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool45 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddWriteResourceProperty")
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool46 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool47 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool48 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("MoveUp")
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool49 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("MoveDown")
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool50 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddLink")
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool51 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("GoToSource")
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool52 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddWriteStringProperty")
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool53 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Build")
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool54 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("BuildAndSend")
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool55 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SaveAssemblyToFile")
        Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool56 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ImportAssemblyFromFile")
        Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim DockAreaPane1 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedBottom, New System.Guid("c4188b20-b89b-4ea4-b90a-7013083bba11"))
        Dim DockableControlPane1 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("12824d28-aa0e-420b-bf43-17c19c47bb0a"), New System.Guid("54f035e5-b9e0-495c-afd8-2e9d7f4315cb"), -1, New System.Guid("c4188b20-b89b-4ea4-b90a-7013083bba11"), 0)
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim DockableControlPane2 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("440baf3e-9e2f-44a8-9d92-7c9acbcf51dc"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("c4188b20-b89b-4ea4-b90a-7013083bba11"), -1)
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim DockAreaPane2 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.Floating, New System.Guid("54f035e5-b9e0-495c-afd8-2e9d7f4315cb"))
        Me.lvwStats = New System.Windows.Forms.ListView
        Me.statColDescription = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.lvwErrors = New System.Windows.Forms.ListView
        Me.errColDescription = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.errColObject = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.imglstErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.utvObjects = New Infragistics.Win.UltraWinTree.UltraTree
        Me.Label3 = New System.Windows.Forms.Label
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer
        Me.utvAssemblies = New Infragistics.Win.UltraWinTree.UltraTree
        Me.Label1 = New System.Windows.Forms.Label
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._DynamicConfigBuilderUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._DynamicConfigBuilderUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._DynamicConfigBuilderUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._DynamicConfigBuilderUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._DynamicConfigBuilderAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl
        Me.DockableWindow1 = New Infragistics.Win.UltraWinDock.DockableWindow
        Me.DockableWindow2 = New Infragistics.Win.UltraWinDock.DockableWindow
        Me.WindowDockingArea2 = New Infragistics.Win.UltraWinDock.WindowDockingArea
        Me.WindowDockingArea3 = New Infragistics.Win.UltraWinDock.WindowDockingArea
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.utvObjects, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        CType(Me.utvAssemblies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DockableWindow1.SuspendLayout()
        Me.DockableWindow2.SuspendLayout()
        Me.WindowDockingArea2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwStats
        '
        Me.lvwStats.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.statColDescription})
        Me.lvwStats.FullRowSelect = True
        Me.lvwStats.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwStats.HideSelection = False
        Me.lvwStats.Location = New System.Drawing.Point(0, 21)
        Me.lvwStats.MultiSelect = False
        Me.lvwStats.Name = "lvwStats"
        Me.lvwStats.Size = New System.Drawing.Size(931, 94)
        Me.lvwStats.TabIndex = 5
        Me.lvwStats.UseCompatibleStateImageBehavior = False
        Me.lvwStats.View = System.Windows.Forms.View.Details
        '
        'statColDescription
        '
        Me.statColDescription.Text = "Description"
        Me.statColDescription.Width = 807
        '
        'lvwErrors
        '
        Me.lvwErrors.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.errColDescription, Me.errColObject})
        Me.lvwErrors.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lvwErrors.FullRowSelect = True
        Me.lvwErrors.GridLines = True
        Me.lvwErrors.HideSelection = False
        Me.lvwErrors.Location = New System.Drawing.Point(0, 21)
        Me.lvwErrors.MultiSelect = False
        Me.lvwErrors.Name = "lvwErrors"
        Me.lvwErrors.Size = New System.Drawing.Size(931, 94)
        Me.lvwErrors.SmallImageList = Me.imglstErrors
        Me.lvwErrors.TabIndex = 0
        Me.lvwErrors.UseCompatibleStateImageBehavior = False
        Me.lvwErrors.View = System.Windows.Forms.View.Details
        '
        'errColDescription
        '
        Me.errColDescription.Text = "Description"
        Me.errColDescription.Width = 469
        '
        'errColObject
        '
        Me.errColObject.Text = "Object"
        Me.errColObject.Width = 389
        '
        'imglstErrors
        '
        Me.imglstErrors.ImageStream = CType(resources.GetObject("imglstErrors.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstErrors.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstErrors.Images.SetKeyName(0, "Error")
        Me.imglstErrors.Images.SetKeyName(1, "Warning")
        Me.imglstErrors.Images.SetKeyName(2, "Info")
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(8, 104)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.utvObjects)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label3)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer3)
        Me.SplitContainer1.Size = New System.Drawing.Size(931, 363)
        Me.SplitContainer1.SplitterDistance = 309
        Me.SplitContainer1.SplitterWidth = 8
        Me.SplitContainer1.TabIndex = 0
        '
        'utvObjects
        '
        Me.utvObjects.AllowDrop = True
        Me.UltraToolbarsManager1.SetContextMenuUltra(Me.utvObjects, "ObjectsPopup")
        Me.utvObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utvObjects.HideSelection = False
        Me.utvObjects.Location = New System.Drawing.Point(0, 17)
        Me.utvObjects.Name = "utvObjects"
        Override1.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
        Me.utvObjects.Override = Override1
        Me.utvObjects.ShowRootLines = False
        Me.utvObjects.Size = New System.Drawing.Size(309, 346)
        Me.utvObjects.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(309, 17)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Objects"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.utvAssemblies)
        Me.SplitContainer3.Panel1.Controls.Add(Me.Label1)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.PropertyGrid1)
        Me.SplitContainer3.Size = New System.Drawing.Size(614, 363)
        Me.SplitContainer3.SplitterDistance = 153
        Me.SplitContainer3.SplitterWidth = 8
        Me.SplitContainer3.TabIndex = 2
        '
        'utvAssemblies
        '
        Me.utvAssemblies.AllowDrop = True
        Me.UltraToolbarsManager1.SetContextMenuUltra(Me.utvAssemblies, "AssembliesPopup")
        Me.utvAssemblies.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utvAssemblies.HideSelection = False
        Me.utvAssemblies.Location = New System.Drawing.Point(0, 17)
        Me.utvAssemblies.Name = "utvAssemblies"
        Override2.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
        Me.utvAssemblies.Override = Override2
        Me.utvAssemblies.Size = New System.Drawing.Size(614, 136)
        Me.utvAssemblies.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(614, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Assemblies"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGrid1.Location = New System.Drawing.Point(0, 0)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.Size = New System.Drawing.Size(614, 202)
        Me.PropertyGrid1.TabIndex = 0
        '
        '_DynamicConfigBuilder_Toolbars_Dock_Area_Left
        '
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(8, 104)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Left.Name = "_DynamicConfigBuilder_Toolbars_Dock_Area_Left"
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 509)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.UltraToolbarsManager1.ImageListSmall = Me.ImageList1
        Me.UltraToolbarsManager1.ShowFullMenusDelay = 500
        Me.UltraToolbarsManager1.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.IsMainMenuBar = True
        ButtonTool11.InstanceProps.IsFirstInGroup = True
        ButtonTool2.InstanceProps.IsFirstInGroup = True
        ButtonTool18.InstanceProps.IsFirstInGroup = True
        ButtonTool20.InstanceProps.IsFirstInGroup = True
        ButtonTool16.InstanceProps.IsFirstInGroup = True
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool8, ButtonTool9, ButtonTool3, ButtonTool11, ButtonTool2, ButtonTool18, ButtonTool6, ButtonTool4, ButtonTool13, ButtonTool14, ButtonTool19, ButtonTool20, ButtonTool15, ButtonTool7, ButtonTool16, ButtonTool17})
        UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.GrabHandleStyle = Infragistics.Win.UltraWinToolbars.GrabHandleStyle.Hidden
        UltraToolbar1.Text = "Main"
        Me.UltraToolbarsManager1.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        PopupMenuTool1.SharedPropsInternal.Caption = "ObjectsPopup"
        ButtonTool22.InstanceProps.IsFirstInGroup = True
        PopupMenuTool1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool21, ButtonTool22})
        PopupMenuTool2.SharedPropsInternal.Caption = "AssembliesPopup"
        ButtonTool26.InstanceProps.IsFirstInGroup = True
        ButtonTool32.InstanceProps.IsFirstInGroup = True
        ButtonTool34.InstanceProps.IsFirstInGroup = True
        ButtonTool35.InstanceProps.IsFirstInGroup = True
        PopupMenuTool2.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool23, ButtonTool24, ButtonTool25, ButtonTool26, ButtonTool27, ButtonTool28, ButtonTool29, ButtonTool30, ButtonTool31, ButtonTool32, ButtonTool33, ButtonTool34, ButtonTool35, ButtonTool36, ButtonTool37})
        Appearance3.Image = CType(resources.GetObject("Appearance3.Image"), Object)
        ButtonTool38.SharedPropsInternal.AppearancesSmall.Appearance = Appearance3
        ButtonTool38.SharedPropsInternal.Caption = "Remove File"
        Appearance4.Image = CType(resources.GetObject("Appearance4.Image"), Object)
        ButtonTool39.SharedPropsInternal.AppearancesSmall.Appearance = Appearance4
        ButtonTool39.SharedPropsInternal.Caption = "Add File..."
        Appearance5.Image = 1
        ButtonTool40.SharedPropsInternal.AppearancesSmall.Appearance = Appearance5
        ButtonTool40.SharedPropsInternal.Caption = "Add Assembly"
        Appearance6.Image = 5
        ButtonTool41.SharedPropsInternal.AppearancesSmall.Appearance = Appearance6
        ButtonTool41.SharedPropsInternal.Caption = "Add GoTo"
        Appearance7.Image = 2
        ButtonTool42.SharedPropsInternal.AppearancesSmall.Appearance = Appearance7
        ButtonTool42.SharedPropsInternal.Caption = "Add Write Flash To Flash"
        Appearance8.Image = 4
        ButtonTool43.SharedPropsInternal.AppearancesSmall.Appearance = Appearance8
        ButtonTool43.SharedPropsInternal.Caption = "Add Write Input To Flash"
        Appearance9.Image = CType(resources.GetObject("Appearance9.Image"), Object)
        ButtonTool44.SharedPropsInternal.AppearancesSmall.Appearance = Appearance9
        ButtonTool44.SharedPropsInternal.Caption = "Delete"
        ButtonTool44.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.Del
        Appearance10.Image = 6
        ButtonTool45.SharedPropsInternal.AppearancesSmall.Appearance = Appearance10
        ButtonTool45.SharedPropsInternal.Caption = "Add Write Resource Property"
        Appearance11.Image = CType(resources.GetObject("Appearance11.Image"), Object)
        ButtonTool46.SharedPropsInternal.AppearancesSmall.Appearance = Appearance11
        ButtonTool46.SharedPropsInternal.Caption = "Copy"
        ButtonTool46.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Appearance12.Image = CType(resources.GetObject("Appearance12.Image"), Object)
        ButtonTool47.SharedPropsInternal.AppearancesSmall.Appearance = Appearance12
        ButtonTool47.SharedPropsInternal.Caption = "Paste"
        ButtonTool47.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlV
        Appearance13.Image = CType(resources.GetObject("Appearance13.Image"), Object)
        ButtonTool48.SharedPropsInternal.AppearancesSmall.Appearance = Appearance13
        ButtonTool48.SharedPropsInternal.Caption = "Move Up"
        ButtonTool48.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.AltUpArrow
        Appearance14.Image = CType(resources.GetObject("Appearance14.Image"), Object)
        ButtonTool49.SharedPropsInternal.AppearancesSmall.Appearance = Appearance14
        ButtonTool49.SharedPropsInternal.Caption = "Move Down"
        ButtonTool49.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.AltDownArrow
        Appearance15.Image = 0
        ButtonTool50.SharedPropsInternal.AppearancesSmall.Appearance = Appearance15
        ButtonTool50.SharedPropsInternal.Caption = "Add Link"
        Appearance16.Image = CType(resources.GetObject("Appearance16.Image"), Object)
        ButtonTool51.SharedPropsInternal.AppearancesSmall.Appearance = Appearance16
        ButtonTool51.SharedPropsInternal.Caption = "Go To Source"
        Appearance17.Image = 7
        ButtonTool52.SharedPropsInternal.AppearancesSmall.Appearance = Appearance17
        ButtonTool52.SharedPropsInternal.Caption = "Add Write String Property"
        Appearance18.Image = CType(resources.GetObject("Appearance18.Image"), Object)
        ButtonTool53.SharedPropsInternal.AppearancesSmall.Appearance = Appearance18
        ButtonTool53.SharedPropsInternal.Caption = "Build"
        ButtonTool53.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
        Appearance19.Image = CType(resources.GetObject("Appearance19.Image"), Object)
        ButtonTool54.SharedPropsInternal.AppearancesSmall.Appearance = Appearance19
        ButtonTool54.SharedPropsInternal.Caption = "Build And Send"
        ButtonTool54.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
        Appearance20.Image = CType(resources.GetObject("Appearance20.Image"), Object)
        ButtonTool55.SharedPropsInternal.AppearancesSmall.Appearance = Appearance20
        ButtonTool55.SharedPropsInternal.Caption = "Save To File..."
        Appearance21.Image = CType(resources.GetObject("Appearance21.Image"), Object)
        ButtonTool56.SharedPropsInternal.AppearancesSmall.Appearance = Appearance21
        ButtonTool56.SharedPropsInternal.Caption = "Import From File..."
        Me.UltraToolbarsManager1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool1, PopupMenuTool2, ButtonTool38, ButtonTool39, ButtonTool40, ButtonTool41, ButtonTool42, ButtonTool43, ButtonTool44, ButtonTool45, ButtonTool46, ButtonTool47, ButtonTool48, ButtonTool49, ButtonTool50, ButtonTool51, ButtonTool52, ButtonTool53, ButtonTool54, ButtonTool55, ButtonTool56})
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Link")
        Me.ImageList1.Images.SetKeyName(1, "Assembly")
        Me.ImageList1.Images.SetKeyName(2, "WriteFlashToFlash")
        Me.ImageList1.Images.SetKeyName(3, "LoadResource")
        Me.ImageList1.Images.SetKeyName(4, "WriteInputToFlash")
        Me.ImageList1.Images.SetKeyName(5, "GoTo")
        Me.ImageList1.Images.SetKeyName(6, "WriteResourceProperty")
        Me.ImageList1.Images.SetKeyName(7, "WriteStringProperty")
        '
        '_DynamicConfigBuilder_Toolbars_Dock_Area_Right
        '
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(939, 104)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Right.Name = "_DynamicConfigBuilder_Toolbars_Dock_Area_Right"
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 509)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_DynamicConfigBuilder_Toolbars_Dock_Area_Top
        '
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(8, 56)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Top.Name = "_DynamicConfigBuilder_Toolbars_Dock_Area_Top"
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(931, 48)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_DynamicConfigBuilder_Toolbars_Dock_Area_Bottom
        '
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(8, 613)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Bottom.Name = "_DynamicConfigBuilder_Toolbars_Dock_Area_Bottom"
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(931, 0)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_DynamicConfigBuilder_Toolbars_Dock_Area_1_Left
        '
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Left.Location = New System.Drawing.Point(8, 104)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Left.Name = "_DynamicConfigBuilder_Toolbars_Dock_Area_1_Left"
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Left.Size = New System.Drawing.Size(0, 509)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_DynamicConfigBuilder_Toolbars_Dock_Area_1_Right
        '
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Right.Location = New System.Drawing.Point(939, 104)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Right.Name = "_DynamicConfigBuilder_Toolbars_Dock_Area_1_Right"
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Right.Size = New System.Drawing.Size(0, 509)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_DynamicConfigBuilder_Toolbars_Dock_Area_1_Top
        '
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Top.Location = New System.Drawing.Point(8, 8)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Top.Name = "_DynamicConfigBuilder_Toolbars_Dock_Area_1_Top"
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Top.Size = New System.Drawing.Size(931, 48)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_DynamicConfigBuilder_Toolbars_Dock_Area_1_Bottom
        '
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Bottom.Location = New System.Drawing.Point(8, 613)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Bottom.Name = "_DynamicConfigBuilder_Toolbars_Dock_Area_1_Bottom"
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Bottom.Size = New System.Drawing.Size(931, 0)
        Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraDockManager1
        '
        Me.UltraDockManager1.CompressUnpinnedTabs = False
        DockAreaPane1.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.TabGroup
        DockAreaPane1.DockedBefore = New System.Guid("54f035e5-b9e0-495c-afd8-2e9d7f4315cb")
        DockableControlPane1.Control = Me.lvwStats
        DockableControlPane1.FlyoutSize = New System.Drawing.Size(-1, 95)
        DockableControlPane1.OriginalControlBounds = New System.Drawing.Rectangle(129, 300, 121, 97)
        Appearance1.Image = CType(resources.GetObject("Appearance1.Image"), Object)
        DockableControlPane1.Settings.TabAppearance = Appearance1
        DockableControlPane1.Size = New System.Drawing.Size(100, 100)
        DockableControlPane1.Text = "Statistics"
        DockableControlPane2.Control = Me.lvwErrors
        DockableControlPane2.FlyoutSize = New System.Drawing.Size(-1, 95)
        DockableControlPane2.OriginalControlBounds = New System.Drawing.Rectangle(0, 121, 309, 97)
        Appearance2.Image = CType(resources.GetObject("Appearance2.Image"), Object)
        DockableControlPane2.Settings.TabAppearance = Appearance2
        DockableControlPane2.Size = New System.Drawing.Size(100, 100)
        DockableControlPane2.Text = "Errors"
        DockAreaPane1.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane1, DockableControlPane2})
        DockAreaPane1.Size = New System.Drawing.Size(931, 141)
        DockAreaPane2.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.TabGroup
        DockAreaPane2.FloatingLocation = New System.Drawing.Point(425, 614)
        DockAreaPane2.Size = New System.Drawing.Size(931, 119)
        Me.UltraDockManager1.DockAreas.AddRange(New Infragistics.Win.UltraWinDock.DockAreaPane() {DockAreaPane1, DockAreaPane2})
        Me.UltraDockManager1.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.TranslucentTabGroup
        Me.UltraDockManager1.HostControl = Me
        Me.UltraDockManager1.WindowStyle = CType(((Infragistics.Win.UltraWinDock.WindowStyle.Spy Or Infragistics.Win.UltraWinDock.WindowStyle.DockedSliding) _
            Or Infragistics.Win.UltraWinDock.WindowStyle.FloatingCaption), Infragistics.Win.UltraWinDock.WindowStyle)
        '
        '_DynamicConfigBuilderUnpinnedTabAreaLeft
        '
        Me._DynamicConfigBuilderUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._DynamicConfigBuilderUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._DynamicConfigBuilderUnpinnedTabAreaLeft.Location = New System.Drawing.Point(8, 104)
        Me._DynamicConfigBuilderUnpinnedTabAreaLeft.Name = "_DynamicConfigBuilderUnpinnedTabAreaLeft"
        Me._DynamicConfigBuilderUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
        Me._DynamicConfigBuilderUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 509)
        Me._DynamicConfigBuilderUnpinnedTabAreaLeft.TabIndex = 9
        '
        '_DynamicConfigBuilderUnpinnedTabAreaRight
        '
        Me._DynamicConfigBuilderUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
        Me._DynamicConfigBuilderUnpinnedTabAreaRight.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._DynamicConfigBuilderUnpinnedTabAreaRight.Location = New System.Drawing.Point(939, 104)
        Me._DynamicConfigBuilderUnpinnedTabAreaRight.Name = "_DynamicConfigBuilderUnpinnedTabAreaRight"
        Me._DynamicConfigBuilderUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
        Me._DynamicConfigBuilderUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 509)
        Me._DynamicConfigBuilderUnpinnedTabAreaRight.TabIndex = 10
        '
        '_DynamicConfigBuilderUnpinnedTabAreaTop
        '
        Me._DynamicConfigBuilderUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me._DynamicConfigBuilderUnpinnedTabAreaTop.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._DynamicConfigBuilderUnpinnedTabAreaTop.Location = New System.Drawing.Point(8, 104)
        Me._DynamicConfigBuilderUnpinnedTabAreaTop.Name = "_DynamicConfigBuilderUnpinnedTabAreaTop"
        Me._DynamicConfigBuilderUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
        Me._DynamicConfigBuilderUnpinnedTabAreaTop.Size = New System.Drawing.Size(931, 0)
        Me._DynamicConfigBuilderUnpinnedTabAreaTop.TabIndex = 11
        '
        '_DynamicConfigBuilderUnpinnedTabAreaBottom
        '
        Me._DynamicConfigBuilderUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._DynamicConfigBuilderUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._DynamicConfigBuilderUnpinnedTabAreaBottom.Location = New System.Drawing.Point(8, 613)
        Me._DynamicConfigBuilderUnpinnedTabAreaBottom.Name = "_DynamicConfigBuilderUnpinnedTabAreaBottom"
        Me._DynamicConfigBuilderUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
        Me._DynamicConfigBuilderUnpinnedTabAreaBottom.Size = New System.Drawing.Size(931, 0)
        Me._DynamicConfigBuilderUnpinnedTabAreaBottom.TabIndex = 12
        '
        '_DynamicConfigBuilderAutoHideControl
        '
        Me._DynamicConfigBuilderAutoHideControl.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._DynamicConfigBuilderAutoHideControl.Location = New System.Drawing.Point(8, 491)
        Me._DynamicConfigBuilderAutoHideControl.Name = "_DynamicConfigBuilderAutoHideControl"
        Me._DynamicConfigBuilderAutoHideControl.Owner = Me.UltraDockManager1
        Me._DynamicConfigBuilderAutoHideControl.Size = New System.Drawing.Size(931, 100)
        Me._DynamicConfigBuilderAutoHideControl.TabIndex = 13
        '
        'DockableWindow1
        '
        Me.DockableWindow1.Controls.Add(Me.lvwStats)
        Me.DockableWindow1.Location = New System.Drawing.Point(0, 5)
        Me.DockableWindow1.Name = "DockableWindow1"
        Me.DockableWindow1.Owner = Me.UltraDockManager1
        Me.DockableWindow1.Size = New System.Drawing.Size(931, 117)
        Me.DockableWindow1.TabIndex = 24
        '
        'DockableWindow2
        '
        Me.DockableWindow2.Controls.Add(Me.lvwErrors)
        Me.DockableWindow2.Location = New System.Drawing.Point(-10000, 5)
        Me.DockableWindow2.Name = "DockableWindow2"
        Me.DockableWindow2.Owner = Me.UltraDockManager1
        Me.DockableWindow2.Size = New System.Drawing.Size(931, 117)
        Me.DockableWindow2.TabIndex = 25
        '
        'WindowDockingArea2
        '
        Me.WindowDockingArea2.Controls.Add(Me.DockableWindow1)
        Me.WindowDockingArea2.Controls.Add(Me.DockableWindow2)
        Me.WindowDockingArea2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WindowDockingArea2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WindowDockingArea2.Location = New System.Drawing.Point(8, 467)
        Me.WindowDockingArea2.Name = "WindowDockingArea2"
        Me.WindowDockingArea2.Owner = Me.UltraDockManager1
        Me.WindowDockingArea2.Size = New System.Drawing.Size(931, 146)
        Me.WindowDockingArea2.TabIndex = 15
        '
        'WindowDockingArea3
        '
        Me.WindowDockingArea3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WindowDockingArea3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WindowDockingArea3.Location = New System.Drawing.Point(8, 8)
        Me.WindowDockingArea3.Name = "WindowDockingArea3"
        Me.WindowDockingArea3.Owner = Me.UltraDockManager1
        Me.WindowDockingArea3.Size = New System.Drawing.Size(931, 119)
        Me.WindowDockingArea3.TabIndex = 0
        '
        'DynamicConfigBuilder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(947, 621)
        Me.Controls.Add(Me._DynamicConfigBuilderAutoHideControl)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.WindowDockingArea2)
        Me.Controls.Add(Me._DynamicConfigBuilderUnpinnedTabAreaTop)
        Me.Controls.Add(Me._DynamicConfigBuilderUnpinnedTabAreaBottom)
        Me.Controls.Add(Me._DynamicConfigBuilderUnpinnedTabAreaLeft)
        Me.Controls.Add(Me._DynamicConfigBuilderUnpinnedTabAreaRight)
        Me.Controls.Add(Me._DynamicConfigBuilder_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._DynamicConfigBuilder_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Left)
        Me.Controls.Add(Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Right)
        Me.Controls.Add(Me._DynamicConfigBuilder_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Bottom)
        Me.Controls.Add(Me._DynamicConfigBuilder_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._DynamicConfigBuilder_Toolbars_Dock_Area_1_Top)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "DynamicConfigBuilder"
        Me.Padding = New System.Windows.Forms.Padding(8)
        Me.ShowInTaskbar = False
        Me.Text = "DynamicConfigBuilder"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.utvObjects, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        Me.SplitContainer3.ResumeLayout(False)
        CType(Me.utvAssemblies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DockableWindow1.ResumeLayout(False)
        Me.DockableWindow2.ResumeLayout(False)
        Me.WindowDockingArea2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents utvObjects As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents utvAssemblies As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _DynamicConfigBuilder_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _DynamicConfigBuilder_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _DynamicConfigBuilder_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _DynamicConfigBuilder_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents PropertyGrid1 As System.Windows.Forms.PropertyGrid
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _DynamicConfigBuilder_Toolbars_Dock_Area_1_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _DynamicConfigBuilder_Toolbars_Dock_Area_1_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _DynamicConfigBuilder_Toolbars_Dock_Area_1_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _DynamicConfigBuilder_Toolbars_Dock_Area_1_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents _DynamicConfigBuilderAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
    Friend WithEvents DockableWindow1 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents lvwErrors As System.Windows.Forms.ListView
    Friend WithEvents errColDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents errColObject As System.Windows.Forms.ColumnHeader
    Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
    Friend WithEvents lvwStats As System.Windows.Forms.ListView
    Friend WithEvents statColDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents DockableWindow2 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents _DynamicConfigBuilderUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _DynamicConfigBuilderUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _DynamicConfigBuilderUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents WindowDockingArea2 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents _DynamicConfigBuilderUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents imglstErrors As System.Windows.Forms.ImageList
    Friend WithEvents WindowDockingArea3 As Infragistics.Win.UltraWinDock.WindowDockingArea
End Class
End Namespace
