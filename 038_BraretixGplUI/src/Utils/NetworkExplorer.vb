' Shows network objects below RootObject as an UltraTree. Nodes are built recursively from each
' object's child lists and filtered in three ways: by the visible, expandable and auto-load type
' lists, by an optional DeviceQuery, and by the AddingNetworkObjectNode event. Devices are picked
' either with check boxes, tracked in m_CheckedDeviceNodes, or by ordinary node selection,
' depending on AllowMultipleSelection. Check changes spread up to ancestors and down to visible
' descendants, and m_ManualChange stops programmatic changes from spreading again. Set the type
' lists, DeviceQuery and RootObject before calling LoadTreeView.
Imports Infragistics.Shared
Imports Braretix.Network.Data
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Shared.Tools
Imports System.ComponentModel
Imports Braretix.Shared.Runtime
Namespace Utils
Public Class NetworkExplorer
#Region " Initialisation "
    ''' <summary>
    ''' change les images dans la treeview
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ChangeImages()
        ' Runs only when the customization store has the ChangeTreeNodeImages entry. The five
        ' bitmaps replace the image list in this order, and GetImageForObject relies on those
        ' positions.
        If CustomizablePropertyManager.Exists(Me.GetType, "ChangeTreeNodeImages") Then
            Dim nodeImages As New Braretix.Shared.Collections.PowerList(Of Bitmap)
            nodeImages.Add(CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "Network"), Bitmap))
            nodeImages.Add(CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "DeviceFolder"), Bitmap))
            nodeImages.Add(CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "DeviceOffline"), Bitmap))
            nodeImages.Add(CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "DeviceNotCommissionned"), Bitmap))
            nodeImages.Add(CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "DeviceOnline"), Bitmap))
            Me.m_ImageList.Images.Clear()
            Me.m_ImageList.Images.AddRange(nodeImages.ToArray)
        End If
    End Sub

#End Region


    ''' <summary>
    ''' There is no backing field: the mode is the tree-wide NodeStyle. Any code that sets
    ''' Override.NodeStyle to CheckBox therefore also switches SelectedDevice to check-box mode.
    ''' </summary>
    <DefaultValue(False)> _
    Public Property AllowMultipleSelection() As Boolean
        Get
            Return (Override.NodeStyle = NodeStyle.CheckBox)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Override.NodeStyle = NodeStyle.CheckBox
            Else
                Override.NodeStyle = NodeStyle.Default
            End If
        End Set
    End Property

#Region " Network object selection "

    ''' <summary>
    ''' Devices the caller asked for. UpdateDeviceSelection marks nodes against this list, while the
    ''' current selection is read from the checked nodes or SelectedNodes instead.
    ''' </summary>
    Private m_SelectedDevices As New List(Of IDevice)
    ''' <summary>
    ''' Kept up to date by OnAfterCheck. Device nodes are appended when checked and dropped when no
    ''' longer checked, so the list is in check order.
    ''' </summary>
    Private m_CheckedDeviceNodes As New List(Of UltraTreeNode)

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SelectedDevices() As List(Of IDevice)
        Get
            ' Reads from the checked nodes, not from m_SelectedDevices, so it reflects check-box
            ' state only. A device that was just set appears only if its node exists and got
            ' checked.
            Dim result As New List(Of IDevice)
            For Each node As UltraTreeNode In m_CheckedDeviceNodes
                result.Add(CType(node.Tag, IDevice))
            Next
            Return result
        End Get
        Set(ByVal newSelection As List(Of IDevice))
            ' Nothing becomes an empty list so that Contains can be called safely. The whole tree
            ' is then re-marked from the top, which unchecks or deselects every device that is not
            ' in the list.
            m_SelectedDevices = newSelection
            If m_SelectedDevices Is Nothing Then
                m_SelectedDevices = New List(Of IDevice)
            End If
            UpdateDeviceSelection(Nothing)
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
      Public Property SelectedDevice() As IDevice
        Get
            ' In check-box mode the device checked first wins. Otherwise the first selected node
            ' is used, and if it is a folder or a network the result is Nothing.
            If AllowMultipleSelection Then
                If m_CheckedDeviceNodes.Count = 0 Then
                    Return Nothing
                Else
                    Return CType(m_CheckedDeviceNodes(0).Tag, IDevice)
                End If
            Else
                If Me.SelectedNodes.Count = 0 Then
                    Return Nothing
                Else
                    If TypeOf Me.SelectedNodes(0).Tag Is IDevice Then
                        Return CType(Me.SelectedNodes(0).Tag, IDevice)
                    Else
                        Return Nothing
                    End If
                End If
            End If
        End Get
        Set(ByVal newSelection As IDevice)
            ' Appends to the requested list without re-marking the tree. The change takes effect
            ' at the next UpdateDeviceSelection, which LoadTreeView and the SelectedDevices setter
            ' run.
            If m_SelectedDevices Is Nothing Then
                m_SelectedDevices = New List(Of IDevice)
            End If

            m_SelectedDevices.Add(newSelection)
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property CheckedDeviceNodes() As List(Of UltraTreeNode)
        Get
            ' Hands out the internal list itself, so callers who change it also change what
            ' SelectedDevices and SelectedDevice report.
            Return m_CheckedDeviceNodes
        End Get
    End Property

