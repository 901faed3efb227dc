' Hosts a layout editor made of an explorer bar of menu items, a tab control and a banner picture,
' built from the layout document's tree and kept in step with it. Each explorer bar group, item
' and tab stores its model node in Tag, and each add, insert, rename or delete updates that node
' alongside the UI and then calls NotifyProjectChanged; banner image changes follow the same
' pattern. Activating an explorer bar item rebuilds the tabs from that item's child nodes. Editor
' containers are built lazily, only for the tab being selected, and the previously selected tab's
' controls are disposed. Display mode gates editing: Runtime cancels the context menus, hides the
' default logo and may switch the tab style, and the mode is pushed into the built editor
' containers.
Imports Infragistics.Win.UltraWinExplorerBar
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinTabs
Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Layout.[Default].Documents
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Layout.[Default].Documents.LayoutTree
Imports Braretix.Gpl.Layout.[Default].Views.Template.Controls
Imports Braretix.Gpl.UI
Imports Infragistics.Win
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Network.Data
Imports Braretix.Win.Controls
Imports System.ComponentModel

Namespace Views.Template
Public Class DefaultLayoutTemplate

    ''' <summary>
    ''' Format arguments are the kind of element and its name, e.g. "tab" and "Main" give: Are you
    ''' sure you want to delete tab "Main" and all its content?
    ''' </summary>
    Public Const AreYouSureDelete As String = "Are you sure you want to delete {0} ""{1}"" and all its content?"

#Region "Private members"

    ''' <summary>
    ''' Taken from the current project at construction and set to Nothing on dispose, which also
    ''' detaches any Handles-based handlers bound through this WithEvents field.
    ''' </summary>
    Private WithEvents m_VariableManager As VariableManager

    Private m_LayoutDocument As DefaultLayoutDocument
    ''' <summary>
    ''' Menu shown when an explorer bar item is right-clicked (Add, Insert, Rename, Delete); the
    ''' target item is passed to the click handler through each menu item's Tag.
    ''' </summary>
    Private m_ExplorerBarContextMenuItem As New IGControls.IGContextMenu
    ''' <summary>
    ''' Menu shown when the explorer bar is right-clicked away from any item; it only offers
    ''' appending an item to the selected group.
    ''' </summary>
    Private m_ExplorerBarContextMenu As New IGControls.IGContextMenu


    Private WithEvents m_TabControlContextMenu As ContextMenuStrip
    Private WithEvents m_BannerImageContextMenu As ContextMenuStrip
    Private m_MnuRename As IGControls.IGMenuItem = Nothing
    Private m_MnuRemove As IGControls.IGMenuItem = Nothing
    Private m_MnuAddMenuItem As IGControls.IGMenuItem = Nothing
    Private m_MnuAddMenuItemOutSide As IGControls.IGMenuItem = Nothing
    Private m_MnuInsertMenuItem As IGControls.IGMenuItem = Nothing
    Private m_Application As GplApplication


    ''' <summary>
    ''' True while the picture box shows the built-in logo instead of the model's banner image; it
    ''' decides whether Remove does anything, whether the hover cue appears and whether Runtime mode
    ''' blanks the picture.
    ''' </summary>
    Private m_IsDefaultLogo As Boolean

    Private m_DisplayMode As DefaultLayoutDisplayMode = DefaultLayoutDisplayMode.Design
    ''' <summary>
    ''' Set on each right mouse-down over the explorer bar, Nothing when the click hits no item;
    ''' OnMenuItemClick ignores item commands while it is Nothing.
    ''' </summary>
    Private m_RightClickedMenuItem As UltraExplorerBarItem
    Private m_MeasurementSystem As MeasurementSystem?

    Private m_AllowMultipleSelection As Boolean

    Public Property AllowMultipleSelection() As Boolean
        Get
            Return m_AllowMultipleSelection
        End Get
        Set(ByVal value As Boolean)
            m_AllowMultipleSelection = value
        End Set
    End Property

    Public ReadOnly Property Application() As GplApplication
        Get
            Return m_Application
        End Get
    End Property
    Public ReadOnly Property LayoutDocument() As DefaultLayoutDocument
        Get
            Return m_LayoutDocument
        End Get
    End Property

    Public ReadOnly Property VariableManager() As VariableManager
        Get
            Return m_VariableManager
        End Get
    End Property

#End Region

#Region "Events"
    Public Event DisplayModeChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event MeasurementSystemChanged(ByVal sender As Object, ByVal e As LayoutTemplateMeasurementSystemEventArgs)
    Public Event SelectedEditorsChanged(ByVal sender As Object, ByVal e As SelectedEditorsChangedArgs)
#End Region

#Region "Display Mode"
    Public ReadOnly Property DisplayMode() As DefaultLayoutDisplayMode
        Get
            Return m_DisplayMode
        End Get
    End Property
#End Region


#Region "Constructor"

    ''' <summary>
    ''' Order matters: the document and application must be stored before InitExplorerBar reads the
    ''' layout tree, and InitializeComponent must run first so the explorer bar, tab control and
    ''' picture box exist when they are filled and given menus.
    ''' </summary>
    Public Sub New(ByVal document As DefaultLayoutDocument, ByVal application As GplApplication)

        m_Application = application
        m_VariableManager = application.ProjectManager.Project.VariableManager
        m_LayoutDocument = document

        Me.InitializeComponent()

        Me.InitExplorerBar()

        LoadBannerImage()
        CreateExplorerBarContextMenu()
        CreateTabControlContextMenu()
        CreateImageContextMenu()

        tabControl.TabPadding = New Size(3, 2)

    End Sub

    ''' <summary>
    ''' Disposes the editor containers of every tab and unhooks their selection events, then drops
    ''' the variable manager so its events no longer reach this template.
    ''' </summary>
    Private Sub OnDisposed() Handles Me.Disposed
        ClearTabControl()
        m_VariableManager = Nothing
    End Sub