#End Region


#Region " Tree view properties "

    ''' <summary>
    ''' Must be set before LoadTreeView, which reads its Name for the root node.
    ''' </summary>
    Private m_RootObject As INetworkObject
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property RootObject() As INetworkObject
        Get
            Return m_RootObject
        End Get
        Set(ByVal Value As INetworkObject)
            m_RootObject = Value
        End Set
    End Property

#End Region

#Region " Tree view loading "

    ' Set of properties guiding the way the tree view loads
    Private m_RemoveEmptyNodes As Boolean = True
    ''' <summary>
    ''' When True, an auto-loaded non-device node that is left with no children after loading is
    ''' removed.
    ''' </summary>
    <DefaultValue(True)> _
    Public Property RemoveEmptyNodes() As Boolean
        Get
            Return m_RemoveEmptyNodes
        End Get
        Set(ByVal value As Boolean)
            m_RemoveEmptyNodes = value
        End Set
    End Property


    ''' <summary>
    ''' Matching uses IsAssignableFrom, so one entry covers every type that implements or derives
    ''' from it.
    ''' </summary>
    Private m_VisibleObjectTypes As New List(Of Type)
    Public ReadOnly Property VisibleObjectTypes() As List(Of Type)
        Get
            Return m_VisibleObjectTypes
        End Get
    End Property

    ''' <summary>
    ''' Nodes of these types get a check-on-expand indicator and are filled lazily in
    ''' OnBeforeExpand.
    ''' </summary>
    Private m_ExpandableObjectTypes As New List(Of Type)
    Public ReadOnly Property ExpandableObjectTypes() As List(Of Type)
        Get
            Return m_ExpandableObjectTypes
        End Get
    End Property

    ''' <summary>
    ''' Objects of these types have their children loaded at once during LoadTreeView instead of on
    ''' expansion.
    ''' </summary>
    Private m_AutoLoadObjectTypes As New List(Of Type)
    Public ReadOnly Property AutoLoadObjectTypes() As List(Of Type)
        Get
            Return m_AutoLoadObjectTypes
        End Get
    End Property

    ''' <summary>
    ''' When not empty, any device that fails ObjectTools.IsFilterFits with this query gets no node
    ''' at all.
    ''' </summary>
    Private m_DeviceQuery As String
    Public Property DeviceQuery() As String
        Get
            Return m_DeviceQuery
        End Get
        Set(ByVal value As String)
            m_DeviceQuery = value
        End Set
    End Property

    ''' <summary>
    ''' IDevice is visible but neither expandable nor auto-loaded, so device nodes are always
    ''' leaves. The customization call receives the control after these defaults are in place.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Object class will always be visible
        m_VisibleObjectTypes.Add(GetType(IObjectServer))
        m_VisibleObjectTypes.Add(GetType(INetwork))
        m_VisibleObjectTypes.Add(GetType(IDeviceFolder))
        m_VisibleObjectTypes.Add(GetType(IDevice))
        ' All object classes can be expanded
        m_ExpandableObjectTypes.Add(GetType(IObjectServer))
        m_ExpandableObjectTypes.Add(GetType(INetwork))
        m_ExpandableObjectTypes.Add(GetType(IDeviceFolder))
        ' All objects are auto loadable
        m_AutoLoadObjectTypes.Add(GetType(IObjectServer))
        m_AutoLoadObjectTypes.Add(GetType(INetwork))
        m_AutoLoadObjectTypes.Add(GetType(IDeviceFolder))

        Me.HideSelection = False
        Me.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToFill
        Me.DisplayStyle = Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle.WindowsVista
        'cette condition a été ajoutée spécifiquement pour l'onglet système de la <<system view>>
        CustomizablePropertyManager.InvokeMethod("Tree", Me)

    End Sub
    Public Sub LoadTreeView()
        ' Nodes is not cleared here, so each call adds another root node.
        Me.BeginUpdate()
        Dim parentNode As New UltraTreeNode
        parentNode.Text = m_RootObject.Name
        parentNode.Tag = m_RootObject
        ' The root always uses image 0, whatever its type.
        parentNode.LeftImages.Add(m_ImageList.Images(0))
        Me.Nodes.Add(parentNode)
        Try
            ' Selection is applied only after the auto-loaded nodes exist. Devices in branches
            ' that are loaded later on expansion are not marked until UpdateDeviceSelection runs
            ' again.
            LoadSubObjects(parentNode, m_RootObject)
            UpdateDeviceSelection(Nothing)

            parentNode.Expanded = True
            parentNode.BringIntoView()
            ' Note. The node is peer to the collection. This means that before
            ' manipulating or analyzing the node's children, you must expand it and
            ' calculate the positions of the children.
        Finally
            ' EndUpdate sits in Finally so the tree does not stay frozen if loading throws.
            Me.EndUpdate()
        End Try
        ' Scrolls to a single selected node once painting resumes. With none or several selected,
        ' the root stays in view.
        If Me.SelectedNodes.Count = 1 Then Me.SelectedNodes(0).BringIntoView()
    End Sub

    'Cette fonction permet de charger tous les sous objets d'un object donné
    'Rappel dans les fonctions de chargement + LoadSubObjects qui est récursive
    Private Sub LoadSubObjects(ByVal parentNode As UltraTreeNode, ByVal fromObject As INetworkObject)
        ' Each child list is treated as one kind: the type of its first element alone decides
        ' whether the whole list is shown. Empty lists are skipped before First is called, because
        ' First throws on an empty sequence.
        Dim collection As IEnumerable(Of INetworkObject)
        For Each collection In fromObject.GetChildLists
            ' Load only if the collection contains objects that we want to display
            If collection.Count <> 0 AndAlso IsObjectTypeVisible(collection.First.GetType) Then
                LoadObjectCollection(parentNode, collection)
            End If
        Next
    End Sub

    Private Sub LoadObjectCollection(ByVal parentNode As UltraTreeNode, ByVal collection As IEnumerable(Of INetworkObject))
        ' Copied into a list so sorting leaves the source untouched. The order is by
        ' String.Compare of names, which is culture-sensitive, and a Nothing name sorts first.
        Dim sortedCollection As List(Of INetworkObject) = collection.ToList
        sortedCollection.Sort(AddressOf OnSortObjectCollectionByName)
        Dim newNode As New UltraTreeNode
        For Each obj As INetworkObject In sortedCollection
            ' AddObjectInView returns Nothing for devices that fail DeviceQuery and for cancelled
            ' non-devices, and those objects get no children loaded.
            newNode = AddObjectInView(parentNode, obj)
            If newNode IsNot Nothing Then
                If IsObjectTypeAutoLoadable(obj.GetType) Then
                    ' Recursion continues while the types stay auto-loadable. Devices are not in
                    ' the default auto-load list, so they end it.
                    LoadSubObjects(newNode, obj)
                    ' For example, a folder whose devices all failed DeviceQuery has zero children
                    ' and is removed. Device nodes are kept even when empty. Hidden devices still
                    ' count as children here.
                    If m_RemoveEmptyNodes AndAlso newNode.Nodes.Count = 0 AndAlso Not TypeOf obj Is IDevice Then
                        newNode.Remove()
                    End If
                End If
            End If
        Next
    End Sub

    Private Function IsObjectTypeVisible(ByVal type As Type) As Boolean
        For Each visibleType As Type In m_VisibleObjectTypes
            If visibleType.IsAssignableFrom(type) Then Return True
        Next
        Return False
    End Function
    Private Function IsObjectTypeAutoLoadable(ByVal type As Type) As Boolean
        For Each visibleType As Type In m_AutoLoadObjectTypes
            If visibleType.IsAssignableFrom(type) Then Return True
        Next
        Return False
    End Function

    Private Function OnSortObjectCollectionByName(Of T As INetworkObject)(ByVal objectX As T, ByVal objectY As T) As Integer
        Return String.Compare(objectX.Name, objectY.Name)
    End Function
    Private Function AddObjectInView(ByVal parentNode As UltraTreeNode, ByVal obj As INetworkObject) As UltraTreeNode
        ' The node is fully built before filtering so that event handlers see its text, tag and
        ' image.
        Dim newNode As New UltraTreeNode()
        newNode.Text = obj.Name
        newNode.Tag = obj
        newNode.Override.NodeAppearance.Image = GetImageForObject(obj)
        If IsObjectTypeExpandable(obj.GetType) Then
            newNode.Override.ShowExpansionIndicator = ShowExpansionIndicator.CheckOnExpand
        End If
        ' Only devices are tested against DeviceQuery; other objects always pass this step.
        If TypeOf obj Is IDevice AndAlso Not String.IsNullOrEmpty(DeviceQuery) AndAlso _
        ObjectTools.IsFilterFits(obj, DeviceQuery, False) = False Then
            Return Nothing
        Else
            Dim ee As New AddingNetworkObjectNodeEventArgs(obj, newNode)
            OnAddingNetworkObjectNode(ee)
            ' A cancelled device still gets a hidden node, so UpdateNodesVisibility can show it
            ' later. A cancelled network or folder gets no node and therefore no subtree.
            If ee.Cancel Then
                If TypeOf obj Is IDevice Then
                    newNode.Visible = False
                Else
                    Return Nothing
                End If
            End If
            parentNode.Nodes.Add(newNode)
            Return newNode
        End If


    End Function

    Private Function IsObjectTypeExpandable(ByVal type As Type) As Boolean
        For Each visibleType As Type In m_ExpandableObjectTypes
            If visibleType.IsAssignableFrom(type) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Indexes follow the order set in ChangeImages. For example, a device with
    ''' IsEnabledForCommunication False gets image 3, and unrecognised types get no image.
    ''' </summary>
    Private Function GetImageForObject(ByVal obj As INetworkObject) As System.Drawing.Image
        If TypeOf obj Is IObjectServer Then Return m_ImageList.Images.Item(0)
        If TypeOf obj Is INetwork Then Return m_ImageList.Images.Item(0)
        If TypeOf obj Is IDeviceFolder Then Return m_ImageList.Images.Item(1)
        If TypeOf obj Is IDevice Then
            If CType(obj, IDevice).IsEnabledForCommunication Then
                Return m_ImageList.Images.Item(4)
            Else
                Return m_ImageList.Images.Item(3)
            End If
        End If

        Return Nothing
    End Function
#End Region

#Region " On State changed "

    ' Manage node selection
    Protected Overrides Sub OnAfterCheck(ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs)
        ' Only device nodes enter the list; folders and networks are checked only for display and
        ' propagation. A device that turns Indeterminate is also removed.
        If TypeOf e.TreeNode.Tag Is IDevice AndAlso e.TreeNode.CheckedState = CheckState.Checked Then
            m_CheckedDeviceNodes.Add(e.TreeNode)
        ElseIf TypeOf e.TreeNode.Tag Is IDevice AndAlso m_CheckedDeviceNodes.Contains(e.TreeNode) Then
            m_CheckedDeviceNodes.Remove(e.TreeNode)
        End If
        ' m_ManualChange is True while this class sets CheckedState itself. Cascaded AfterCheck
        ' events then still update the device list but do not start another round of propagation.
        If Not m_ManualChange Then
            UpdateParentNodesCheckState(e.TreeNode)
            CheckOrUncheckSubNodes(e.TreeNode)
        End If
        MyBase.OnAfterCheck(e)
    End Sub

    ' Manage state expanded
    Protected Overrides Sub OnBeforeExpand(ByVal e As Infragistics.Win.UltraWinTree.CancelableNodeEventArgs)
        ' Lazy loading: a node with no children is filled when it is expanded. Auto-loaded nodes
        ' already have children and are not reloaded.
        If Not e.TreeNode.Tag Is Nothing Then
            If IsObjectTypeExpandable(e.TreeNode.Tag.GetType) Then
                If e.TreeNode.Nodes.Count = 0 Then
                    LoadSubObjects(e.TreeNode, CType(e.TreeNode.Tag, INetworkObject))
                End If
            End If
        End If
        MyBase.OnBeforeExpand(e)
    End Sub