#End Region

#Region "Initialize ExplorerBar"

    ''' <summary>
    ''' Rebuilds the explorer bar from the model: one group per child of the model's explorer bar
    ''' node, one item per child of each group. Drag copy and move are switched off, so items can
    ''' only be reordered through the menu commands, which also update the model.
    ''' </summary>
    Private Sub InitExplorerBar()
        ClearTabControl()
        explorerBar.Groups.Clear()
        explorerBar.ItemSettings.AllowDragCopy = ItemDragStyle.None
        explorerBar.ItemSettings.AllowDragMove = ItemDragStyle.None
        explorerBar.Tag = LayoutDocument.LayoutTree.ExplorerBar
        For Each groupNode As IDefaultLayoutTreeNode In LayoutDocument.LayoutTree.ExplorerBar.ChildNodes
            Me.CreateExplorerBarGroupFromModel(explorerBar, TryCast(groupNode, DefaultLayoutExplorerBarGroupNode))
        Next

        ' Activating the first item raises ActiveItemChanged, which runs RebuildLayout and builds
        ' the tabs for that item.
        If explorerBar.Groups(0).Items.Count <> 0 Then
            explorerBar.ActiveItem = explorerBar.Groups(0).Items(0)
        End If

    End Sub

    Private Sub CreateExplorerBarGroupFromModel(ByVal explorerBar As UltraExplorerBar, ByVal modelNode As DefaultLayoutExplorerBarGroupNode)
        Dim group As New UltraExplorerBarGroup()
        group.Text = modelNode.Name.Value
        group.Tag = modelNode
        explorerBar.Groups.Add(group)

        ' Children are cast with TryCast, so every child of a group node is expected to be an item
        ' node.
        For Each itemNode As IDefaultLayoutTreeNode In CType(modelNode, GenericLayoutNode).ChildNodes
            CreateExplorerBarGroupItemFromModel(group, TryCast(itemNode, DefaultLayoutExplorerBarItemsNode))
        Next

    End Sub

    Private Function CreateExplorerBarGroupItemFromModel(ByVal group As UltraExplorerBarGroup, ByVal modelNode As DefaultLayoutExplorerBarItemsNode) As UltraExplorerBarItem

        Return Me.CreateExplorerBarGroupItemFromModel(group, modelNode, -1)

    End Function

    Private Function CreateExplorerBarGroupItemFromModel(ByVal group As UltraExplorerBarGroup, ByVal modelNode As DefaultLayoutExplorerBarItemsNode, ByVal menuIndex As Integer) As UltraExplorerBarItem

        Dim item As New UltraExplorerBarItem()

        item.Text = modelNode.Name.Value
        item.Tag = modelNode

        ' Clamps the position into 0..Count and treats a negative index as append; with 3 items,
        ' -1 or 5 both give 3, while 1 inserts before the current second item.
        Dim index As Integer = If(menuIndex >= 0 AndAlso menuIndex <= group.Items.Count, menuIndex, group.Items.Count)
        group.Items.Insert(index, item)

        Return item

    End Function

    Private Function CreateTabFromModel(ByVal modelNode As DefaultLayoutTabContainerNode) As UltraTab

        Return Me.CreateTabFromModel(modelNode, -1)

    End Function

    Private Function CreateTabFromModel(ByVal modelNode As DefaultLayoutTabContainerNode, ByVal tabIndex As Integer) As UltraTab

        ' Same clamping as for explorer bar items: a negative or too large index appends, so the
        ' tab lands at the end of the collection.
        Dim tab As UltraTab = Me.tabControl.Tabs.Insert(If(tabIndex >= 0 AndAlso tabIndex <= Me.tabControl.Tabs.Count, tabIndex, Me.tabControl.Tabs.Count))
        tab.Text = modelNode.Name.Value
        tab.Tag = modelNode

        Return tab

    End Function
    ''' <summary>
    ''' Creates one editor container for a model container node, docks it to fill the tab page,
    ''' forwards its selection changes through OnSelectedEditorsChanged, and fills it with its
    ''' editor groups before BuildUI lays them out.
    ''' </summary>
    Private Sub CreateTabEditorContainer(ByVal tab As UltraTab, ByVal modelNode As DefaultLayoutEditorContainerNode)
        Dim editorContainerControl As New DefaultLayoutEditorContainerControl(Me)
        editorContainerControl.Name = modelNode.Name.Value
        editorContainerControl.Tag = modelNode
        editorContainerControl.Dock = DockStyle.Fill
        AddHandler editorContainerControl.SelectedEditorsChanged, AddressOf OnSelectedEditorsChanged
        tab.TabPage.Controls.Add(editorContainerControl)

        For Each itemNode As IDefaultLayoutTreeNode In CType(modelNode, GenericLayoutNode).ChildNodes
            editorContainerControl.AddEditorGroup(TryCast(itemNode, DefaultLayoutEditorGroupNode))
        Next

        editorContainerControl.BuildUI()
    End Sub