#End Region


#Region " On State changed "


    Private m_ManualChange As Boolean

    ''' <summary>
    ''' Takes the parent's state from its visible children only: all checked gives Checked, any
    ''' checked or indeterminate gives Indeterminate, and otherwise Unchecked. For example, 2 of 3
    ''' visible devices checked marks the folder Indeterminate. The same step then repeats one level
    ''' up until the root.
    ''' </summary>
    Private Sub UpdateParentNodesCheckState(ByVal fromNode As UltraTreeNode)
        If Not fromNode.Parent Is Nothing Then
            Dim checkedAll, checkedOne As Boolean
            checkedAll = True
            checkedOne = False

            For Each siblingNode As UltraTreeNode In GetVisibleNodes(fromNode.Parent)
                If siblingNode.CheckedState <> CheckState.Checked Then checkedAll = False
                If siblingNode.CheckedState <> CheckState.Unchecked Then checkedOne = True
            Next

            m_ManualChange = True
            If checkedAll Then
                fromNode.Parent.CheckedState = CheckState.Checked
            ElseIf checkedOne Then
                fromNode.Parent.CheckedState = CheckState.Indeterminate
            Else
                fromNode.Parent.CheckedState = CheckState.Unchecked
            End If
            m_ManualChange = False

            UpdateParentNodesCheckState(fromNode.Parent)
        End If
    End Sub

    ''' <summary>
    ''' Copies the node's state to each visible descendant, depth first. Hidden children and
    ''' everything below them keep their own state.
    ''' </summary>
    Private Sub CheckOrUncheckSubNodes(ByVal fromNode As UltraTreeNode)
        For Each node As UltraTreeNode In GetVisibleNodes(fromNode)
            m_ManualChange = True
            node.CheckedState = fromNode.CheckedState
            m_ManualChange = False

            CheckOrUncheckSubNodes(node)
        Next
    End Sub