#End Region

#Region "Initialize Banner"

    ''' <summary>
    ''' Load banner image from model and set picture box content.
    ''' </summary>
    Private Sub LoadBannerImage()

        ' A model image is shown at its own aspect ratio; without one, the built-in logo is shown
        ' and the model is left without an image, so saving keeps no logo.
        If LayoutDocument.LayoutTree.Banner.Image IsNot Nothing Then
            Me.CalculatePictureBoxWidth(LayoutDocument.LayoutTree.Banner.Image)
            pbBannerImage.Image = Me.LayoutDocument.LayoutTree.Banner.Image
            m_IsDefaultLogo = False
        Else
            Dim defaultLogo As Bitmap = GplApplication.GetApplicationImage("DefaultLogo")
            pbBannerImage.Image = defaultLogo
            m_IsDefaultLogo = True
        End If

    End Sub

    ''' <summary>
    ''' Builds the Add Image / Remove Image menu for the banner; BannerImageContextMenuOpening
    ''' cancels it in Runtime mode.
    ''' </summary>
    Private Sub CreateImageContextMenu()

        m_BannerImageContextMenu = New ContextMenuStrip()
        pbBannerImage.ContextMenuStrip = m_BannerImageContextMenu

        Dim addImageItem As New ToolStripMenuItem("Add Image") With {.Image = GplApplication.GetApplicationImage("Plus")}
        Dim removeImageItem As New ToolStripMenuItem("Remove Image") With {.Image = GplApplication.GetApplicationImage("Delete")}

        m_BannerImageContextMenu.Items.Add(addImageItem)
        m_BannerImageContextMenu.Items.Add(removeImageItem)

        AddHandler m_BannerImageContextMenu.Opening, AddressOf BannerImageContextMenuOpening
        AddHandler addImageItem.Click, AddressOf BannerImageAdd_Click
        AddHandler removeImageItem.Click, AddressOf BannerImageRemove_Click
    End Sub

    Private Sub BannerImageAdd_Click(sender As Object, e As EventArgs)

        Using imageOpenFileDialog As New OpenFileDialog

            imageOpenFileDialog.Filter = "Images (*.png;*.jpg;*.bmp)|*.png;*.jpg;*.bmp"
            imageOpenFileDialog.Multiselect = False

            If imageOpenFileDialog.ShowDialog = DialogResult.OK Then
                Try
                    ' The template's current Width and Height are passed along with the file name.
                    ' GDI+ reports unreadable or unsupported image files as OutOfMemoryException,
                    ' which is why that exception gets the corrupted-file message; an
                    ' ArgumentException leaves the banner unchanged without a message.
                    Dim bitmap = ImageTools.GetBitmapFromFile(imageOpenFileDialog.FileName, Width, Height)

                    If bitmap IsNot Nothing Then
                        ' The width is computed before the image is assigned so the picture box is
                        ' sized to the new image's aspect ratio.
                        CalculatePictureBoxWidth(bitmap)

                        pbBannerImage.Image = bitmap
                        LayoutDocument.LayoutTree.Banner.Image = bitmap
                        m_Application.ProjectManager.Project.NotifyProjectChanged()
                        m_IsDefaultLogo = False
                    End If

                Catch ex As OutOfMemoryException
                    MessageBox.Show(
                        "The file can not be read. The file might be corrupted or be of an unsupported file format.",
                        ApplicationInformation.ApplicationName,
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                Catch ex As ArgumentException
                    'Does nothing
                End Try
            End If
        End Using
    End Sub

    Private Sub BannerImageRemove_Click(sender As Object, e As EventArgs)
        ' Only a custom image can be removed; with the default logo showing, the command does
        ' nothing.
        If pbBannerImage.Image IsNot Nothing AndAlso Not m_IsDefaultLogo Then
            If MessageBox.Show("Are you sure you want to remove this image?",
                ApplicationInformation.ApplicationName,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                Dim defaultLogo As Bitmap = GplApplication.GetApplicationImage("DefaultLogo")

                CalculatePictureBoxWidth(defaultLogo)

                pbBannerImage.Image = defaultLogo

                m_IsDefaultLogo = True
                ' Clearing the model image makes later calls to LoadBannerImage fall back to the
                ' default logo.
                LayoutDocument.LayoutTree.Banner.Image = Nothing
                m_Application.ProjectManager.Project.NotifyProjectChanged()
            End If
        End If
    End Sub

    Private Sub BannerImageContextMenuOpening(ByVal sender As Object, ByVal e As CancelEventArgs)
        If m_DisplayMode = DefaultLayoutDisplayMode.Runtime Then
            e.Cancel = True
        End If
    End Sub

#End Region

#Region "Initialize TabControl"

    ''' <summary>
    ''' The tab menu is not attached to the tab control; TabControlHeader_MouseUp shows it only for
    ''' right-clicks over the tab header area, so right-clicks inside the page content do not open
    ''' it.
    ''' </summary>
    Private Sub CreateTabControlContextMenu()

        m_TabControlContextMenu = New ContextMenuStrip
        Dim addItem As New ToolStripMenuItem("Add") With {.Image = GplApplication.GetApplicationImage("Plus")}
        Dim insertItem As New ToolStripMenuItem("Insert") With {.Image = GplApplication.GetApplicationImage("Plus")}
        Dim deleteItem As New ToolStripMenuItem("Delete") With {.Image = GplApplication.GetApplicationImage("Delete")}
        Dim renameItem As New ToolStripMenuItem("Rename") With {.Image = GplApplication.GetApplicationImage("Rename")}

        m_TabControlContextMenu.Items.Add(addItem)
        m_TabControlContextMenu.Items.Add(insertItem)
        m_TabControlContextMenu.Items.Add(renameItem)
        m_TabControlContextMenu.Items.Add(deleteItem)

        AddHandler m_TabControlContextMenu.Opening, AddressOf ContextMenuStrip_Opening
        AddHandler addItem.Click, AddressOf TabControlAddTab_Click
        AddHandler insertItem.Click, AddressOf TabControlInsertTab_Click
        AddHandler deleteItem.Click, AddressOf TabControlRemoveTab_Click
        AddHandler renameItem.Click, AddressOf TabControlRenameTab_Click

        AddHandler tabControl.MouseUp, AddressOf TabControlHeader_MouseUp

    End Sub


    ''' <summary>
    ''' Hit-tests the tab control's UI elements for the header area so the menu appears only over
    ''' the row of tab headers, at the click position.
    ''' </summary>
    Private Sub TabControlHeader_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)

        If e.Button = Windows.Forms.MouseButtons.Right Then

            Dim tabHeaderArea As UIElement = tabControl.UIElement.GetDescendant(GetType(TabHeaderAreaUIElement))
            If (tabHeaderArea IsNot Nothing) Then

                If tabHeaderArea.Rect.Contains(e.Location) Then

                    m_TabControlContextMenu.Show(tabControl, e.Location)
                End If

            End If
        End If

        ' Forwards the mouse-up to the template's own OnMouseUp, with coordinates still relative
        ' to the tab control.
        MyBase.OnMouseUp(e)

    End Sub

    ''' <summary>
    ''' With the second of three tabs selected (index 1), Add creates the new tab at index 2,
    ''' directly after it.
    ''' </summary>
    Private Sub TabControlAddTab_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' Add after selected tab
        AddNewTab(tabControl.SelectedTab.Index + 1)

    End Sub

    ''' <summary>
    ''' With the second tab selected (index 1), Insert creates the new tab at index 1 and the old
    ''' tab moves to index 2.
    ''' </summary>
    Private Sub TabControlInsertTab_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' Add before selected tab (result is - new tab = selected tab index and other items index = previous index + 1)
        AddNewTab(tabControl.SelectedTab.Index)

    End Sub

    ''' <summary>
    ''' The node is inserted into the active explorer item's model children at the same index as the
    ''' UI tab, which keeps tab index equal to child index; tabControl_SelectedTabChanged depends on
    ''' this when it looks up the node by e.Tab.Index. Nothing happens when no explorer item is
    ''' active.
    ''' </summary>
    Private Sub AddNewTab(ByVal index As Integer)

        If explorerBar.ActiveItem IsNot Nothing Then

            Dim tabNode As New DefaultLayoutTabContainerNode()
            ' The new node is completed by EnsureIntegrity before being inserted into the model
            ' and given a tab.
            tabNode.EnsureIntegrity()

            explorerBar.ActiveItem.Tag.ChildNodes.Insert(index, tabNode)

            Dim tab As UltraTab = CreateTabFromModel(tabNode, index)
            ' Selecting the new tab raises SelectedTabChanged, which disposes the previous tab's
            ' editors and builds the new tab's content from its node.
            Me.tabControl.SelectedTab = tab
            m_Application.ProjectManager.Project.NotifyProjectChanged()

        End If

    End Sub

    Private Sub TabControlRenameTab_Click(ByVal sender As Object, ByVal e As EventArgs)


        ' InputBox returns an empty string on Cancel, which the next test treats as no change, as
        ' it does an unchanged name.
        Dim newTabName As String = InputBox("Enter the new tab name", ApplicationInformation.ApplicationName, tabControl.SelectedTab.Text)
        If Not String.IsNullOrEmpty(newTabName) AndAlso Not String.Equals(tabControl.SelectedTab.Text, newTabName) Then
            tabControl.SelectedTab.Text = newTabName

            CType(tabControl.SelectedTab.Tag, DefaultLayoutTabContainerNode).Name.Value = newTabName
            m_Application.ProjectManager.Project.NotifyProjectChanged()
        End If

    End Sub

    Private Sub TabControlRemoveTab_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' The last remaining tab cannot be deleted, so an explorer item always keeps at least one
        ' tab from this menu.
        If tabControl.Tabs.Count > 1 Then
            If MessageBox.Show(String.Format(AreYouSureDelete, "tab", tabControl.SelectedTab.Text),
                ApplicationInformation.ApplicationName,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                ' The model node is removed before the UI tab, and the tab is disposed after
                ' leaving the collection.
                CType(tabControl.SelectedTab.Tag, DefaultLayoutTabContainerNode).Remove()
                Dim tab As UltraTab = tabControl.SelectedTab
                tabControl.Tabs.Remove(tab)
                tab.Dispose()
                m_Application.ProjectManager.Project.NotifyProjectChanged()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs before the tab menu shows: in Runtime mode it cancels the menu; otherwise it selects
    ''' the tab under the mouse so that Add, Insert, Rename and Delete act on the tab that was
    ''' right-clicked, not on the previously selected one.
    ''' </summary>
    Private Sub ContextMenuStrip_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles m_TabControlContextMenu.Opening
        If m_DisplayMode = DefaultLayoutDisplayMode.Runtime Then
            e.Cancel = True
        Else

            Dim hitElement As UIElement = tabControl.UIElement.ElementFromPoint(tabControl.UIElement.CurrentMousePosition)
            If hitElement IsNot Nothing Then
                Dim uiTabItem As TabItemUIElement = hitElement.GetAncestor(GetType(TabItemUIElement))
                If uiTabItem IsNot Nothing Then
                    Dim tabToSelect As UltraTab = uiTabItem.TabItem
                    tabControl.SelectedTab = tabToSelect
                End If
            End If

        End If
    End Sub


#End Region


#Region "Initialize ExplorerBar ContextMenu"

    ''' <summary>
    ''' Builds both explorer bar menus once; all five commands share OnMenuItemClick, which tells
    ''' them apart by reference. The two Add entries are separate objects so the handler can
    ''' distinguish adding after an item from appending to the group.
    ''' </summary>
    Private Sub CreateExplorerBarContextMenu()

        AddHandler Me.explorerBar.ContextMenuInitializing, AddressOf explorerBar_ContextMenuInitializing
        m_MnuRename = New Infragistics.Win.IGControls.IGMenuItem("Rename", AddressOf OnMenuItemClick) With {.Image = GplApplication.GetApplicationImage("Rename")}
        m_MnuRemove = New Infragistics.Win.IGControls.IGMenuItem("Delete", AddressOf OnMenuItemClick) With {.Image = GplApplication.GetApplicationImage("Delete")}
        m_MnuAddMenuItem = New Infragistics.Win.IGControls.IGMenuItem("Add", AddressOf OnMenuItemClick) With {.Image = GplApplication.GetApplicationImage("Plus")}
        m_MnuInsertMenuItem = New Infragistics.Win.IGControls.IGMenuItem("Insert", AddressOf OnMenuItemClick) With {.Image = GplApplication.GetApplicationImage("Plus")}
        m_MnuAddMenuItemOutSide = New Infragistics.Win.IGControls.IGMenuItem("Add", AddressOf OnMenuItemClick) With {.Image = GplApplication.GetApplicationImage("Plus")}

        m_ExplorerBarContextMenuItem.MenuItems.AddRange(
        New System.Windows.Forms.MenuItem() {
                      DirectCast(m_MnuAddMenuItem, System.Windows.Forms.MenuItem),
                      DirectCast(m_MnuInsertMenuItem, System.Windows.Forms.MenuItem),
                      DirectCast(m_MnuRename, System.Windows.Forms.MenuItem),
                      DirectCast(m_MnuRemove, System.Windows.Forms.MenuItem)})

        m_ExplorerBarContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {DirectCast(m_MnuAddMenuItemOutSide, System.Windows.Forms.MenuItem)})

    End Sub

    ''' <summary>
    ''' Chooses the menu per right-click: none in Runtime mode, the item menu when an item was hit,
    ''' else the group-level menu. Rename is enabled only when the item's resolved settings allow
    ''' editing.
    ''' </summary>
    Private Sub explorerBar_ContextMenuInitializing(ByVal sender As Object, ByVal e As UltraWinExplorerBar.CancelableContextMenuInitializingEventArgs)

        If m_DisplayMode = DefaultLayoutDisplayMode.Runtime Then
            e.Cancel = True
        Else
            Dim eventItem As UltraExplorerBarItem = e.Item
            If eventItem IsNot Nothing Then
                m_MnuRename.Enabled = eventItem.SettingsResolved.AllowEdit

                ' Each click handler reads its target item back from Tag, so the tags are
                ' refreshed on every opening.
                m_MnuRename.Tag = eventItem
                m_MnuRemove.Tag = eventItem
                m_MnuInsertMenuItem.Tag = eventItem
                m_MnuAddMenuItem.Tag = eventItem
                e.ContextMenu = m_ExplorerBarContextMenuItem
            Else
                e.ContextMenu = m_ExplorerBarContextMenu
            End If

        End If

    End Sub

    ''' <summary>
    ''' Item commands run only when a target item is in Tag and the last right mouse-down hit an
    ''' item; explorerBar_MouseDown has already made that item active, so Insert and Add can use
    ''' ActiveItem.Index.
    ''' </summary>
    Private Sub OnMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)

        Dim menuItem As IGControls.IGMenuItem = sender

        Dim eventItem As UltraExplorerBarItem = Nothing

        If menuItem IsNot Nothing Then
            eventItem = menuItem.Tag
        End If

        If eventItem IsNot Nothing AndAlso m_RightClickedMenuItem IsNot Nothing Then

            If sender Is m_MnuRename Then
                ' Rename only puts the item into in-place edit mode; the model is updated later in
                ' explorerBar_ItemExitedEditMode.
                eventItem.Rename()
            ElseIf sender Is m_MnuRemove Then

                If MessageBox.Show(String.Format(AreYouSureDelete, "menu item", eventItem.Text),
                ApplicationInformation.ApplicationName,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                    CType(eventItem.Tag, DefaultLayoutExplorerBarItemsNode).Remove()

                    Dim group As UltraExplorerBarGroup = eventItem.Group

                    If group.Items.Count > 1 Then
                        Dim currentItemIndex As Integer = group.Items.IndexOf(eventItem)
                        ' A neighbour is activated before the item is removed: deleting index 2
                        ' activates index 1, deleting index 0 activates index 1, the next item.
                        ' Activation triggers RebuildLayout for that neighbour.
                        explorerBar.ActiveItem = group.Items(If(currentItemIndex > 0, currentItemIndex - 1, 1))
                    Else
                        ' When the deleted item is the group's only one, nothing else can become
                        ' active, so only the banner title is cleared here.
                        lblBannerTitle.Text = String.Empty
                    End If

                    group.Items.Remove(eventItem)
                    m_Application.ProjectManager.Project.NotifyProjectChanged()

                End If
            Else
                If sender Is m_MnuInsertMenuItem Then
                    ' With the active item at index 2, Insert creates the new item at index 2 and
                    ' Add at index 3.
                    AddNewMenuItem(explorerBar.ActiveItem.Index)
                ElseIf sender Is m_MnuAddMenuItem Then
                    AddNewMenuItem(explorerBar.ActiveItem.Index + 1)
                End If

            End If

        ElseIf sender Is m_MnuAddMenuItemOutSide Then
            ' Appends to the end of the currently selected group, since no item was hit.
            AddNewMenuItem(explorerBar.SelectedGroup.Items.Count)
        End If

    End Sub

    ''' <summary>
    ''' Inserts the new node into the selected group's model children and the new UI item at the
    ''' same index, keeping both orders aligned; activating the new item rebuilds the tabs for its
    ''' (initially empty or default) children.
    ''' </summary>
    Private Sub AddNewMenuItem(ByVal index As Integer)

        Dim menuNode As New DefaultLayoutExplorerBarItemsNode()
        menuNode.EnsureIntegrity()

        explorerBar.SelectedGroup.Tag.ChildNodes.Insert(index, menuNode)
        explorerBar.ActiveItem = CreateExplorerBarGroupItemFromModel(explorerBar.SelectedGroup, menuNode, index)

        m_Application.ProjectManager.Project.NotifyProjectChanged()

    End Sub


    '***
    ' Menu rename end
    '***
    Private Sub explorerBar_ItemExitedEditMode(ByVal sender As Object, ByVal e As UltraWinExplorerBar.ItemEventArgs) Handles explorerBar.ItemExitedEditMode
        Dim menuItemNode As DefaultLayoutExplorerBarItemsNode = CType(e.Item.Tag, DefaultLayoutExplorerBarItemsNode)

        ' The model, banner title and change notification are touched only if the edited text
        ' differs from the stored name, so leaving edit mode without changes does not mark the
        ' project changed.
        If Not String.Equals(menuItemNode.Name.Value, e.Item.Text) Then
            menuItemNode.Name.Value = e.Item.Text
            lblBannerTitle.Text = e.Item.Text
            m_Application.ProjectManager.Project.NotifyProjectChanged()
        End If

    End Sub

#End Region


#Region "Handle selection to rebuild layout"

    '***
    ' Layout
    ' Called when the default explorer bar item is changed by the user.
    '
    ' Create tab based on the new selected item
    '***
    Private Sub explorerBar_ActiveItemChanged(ByVal sender As Object, ByVal e As UltraWinExplorerBar.ItemEventArgs) Handles explorerBar.ActiveItemChanged
        RebuildLayout()
    End Sub

    ''' <summary>
    ''' Clears all tabs and recreates one tab per child node of the active item, with layout
    ''' suspended until the end even if an exception occurs. Selecting the first tab triggers
    ''' SelectedTabChanged, which builds that tab's editors; the tab style is refreshed because it
    ''' depends on the tab count.
    ''' </summary>
    Private Sub RebuildLayout()
        Try
            LayoutLogic.SuspendLayout(Me)
            ClearTabControl()
            If explorerBar.ActiveItem IsNot Nothing Then

                For Each tabNode As Object In explorerBar.ActiveItem.Tag.ChildNodes
                    Me.CreateTabFromModel(CType(tabNode, DefaultLayoutTabContainerNode))
                Next

                tabControl.SelectedTab = tabControl.Tabs(0)

                lblBannerTitle.Text = explorerBar.ActiveItem.Text
                Me.RefreshTabStyle()
            End If
        Finally
            LayoutLogic.ResumeLayout(Me)
        End Try
    End Sub

#End Region

    Private Sub explorerBar_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles explorerBar.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Right-clicking an item also activates it, so the explorer bar and tabs switch to
            ' that item before its context menu opens.
            m_RightClickedMenuItem = explorerBar.ItemFromPoint(e.X, e.Y)
            If m_RightClickedMenuItem IsNot Nothing Then
                explorerBar.ActiveItem = m_RightClickedMenuItem
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the selected tab holds editor controls: the previous tab's controls are disposed and
    ''' the new tab is filled from its model node if its page is empty. The node is found by
    ''' position, so tab order must match the active item's child order.
    ''' </summary>
    Private Sub tabControl_SelectedTabChanged(ByVal sender As Object, ByVal e As UltraWinTabControl.SelectedTabChangedEventArgs) Handles tabControl.SelectedTabChanged

        If e.Tab IsNot Nothing AndAlso explorerBar.ActiveItem IsNot Nothing Then
            If Not e.PreviousSelectedTab Is Nothing Then
                DisposeTabControls(e.PreviousSelectedTab)
            End If

            If e.Tab.TabPage.Controls.Count = 0 Then
                Dim tabNode As DefaultLayoutTabContainerNode = TryCast(DirectCast(explorerBar.ActiveItem.Tag, DefaultLayoutExplorerBarItemsNode).ChildNodes(e.Tab.Index), DefaultLayoutTabContainerNode)
                LayoutLogic.SuspendLayout(e.Tab.TabPage)
                For Each editorContainerNode As IDefaultLayoutTreeNode In CType(tabNode, GenericLayoutNode).ChildNodes
                    CreateTabEditorContainer(e.Tab, CType(editorContainerNode, DefaultLayoutEditorContainerNode))
                Next
                ' The new containers receive the current display mode, since SetDisplayMode(mode)
                ' only reached tabs that were already built.
                Me.SetDisplayMode(Me.m_DisplayMode, e.Tab)
                LayoutLogic.ResumeLayout(e.Tab.TabPage)
            End If
        End If

    End Sub

#Region "Toggle DisplayMode"

    ''' <summary>
    ''' The hand cursor and border appear only in Design mode while the default logo is shown.
    ''' </summary>
    Private Sub pbBannerImage_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles pbBannerImage.MouseEnter
        If m_DisplayMode = DefaultLayoutDisplayMode.Design AndAlso m_IsDefaultLogo Then
            Me.Cursor = Cursors.Hand
            pbBannerImage.BorderStyle = BorderStyle.FixedSingle
        End If
    End Sub

    Private Sub pbBannerImage_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles pbBannerImage.MouseLeave
        Me.Cursor = Cursors.Default
        pbBannerImage.BorderStyle = BorderStyle.None
    End Sub

    ''' <summary>
    ''' Stores the mode, pushes it into every tab's editor container, then shows or hides the
    ''' default logo and refreshes the tab style before raising DisplayModeChanged. Tabs without
    ''' content are skipped and get the mode when they are built.
    ''' </summary>
    Public Sub SetDisplayMode(ByVal displayMode As DefaultLayoutDisplayMode)

        Me.m_DisplayMode = displayMode

        Dim e As Infragistics.Win.UltraWinTabControl.UltraTabsCollection.TabEnumerator = tabControl.Tabs.GetEnumerator()
        Dim tab As UltraTab
        Do While e.MoveNext()
            tab = e.Current
            Me.SetDisplayMode(displayMode, tab)
        Loop

        Select Case m_DisplayMode
            Case DefaultLayoutDisplayMode.Runtime
                Me.DisableDefaultBannerImage()
            Case DefaultLayoutDisplayMode.Design
                Me.EnableDefaultBannerImage()
        End Select

        Me.RefreshTabStyle()

        RaiseEvent DisplayModeChanged(Me, EventArgs.Empty)

    End Sub

    Private Sub SetDisplayMode(ByVal displayMode As DefaultLayoutDisplayMode, ByVal tab As UltraTab)
        ' Only the first control on the page is considered, since each page normally holds its
        ' editor containers docked from index 0.
        If tab.TabPage.Controls.Count > 0 Then
            Dim viewControls = TryCast(tab.TabPage.Controls(0), DefaultLayoutEditorContainerControl)
            If viewControls IsNot Nothing Then
                viewControls.ToggleDisplayMode(displayMode)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Nullable, so Nothing means no measurement system. MeasurementSystemChanged is raised only
    ''' when the new value differs, including changes to or from Nothing, and it carries both the
    ''' old and new values.
    ''' </summary>
    Public Property MeasurementSystem() As Global.System.Nullable(Of Braretix.Network.Data.MeasurementSystem)
        Get
            Return m_MeasurementSystem
        End Get
        Set(ByVal value As Global.System.Nullable(Of Braretix.Network.Data.MeasurementSystem))
            If Not m_MeasurementSystem.Equals(value) Then
                Dim oldSystem As Global.System.Nullable(Of Braretix.Network.Data.MeasurementSystem)
                oldSystem = m_MeasurementSystem
                m_MeasurementSystem = value
                Me.OnMeasurementSystemChanged(oldSystem, value)
            End If
        End Set
    End Property

    Protected Overridable Sub OnMeasurementSystemChanged(oldSystem As Global.System.Nullable(Of Braretix.Network.Data.MeasurementSystem), newSystem As Global.System.Nullable(Of Braretix.Network.Data.MeasurementSystem))
        RaiseEvent MeasurementSystemChanged(Me, New LayoutTemplateMeasurementSystemEventArgs(Me, oldSystem, newSystem))
    End Sub

#Region "Tab controls"
    ''' <summary>
    ''' The tabs are copied to a list first so the tab collection is not being enumerated while tabs
    ''' and their controls are disposed.
    ''' </summary>
    Private Sub ClearTabControl()

        Dim allTabs As New List(Of Infragistics.Win.UltraWinTabControl.UltraTab)

        Dim tabEnumerator As Infragistics.Win.UltraWinTabControl.UltraTabsCollection.TabEnumerator = tabControl.Tabs.GetEnumerator()
        Dim tab As UltraTab
        Do While tabEnumerator.MoveNext()
            tab = tabEnumerator.Current
            allTabs.Add(tab)
        Loop


        For Each tabToDispose As UltraTab In allTabs
            Me.DisposeTabControls(tabToDispose)
            tabToDispose.Dispose()
        Next

    End Sub

    ''' <summary>
    ''' Snapshots the page's controls before disposing them. Editor containers get their selection
    ''' cleared and their SelectedEditorsChanged handler removed first, so a disposed container can
    ''' no longer raise selection events through this template.
    ''' </summary>
    Private Sub DisposeTabControls(ByVal tab As UltraTab)

        Dim tabToRelease As UltraTab = tab
        If Not tabToRelease.TabPage Is Nothing AndAlso tabToRelease.TabPage.Controls.Count <> 0 Then

            Dim objs As New List(Of Control)

            Dim views As IEnumerator = tabToRelease.TabPage.Controls.GetEnumerator()
            Dim view As Object
            Do While views.MoveNext()
                view = views.Current
                objs.Add(view)
            Loop

            For Each obj As Control In objs
                If TypeOf obj Is DefaultLayoutEditorContainerControl Then
                    CType(obj, DefaultLayoutEditorContainerControl).ClearSelection()
                    RemoveHandler CType(obj, DefaultLayoutEditorContainerControl).SelectedEditorsChanged, AddressOf OnSelectedEditorsChanged
                End If
                obj.Dispose()
            Next
        End If
    End Sub

#End Region


#Region "Banner"

    ''' <summary>
    ''' Enable default banner image
    ''' </summary>
    Private Sub EnableDefaultBannerImage()
        LoadBannerImage()
    End Sub

    ''' <summary>
    ''' Disable default banner image
    ''' </summary>
    Private Sub DisableDefaultBannerImage()
        ' Only the built-in logo is hidden in Runtime mode; a custom banner image stays visible.
        If m_IsDefaultLogo Then
            pbBannerImage.BorderStyle = BorderStyle.None
            pbBannerImage.Image = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Calculate the width needed for the picture box to display the whole image
    ''' according to the picture box height.
    ''' </summary>
    ''' <param name="bannerImage">The image to display</param>
    Private Sub CalculatePictureBoxWidth(ByVal bannerImage As Image)
        ' Keeps the image's aspect ratio at the box's current height: a 400×100 image in a box 50
        ' high gives a width of 400 × 50 / 100 = 200.
        Dim displayWidth As Double = (((bannerImage.Width * pbBannerImage.Height)) / bannerImage.Height)
        pbBannerImage.Width = CInt(displayWidth)
    End Sub

#End Region

#Region "Tabs style"
    ''' <summary>
    ''' Tabs are hidden if the user is in User Approval display mode and there is only one tab.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshTabStyle()

        ' Switches to wizard style only for a single tab in Runtime mode; Design mode and
        ' multi-tab layouts keep state-button headers.
        If Me.m_DisplayMode = DefaultLayoutDisplayMode.Runtime AndAlso Me.tabControl.Tabs.Count = 1 Then
            Me.tabControl.Style = UltraTabControlStyle.Wizard
        Else
            Me.tabControl.Style = UltraTabControlStyle.StateButtons
        End If

    End Sub
#End Region

#Region "SelectionChanged"
    ''' <summary>
    ''' Re-raises an editor container's selection change with the template as sender, so listeners
    ''' only subscribe to the template.
    ''' </summary>
    Private Sub OnSelectedEditorsChanged(sender As Object, e As SelectedEditorsChangedArgs)
        RaiseEvent SelectedEditorsChanged(Me, e)
    End Sub
#End Region

#Region "Change General Color Properties"
    Private Sub DefaultLayoutTemplate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Only checks that a Boolean property with this name is registered; its value is not read
        ' here. When present, both gradient colours of each appearance get the same colour, which
        ' gives a flat fill.
        If CustomizablePropertyManager.Exists(GetType(Boolean), "ChangeGeneralColor") Then

            tabControl.SelectedTabAppearance.BackColor2 = CustomizablePropertyManager.GetPropertyValue(Of Color)("SelectedColor")
            tabControl.SelectedTabAppearance.BackColor = CustomizablePropertyManager.GetPropertyValue(Of Color)("SelectedColor")
            tabControl.SelectedTabAppearance.ForeColor = Color.Black

            tabControl.HotTrackAppearance.BackColor = CustomizablePropertyManager.GetPropertyValue(Of Color)("HotTrackColor")
            tabControl.HotTrackAppearance.BackColor2 = CustomizablePropertyManager.GetPropertyValue(Of Color)("HotTrackColor")
            tabControl.HotTrackAppearance.ForeColor = Color.Black

            'Change Color for selected Menu Item in ExplorerBar
            explorerBar.ItemSettings.AppearancesSmall.ActiveAppearance.BackColor = CustomizablePropertyManager.GetPropertyValue(Of Color)("SelectedColor")
            explorerBar.ItemSettings.AppearancesSmall.ActiveAppearance.BackColor2 = CustomizablePropertyManager.GetPropertyValue(Of Color)("SelectedColor")

            explorerBar.ItemSettings.AppearancesSmall.HotTrackAppearance.BackColor = CustomizablePropertyManager.GetPropertyValue(Of Color)("HotTrackColor")
            explorerBar.ItemSettings.AppearancesSmall.HotTrackAppearance.BackColor2 = CustomizablePropertyManager.GetPropertyValue(Of Color)("HotTrackColor")
        End If
    End Sub
#End Region


End Class
End Namespace