#End Region

#Region " Visibility Management "
    ''' <summary>
    ''' Raises AddingNetworkObjectNode again for every existing node, so handlers can re-filter the
    ''' tree without reloading it.
    ''' </summary>
    Public Sub UpdateNodesVisibility()
        For Each rootNode As UltraTreeNode In Me.Nodes
            UpdateNodeVisibility(rootNode)
        Next
    End Sub

    Private Sub UpdateNodeVisibility(ByVal node As UltraTreeNode)
        Dim ee As New AddingNetworkObjectNodeEventArgs(CType(node.Tag, INetworkObject), node)
        OnAddingNetworkObjectNode(ee)

        ' Unchecking a cancelled node lets OnAfterCheck drop a device from m_CheckedDeviceNodes
        ' without spreading the change. Its children are not visited.
        If ee.Cancel Then
            ' No need to further analyse this node
            node.Visible = False
            m_ManualChange = True
            node.CheckedState = CheckState.Unchecked
            m_ManualChange = False
            Return
        Else
            node.Visible = True
            ' Ancestors are shown again because an earlier pass may have hidden them.
            UpdateParentNodesVisibility(node)
        End If

        For Each subNode As UltraTreeNode In node.Nodes
            UpdateNodeVisibility(subNode)
        Next

        ' Hide empty folders
        If TypeOf node.Tag Is IDeviceFolder AndAlso GetVisibleNodes(node).Count = 0 Then
            node.Visible = False
        End If
    End Sub

    Private Sub UpdateParentNodesVisibility(ByVal node As UltraTreeNode)
        ' Note. An invisible parent doesn't mean anything. It only gives information about
        '   the settings of the parent. The parent that seem invisible maybe visible because
        '   some children are set as such. Therefore, if a child is set visible we must also
        '   set its parent to visible

        If Not node.Visible Then Return

        Dim parent As UltraTreeNode = node.Parent
        Do While Not parent Is Nothing
            parent.Visible = True
            parent = parent.Parent
        Loop
    End Sub

    ''' <summary>
    ''' Walks every node, hidden ones included, and marks each device node against
    ''' m_SelectedDevices. In single-selection mode each match becomes ActiveNode in turn, so the
    ''' last match in tree order ends up active.
    ''' </summary>
    Private Sub UpdateDeviceSelection(ByVal parentNode As UltraTreeNode)
        Dim collection As TreeNodesCollection
        If parentNode Is Nothing Then
            collection = Me.Nodes
        Else
            collection = parentNode.Nodes
        End If

        For Each subNode As UltraTreeNode In collection
            If TypeOf subNode.Tag Is IDevice Then
                If m_SelectedDevices.Contains(CType(subNode.Tag, IDevice)) Then
                    If AllowMultipleSelection Then
                        ' m_ManualChange is False here, so each check also spreads to the node's
                        ' parents and children through OnAfterCheck.
                        subNode.CheckedState = CheckState.Checked
                    Else
                        subNode.Selected = True
                        Me.ActiveNode = subNode
                    End If
                Else
                    If AllowMultipleSelection Then
                        subNode.CheckedState = CheckState.Unchecked
                    Else
                        subNode.Selected = False
                    End If
                End If
            End If
            UpdateDeviceSelection(subNode)
        Next
    End Sub

    ''' <summary>
    ''' Covers direct children only. Propagation and the empty-folder test use it to ignore hidden
    ''' nodes.
    ''' </summary>
    Private Function GetVisibleNodes(ByVal fromNode As UltraTreeNode) As List(Of UltraTreeNode)
        Dim result As New List(Of UltraTreeNode)
        For Each subNode As UltraTreeNode In fromNode.Nodes
            If subNode.Visible Then
                result.Add(subNode)
            End If
        Next
        Return result
    End Function

#End Region

#Region " Customize node "

    ' Event that allows to customize the node that is about to be added

    Public Event AddingNetworkObjectNode(ByVal sender As Object, ByVal e As AddingNetworkObjectNodeEventArgs)
    ''' <summary>
    ''' Handlers may set Cancel to hide a device node or to drop any other node.
    ''' </summary>
    Private Sub OnAddingNetworkObjectNode(ByVal e As AddingNetworkObjectNodeEventArgs)
        RaiseEvent AddingNetworkObjectNode(Me, e)
    End Sub

    ' Function that searches for a node in a TreeView, based on its Network Object
    Private Function GetNodeForObject(ByVal parentNode As UltraTreeNode, ByVal obj As INetworkObject) As UltraTreeNode
        ' Depth-first search by reference identity; returns the first match in tree order, or
        ' Nothing.
        Dim collection As TreeNodesCollection
        If parentNode Is Nothing Then
            collection = Me.Nodes
        Else
            collection = parentNode.Nodes
        End If

        For Each subNode As UltraTreeNode In collection
            If subNode.Tag Is obj Then
                Return subNode
            Else
                Dim resultInSubNodes As UltraTreeNode = GetNodeForObject(subNode, obj)
                If Not resultInSubNodes Is Nothing Then
                    Return resultInSubNodes
                End If
            End If
        Next

        Return Nothing
    End Function

    ' Function that gets all the objcts of a certain type that belong to the specified Network Object
    Public Function GetAllEntitiesOfType(Of T As INetworkObject)(ByVal fromObject As INetworkObject) As List(Of T)
        Dim result As New List(Of T)
        Dim fromNode As UltraTreeNode = GetNodeForObject(Nothing, fromObject)
        FillObjectListOfType(fromNode, GetType(T), result)
        Return result
    End Function

    'Function that search for object of a certain type and sub type
    Private Sub FillObjectListOfType(ByVal parentNode As UltraTreeNode, ByVal type As Type, ByVal list As IList)

        ' Every descendant is tested with IsAssignableFrom, so an interface such as IDevice
        ' collects all of its implementers.
        For Each subNode As UltraTreeNode In parentNode.Nodes
            If Not subNode.Tag Is Nothing AndAlso type.IsAssignableFrom(subNode.Tag.GetType) Then
                list.Add(subNode.Tag)
            End If
            FillObjectListOfType(subNode, type, list)
        Next
    End Sub

#End Region

End Class
End Namespace
