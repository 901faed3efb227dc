Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Lns
Imports Braretix.Shared.Runtime

Namespace Lon
Partial Public Class LonExplorer

#Region "Nested Objects"

    ''' <summary>
    ''' Specifies when collections on devices will be created
    ''' </summary>
    Public Enum CollectionNodesDisplayMode

        ''' <summary>
        ''' Collection will never be created, desired children will be created on the Device node
        ''' </summary>
        DoNotDisplay

        ''' <summary>
        ''' All collections will be displayed with their children in one or many collections.
        ''' </summary>
        DisplayAlways

        ''' <summary>
        ''' The collection of datapoints will only be created if there are at least 2 desired collections
        ''' </summary>
        DisplayWhenAtLeastTwoCollections

    End Enum

#End Region

#Region "Fields"

    ''' <summary>
    ''' Reference to the manager containing the network
    ''' that we want to display
    ''' </summary>
    Private m_Manager As LonObjectServer

    ''' <summary>
    ''' Specifies if collection object will be visible
    ''' </summary>
    Private m_CollectionDisplayMode As CollectionNodesDisplayMode = CollectionNodesDisplayMode.DoNotDisplay

    ''' <summary>
    ''' List of objects type to display
    ''' </summary>
    Private m_ValidNodeTypes As New List(Of Type)

    ''' <summary>
    ''' Avoid multiple events when checking parent and children nodes 
    ''' (Check event is raised each time a child is checked)
    ''' </summary>
    Private m_RecursivelyCheckingNodes As Boolean

    ''' <summary>
    ''' Check/uncheck automatically parent node and children nodes when
    ''' on is checked.
    ''' </summary>
    Private m_AutoCheckParentAndChildrenNodes As Boolean = True

    ''' <summary>
    ''' Determines how devices will be differenced based on 
    ''' their state
    ''' </summary>
    Private m_DeviceStateDetection As DeviceStateDetectionMode = DeviceStateDetectionMode.DoNotDetect

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of <see cref="LonExplorer" />
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Each value is used directly as an ImageIndex, so the order must match the keys in imgObjects
    ''' (Network = 0 through NetworkInterface = 21). Inserting or reordering either list shows the
    ''' wrong icon.
    ''' </summary>
    Private Enum NodeImage As Integer
        Network = 0
        SubSystem
        DeviceOnline
        DeviceOffline
        DeviceNotCommissionned
        LonMarkObject
        NetworkInput
        NetworkOutput
        ConfigProperty
        StructureField
        FloatField
        ScalarField
        EnumField
        BitField
        NullField
        UnknownField
        Reference
        Channel
        MonitorSetEnabled
        MonitorSetDisabled
        MonitorPoint
        NetworkInterface
    End Enum

    ''' <summary>
    ''' Gets or sets the network manager
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ObjectServer() As LonObjectServer
        Get
            Return m_Manager
        End Get
        Set(ByVal value As LonObjectServer)
            ' Only the interface list is reloaded. The tree keeps its current nodes until LoadView
            ' is called.
            m_Manager = value
            Me.LoadNetworkInterfaces()
        End Set
    End Property

    ''' <summary>
    ''' Gets the currently selected LON object
    ''' </summary>
    ''' <value>Selected LON object</value>
    <Browsable(False)>
    Public ReadOnly Property SelectedObject() As Object
        Get
            ' The tag may be an entity, a collection, a field node, an enum member pair or the
            ' manager itself.
            If Me.trwExplorer.SelectedNode Is Nothing Then
                Return Nothing
            Else
                Return Me.trwExplorer.SelectedNode.Tag
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the checked objects 
    ''' </summary>
    ''' <value>Checked objects</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property CheckedObjects() As List(Of Object)
        Get
            ' Only nodes already created by expansion are scanned, so objects below unexpanded
            ' nodes are never returned.
            Dim result As New List(Of Object)

            ' Get all checked nodes
            Dim checkedNodes As New List(Of TreeNode)
            For Each child As TreeNode In Me.trwExplorer.Nodes
                Me.FillCheckedNodeList(checkedNodes, child)
            Next

            ' Create object list of checked nodes
            For Each child As TreeNode In checkedNodes
                result.Add(child.Tag)
            Next

            Return result
        End Get
        Set(ByVal value As List(Of Object))

            ' First clear all checked nodes
            Me.ClearCheckedNodes(Nothing)

            ' Check node for each items
            Dim node As TreeNode
            ' A throw occurs when value is Nothing. Objects under nodes that were never expanded
            ' have no node yet and are skipped silently. Each checked node propagates to its
            ' children and parents when auto-check is on, so more objects than given can end up
            ' checked.
            For Each currentObject As Object In value
                node = Me.GetNodeFromTag(currentObject, Nothing)
                If node IsNot Nothing Then
                    node.Checked = True
                    node.EnsureVisible()
                End If
            Next

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets if collection object will be visible
    ''' </summary>
    <DefaultValue(GetType(CollectionNodesDisplayMode), "DoNotDisplay"), _
    Category("Braretix"), _
    Description("Specifies how the collection of objects will be displayed in the tree.")> _
    Public Property CollectionsDisplayMode() As CollectionNodesDisplayMode
        Get
            Return Me.m_CollectionDisplayMode
        End Get
        Set(ByVal value As CollectionNodesDisplayMode)
            Me.m_CollectionDisplayMode = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets if tree view node will be checked or not
    ''' </summary>
    <DefaultValue(False), _
   Category("Braretix"), _
   Description("Whether checkboxes will be displayed in the treeview.")> _
   Public Property DisplayCheckBoxes() As Boolean
        Get
            Return Me.trwExplorer.CheckBoxes
        End Get
        Set(ByVal value As Boolean)
            Me.trwExplorer.CheckBoxes = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether a parent node is checked automatically. 
    ''' </summary>
    ''' <remarks>
    ''' <para>A parent node will be automatically checked if all its children are
    ''' checked.</para>
    ''' <para>This setting will also force to check/uncheck all children nodes
    ''' when a node is checked.</para></remarks>
    <DefaultValue(True), _
   Category("Braretix"), _
   Description("Whether a parent node is checked automatically if all children nodes that are a level down are checked. This setting will also force to check/uncheck all children nodes when a node is checked.")> _
   Public Property AutoCheckParentAndChildrenNodes() As Boolean
        Get
            Return Me.m_AutoCheckParentAndChildrenNodes
        End Get
        Set(ByVal value As Boolean)
            Me.m_AutoCheckParentAndChildrenNodes = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether a panel is displayed for users that can change the network
    ''' attach status for each network in the tree.
    ''' </summary>
    <DefaultValue(False), _
    Category("Braretix"), _
    Description("Whether to display a panel at the bottom of the control allowing the user to change the network connections.")> _
    Public Property DisplayNetworkInterfacePanel() As Boolean
        Get
            Return Me.pnlNetworkInterface.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.pnlNetworkInterface.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the list of valid node types for nodes. 
    ''' Empty if any objects are considered valid.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property ValidNodeTypes() As List(Of Type)
        Get
            Return m_ValidNodeTypes
        End Get
    End Property

    ''' <summary>
    ''' Gets the Treeview which is the primary control 
    ''' of this LonExplorer User control.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property TreeView() As TreeView
        Get
            Return Me.trwExplorer
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets whether devices will be displayed in the control as offline/online. 
    ''' </summary>
    <DefaultValue(GetType(DeviceStateDetectionMode), "DoNotDetect"), _
    Category("Braretix"), _
    Description("Whether to display an online or offline image for devices based on their state and  the commissioned flag.")> _
    Public Property DeviceStateDetection() As DeviceStateDetectionMode
        Get
            Return Me.m_DeviceStateDetection
        End Get
        Set(ByVal value As DeviceStateDetectionMode)
            Me.m_DeviceStateDetection = value
        End Set
    End Property

#End Region

#Region "Delegates & Events"

    ''' <summary>
    ''' This event is triggered when an item in the tree is selected
    ''' </summary>
    Public Event SelectedNodeChanged(sender As Object, e As TreeViewEventArgs)

    ''' <summary>
    ''' This event is triggered when items are checked
    ''' </summary>
    Public Event CheckedNodeChanged(sender As Object, e As TreeViewEventArgs)

    ''' <summary>
    ''' Raised when a node is created but before it added to the tree view.
    ''' </summary>
    ''' <remarks>
    ''' The implementer of this event handler has the option to cancel the node addition.
    ''' </remarks>
    Public Event LonNodeAdding(sender As Object, e As CancelLonNodeEventArgs)

    ''' <summary>
    ''' Raised when a node is added to the treeview.
    ''' </summary>
    Public Event LonNodeAdded(sender As Object, e As LonNodeEventArgs)

    ''' <summary>
    ''' Trigger the <see cref="LonNodeAdding"/> event.
    ''' </summary>
    ''' <param name="e">Event data.</param>
    Protected Overridable Sub OnLonNodeAdding(e As CancelLonNodeEventArgs)
        RaiseEvent LonNodeAdding(Me, e)
    End Sub

    ''' <summary>
    ''' Trigger the <see cref="LonNodeAdded"/> event.
    ''' </summary>
    ''' <param name="e">Event data.</param>
    Protected Overridable Sub OnLonNodeAdded(e As LonNodeEventArgs)
        RaiseEvent LonNodeAdded(Me, e)
    End Sub

    ''' <summary>
    ''' Trigger the <see cref="CheckedNodeChanged"/> event and take care
    ''' of checking parent and children nodes if required.
    ''' </summary>
    ''' <param name="e">Event data.</param>
    Protected Overridable Sub OnCheckedNodeChanged(e As TreeViewEventArgs)

        ' Avoid multiple event raising when checking all children
        If Me.m_RecursivelyCheckingNodes Then
            ' Assigning Checked from code raises AfterCheck again. Only the outermost change runs
            ' the propagation and raises CheckedNodeChanged, and nested ones return here. When
            ' auto-check is off the flag is never set, so every change is raised.
            Return
        End If

        ' Check children automatically if requested
        If Me.m_AutoCheckParentAndChildrenNodes Then
            Me.m_RecursivelyCheckingNodes = True

            ' Lazily created children start unchecked. Checking a node that has never been
            ' expanded only checks its placeholder, and the real children appear unchecked once it
            ' expands.
            If e.Node.Nodes.Count > 0 Then
                UpdateChildNodeState(e.Node, e.Node.Checked)
            End If

            ' The parent is updated after the children so it sees their final state.
            UpdateParentNodeState(e.Node)
            ' This reset is not in a Finally block, so an exception while propagating leaves every
            ' later check event suppressed.
            Me.m_RecursivelyCheckingNodes = False
        End If

        ' Raise events
        RaiseEvent CheckedNodeChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Check or uncheck the children of the specified node.
    ''' </summary>
    ''' <param name="node">Node which children will be checked/unchecked.</param>
    ''' <param name="state">Checked state to set to the children.</param>
    Private Sub UpdateChildNodeState(node As TreeNode, state As Boolean)
        ' Grandchildren are set before the child itself. Each assignment raises AfterCheck, which
        ' the recursion flag swallows.
        For Each child As TreeNode In node.Nodes
            If child.Nodes.Count > 0 Then
                UpdateChildNodeState(child, state)
            End If
            child.Checked = state
        Next
    End Sub

    ''' <summary>
    ''' Parent node are checked only if all their children are checked
    ''' </summary>
    ''' <param name="node">Node to update.</param>
    Private Sub UpdateParentNodeState(node As TreeNode)

        ' No parent, nothing to update
        If node.Parent Is Nothing Then
            Return
        End If

        ' Check whether all direct children of the parent are checked
        Dim allNodeChildrenChecked As Boolean = True
        ' A parent is checked only when every direct child is checked. For example, with 2 of 3
        ' children checked the parent is unchecked, and checking the third checks it, after which
        ' the grandparent is evaluated.
        For Each child As TreeNode In node.Parent.Nodes
            If child.Checked = False Then
                allNodeChildrenChecked = False
                Exit For
            End If
        Next

        ' Check
        node.Parent.Checked = allNodeChildrenChecked
        ' The walk goes to the root, because each level depends on the level just updated.
        Me.UpdateParentNodeState(node.Parent)
    End Sub

    ''' <summary>
    ''' Initialize the control
    ''' </summary>
    ''' <returns>True if successfully initialized; Otherwise, false.</returns>
    Public Function LoadView() As Boolean
        ' Test the manager
        If Me.m_Manager Is Nothing Then Return False

        ' Remove current nodes
        Me.trwExplorer.Nodes.Clear()

        ' Once a manager is set the result is always True.
        Dim result As Boolean
        ' Determine what to load based on the collection mode
        If Me.m_CollectionDisplayMode = CollectionNodesDisplayMode.DoNotDisplay Then

            ' Create initial nodes for each network
            For Each network As RootEntity In Me.m_Manager.Networks
                ' Without collections there is one root per network. Otherwise a single root is
                ' tagged with the manager itself.
                Dim parentNode As TreeNode = Me.trwExplorer.Nodes.Add(network.Display)
                Me.SetupNode(parentNode, network, NodeImage.Network, True)
            Next
        Else ' Have one top-most parent
            Dim parentNode As TreeNode = Me.trwExplorer.Nodes.Add(Me.m_Manager.Name)
            Me.SetupNode(parentNode, Me.m_Manager, NodeImage.Network, True)
        End If

        result = True
        Return result
    End Function

    ''' <summary>
    ''' Load subnodes for entity class
    ''' </summary>
    ''' <param name="parentNode">Parent tree node</param>
    ''' <param name="entity">Network, subsystem or device</param>
    Private Sub LoadEntityNode(parentNode As TreeNode, entity As RootEntity)
        ' Can configure LNS network
        If TypeOf entity Is LnsNetwork Then
            ' The options must be applied before the children are loaded, because loading opens
            ' the network and SetNetworkInterfaceOptions ignores a network that is already open.
            Me.SetNetworkInterfaceOptions(CType(entity, LnsNetwork))
        End If

        Select Case Me.m_CollectionDisplayMode
            Case CollectionNodesDisplayMode.DisplayAlways
                Me.LoadEntityNodeCollections(parentNode, entity)

            Case CollectionNodesDisplayMode.DisplayWhenAtLeastTwoCollections
                ' With two or more collections each gets its own node. With zero or one, the
                ' entities are added straight under the parent. For example, a device with only
                ' variables lists them directly, while one with variables and properties shows two
                ' collection nodes.
                If entity.SubObjects.Count > 1 Then
                    Me.LoadEntityNodeCollections(parentNode, entity)
                Else
                    For Each collection As NetworkObjectCollection In entity.SubObjects
                        Me.LoadEntityNodesOfCollection(parentNode, collection)
                    Next
                End If

            Case CollectionNodesDisplayMode.DoNotDisplay
                For Each collection As NetworkObjectCollection In entity.SubObjects
                    ' Create children nodes of this collection directly to the parent node
                    Me.LoadEntityNodesOfCollection(parentNode, collection)
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Load entity node of the specified collection.
    ''' </summary>
    Private Sub LoadEntityNodesOfCollection(parentNode As TreeNode, collection As NetworkObjectCollection)
        Dim childNode As TreeNode
        Dim hasChildNodes As Boolean

        ' Open the network of the parent node, or of the collection's parent node
        Dim networkNode As TreeNode = parentNode
        If TypeOf parentNode.Tag Is NetworkObjectCollection AndAlso parentNode.Parent IsNot Nothing Then
            networkNode = parentNode.Parent
        End If
        If TypeOf networkNode.Tag Is LonNetwork Then
            Try
                ' On failure nothing is added, yet BeforeExpand still marks the node "Loaded".
                ' Expanding it again will not retry until the name is cleared by closing the
                ' network.
                CType(networkNode.Tag, LonNetwork).Open()
            Catch err As Exception
                ErrorManager.LogError(err)
                Exit Sub
            End Try
        End If

        ' Loop through collection entities (devices, subsystem, network)
        For Each entity As RootEntity In collection
            childNode = parentNode.Nodes.Add(entity.Display)
            hasChildNodes = entity.HasChildren
            ' A DataEntity always gets an expander, because expanding it adds its root field node
            ' whether or not HasChildren is set.
            If TypeOf entity Is DataEntity Then hasChildNodes = True
            Me.SetupNode(childNode, entity, Me.GetImageIndexForObjectType(entity), hasChildNodes)
        Next
    End Sub

    ''' <summary>
    ''' Load each type of collections found in the entity for the given parent node.
    ''' </summary>
    Private Sub LoadEntityNodeCollections(parentNode As TreeNode, entity As RootEntity)
        ' Get each collections
        For Each collection As NetworkObjectCollection In entity.SubObjects
            Me.CreateNodeForCollection(parentNode, collection)
        Next
    End Sub

    ''' <summary>
    ''' Create node for the specified collection, then
    ''' load its children.
    ''' </summary>
    Private Sub CreateNodeForCollection(parentNode As TreeNode, collection As NetworkObjectCollection)
        Dim childNode As TreeNode = parentNode.Nodes.Add(collection.UserFriendlyName)
        Me.SetupNode(childNode, collection, Me.GetImageIndexForObjectType(collection), True)
    End Sub

    ''' <summary>
    ''' Add node for the fields
    ''' </summary>
    ''' <param name="node">Node to add new node</param>
    ''' <param name="fieldContainer">Container of the field to display</param>
    Private Sub LoadNode(node As TreeNode, fieldContainer As DataEntity)
        ' Expanding a DataEntity adds exactly one node, its root field. An enum root is always
        ' expandable because its members are listed as children.
        Dim actualNode As TreeNode
        Dim hasChildNodes As Boolean

        ' Add child node if required
        actualNode = node.Nodes.Add(fieldContainer.RootFieldNode.Display)
        If TypeOf fieldContainer.RootFieldNode Is EnumTreeNode Then
            hasChildNodes = True
        Else
            hasChildNodes = fieldContainer.RootFieldNode.HasChildren
        End If
        Me.SetupNode(actualNode, fieldContainer.RootFieldNode, _
                     Me.GetImageIndexForFieldType(fieldContainer.RootFieldNode.NodeInfo.Type), _
                     hasChildNodes)
    End Sub

    ''' <summary>
    ''' Add node for the fields
    ''' </summary>
    ''' <param name="node">Node to add new node</param>
    ''' <param name="field">Container of the field to display</param>
    Private Sub LoadNode(node As TreeNode, field As TreeNodeBase)
        Dim actualNode As TreeNode
        Dim hasChildNodes As Boolean

        ' Add child node if required
        If field.HasChildren Then
            For Each childField As TreeNodeBase In field.Nodes
                actualNode = node.Nodes.Add(childField.Display)

                ' Test if the node can have children
                If TypeOf childField Is EnumTreeNode Then
                    hasChildNodes = True
                Else
                    hasChildNodes = childField.HasChildren
                End If
                Me.SetupNode(actualNode, childField, Me.GetImageIndexForFieldType(childField.NodeInfo.Type), hasChildNodes)
            Next
        End If

        ' Add enum values if current field is an enum
        If TypeOf field Is EnumTreeNode Then
            Dim enumField As EnumTreeNode = CType(field, EnumTreeNode)
            For Each curEnumValue As KeyValuePair(Of Integer, EnumMemberInfo) In enumField.Members
                actualNode = node.Nodes.Add(curEnumValue.Value.LocalizedName)
                ' The tag is a boxed KeyValuePair rather than a LON object. GetNodeFromTag
                ' compares with Is, so only the same boxed instance, such as one read back from
                ' CheckedObjects, will find this node again.
                Me.SetupNode(actualNode, curEnumValue, LonExplorer.NodeImage.EnumField, False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Create initial node with current node data.
    ''' </summary>
    ''' <param name="node">Tree node that represent the object</param>
    ''' <param name="forObject">Object on which node is based</param>
    ''' <param name="image">Image to display</param>
    ''' <param name="addSubNode">Whether 
    ''' a subnode will be created (which will be replaced when it will be
    ''' load later).</param>
    Private Sub SetupNode(node As TreeNode, forObject As Object, image As LonExplorer.NodeImage, addSubNode As Boolean)
        ' The tag is set before LonNodeAdding so handlers can inspect it. The node is already in
        ' the tree at that point, and a handler may change AllowExpansion or cancel.
        Dim found As Boolean
        Dim deviceCommissionned As Boolean

        ' Add associated object with this node
        node.Tag = forObject

        ' Raise event to allow the user to cancel the addition of the node
        Dim e As New CancelLonNodeEventArgs(node)
        e.AllowExpansion = addSubNode
        Me.OnLonNodeAdding(e)

        ' Was the node addition canceled by the user?
        If e.Cancel Then
            ' A cancelled node is removed and never raises LonNodeAdded.
            node.Remove()
            Exit Sub
        End If

        ' Devices get an image based on their commissioned flag and state
        ' when detection is requested.
        If TypeOf forObject Is LonDevice Then
            If m_DeviceStateDetection = DeviceStateDetectionMode.DetectCommissionned OrElse
                m_DeviceStateDetection = DeviceStateDetectionMode.DetectCommissionnedAndState Then
                ' With detection on, a device that is not enabled for communication shows the
                ' not-commissioned image. Otherwise it keeps the image passed in.
                deviceCommissionned = CType(forObject, LonDevice).IsEnabledForCommunication
                If Not deviceCommissionned Then
                    image = LonExplorer.NodeImage.DeviceNotCommissionned
                End If
            End If
            If m_DeviceStateDetection = DeviceStateDetectionMode.DetectCommissionnedAndState Then
                ' deviceCommissionned is only assigned in the block above, and that block always
                ' runs in this mode because both conditions include it.
                If deviceCommissionned Then
                    ' The state is refreshed for every commissioned device as its node is created,
                    ' so expanding a folder of devices costs one refresh per device.
                    CType(forObject, LonDevice).RefreshState()
                    If CType(forObject, LonDevice).State <> DeviceState.Online Then
                        image = LonExplorer.NodeImage.DeviceOffline
                    End If
                End If
            End If
        End If

        ' Setup image
        node.ImageIndex = image
        node.SelectedImageIndex = image

        ' Handle node expansion
        If e.AllowExpansion Then
            ' Add temporary node to handle expansion
            node.Nodes.Add("")
            ' The placeholder only gives the node an expander. BeforeExpand clears it on first
            ' expansion and sets the node name to "Loaded". The close button puts it back under
            ' the same name.
            node.Nodes(0).Name = "TempNode"
        End If

        ' Is the node valid?
        found = False
        ' The filter applies at every level, containers included. If only NetworkVariable is
        ' listed, network and device nodes are removed too, so no variable can ever be reached.
        ' Ancestor types must be listed as well.
        If Me.m_ValidNodeTypes.Count > 0 Then
            For Each curType As Type In Me.m_ValidNodeTypes
                If curType.IsAssignableFrom(forObject.GetType) Then
                    found = True
                End If
            Next

            ' Remove invalid node
            If Not found Then
                node.Remove()
            End If
        End If

        ' Do something if node is valid or if no valid types
        If Me.m_ValidNodeTypes.Count = 0 OrElse
            (Me.m_ValidNodeTypes.Count > 0 AndAlso found) Then

            ' Node has been added
            Me.OnLonNodeAdded(New LonNodeEventArgs(node))
        End If

    End Sub

    ''' <summary>
    ''' Get the icon index for the corresponding field type
    ''' </summary>
    ''' <param name="fieldType">Type of the field</param>
    ''' <returns>Index to the icon</returns>
    Private Function GetImageIndexForFieldType(fieldType As NodeType) As LonExplorer.NodeImage
        Select Case fieldType
            Case NodeType.Struct
                Return NodeImage.StructureField

            Case NodeType.BitField
                Return NodeImage.BitField

            Case NodeType.Enumeration
                Return NodeImage.EnumField

            Case NodeType.Null
                Return NodeImage.NullField

            Case NodeType.Unknown
                Return NodeImage.UnknownField

            Case NodeType.Float
                Return NodeImage.FloatField

            Case NodeType.Reference
                Return NodeImage.Reference

            Case Else
                ' Any field type not listed above is shown as a scalar.
                Return NodeImage.ScalarField
        End Select
    End Function

    ''' <summary>
    ''' Get image index from the object type
    ''' </summary>
    ''' <param name="dataObject">Object for which we require the icon index.</param>
    ''' <returns>Index to the icon</returns>
    Private Function GetImageIndexForObjectType(dataObject As Object) As LonExplorer.NodeImage

        ' A device collection always gets the online image. State detection applies only to
        ' LonDevice objects in SetupNode.
        If TypeOf dataObject Is LonDevice OrElse _
        TypeOf dataObject Is GenericNetworkObjectCollection(Of LonDevice) Then
            Return NodeImage.DeviceOnline

        ElseIf TypeOf dataObject Is ConfigurationProperty OrElse _
            TypeOf dataObject Is GenericNetworkObjectCollection(Of ConfigurationProperty) Then
            Return NodeImage.ConfigProperty

        ElseIf TypeOf dataObject Is NetworkVariable Then
            Return CType(IIf(CType(dataObject, NetworkVariable).Direction = NetworkVariableDirection.Input, _
                       NodeImage.NetworkInput, _
                       NodeImage.NetworkOutput), NodeImage)
        ElseIf TypeOf dataObject Is GenericNetworkObjectCollection(Of NetworkVariable) Then
            ' A variable collection has no single direction and uses the input image.
            Return NodeImage.NetworkInput

        ElseIf TypeOf dataObject Is LonNetwork OrElse _
            TypeOf dataObject Is GenericNetworkObjectCollection(Of LonNetwork) Then
            Return NodeImage.Network

        ElseIf TypeOf dataObject Is LonDeviceFolder OrElse _
            TypeOf dataObject Is GenericNetworkObjectCollection(Of LonDeviceFolder) Then
            Return NodeImage.SubSystem

        ElseIf TypeOf dataObject Is LonMarkObject OrElse _
            TypeOf dataObject Is GenericNetworkObjectCollection(Of LonMarkObject) Then
            Return NodeImage.LonMarkObject

        ElseIf TypeOf dataObject Is TreeNodeBase Then
            Return GetImageIndexForFieldType(CType(dataObject, TreeNodeBase).NodeInfo.Type)

        Else
            ' Objects of any other type fall back to the unknown image.
            Return NodeImage.UnknownField
        End If
    End Function

    Public Sub ExpandAll()
        Me.trwExplorer.BeginUpdate()
        Me.trwExplorer.ExpandAll()
        Me.trwExplorer.EndUpdate()
    End Sub

    Public Sub CollapseAll()
        Me.trwExplorer.BeginUpdate()
        Me.trwExplorer.CollapseAll()
        Me.trwExplorer.EndUpdate()
    End Sub

    ''' <summary>
    ''' TopNode is the first node visible at the top of the scrolled view, not necessarily a root.
    ''' It is Nothing when the tree is empty, which makes this call throw.
    ''' </summary>
    Public Sub ExpandTopNode(ignoreChildren As Boolean)
        Me.trwExplorer.BeginUpdate()
        If ignoreChildren Then
            Me.trwExplorer.TopNode.Expand()
        Else
            Me.trwExplorer.TopNode.ExpandAll()
        End If
        Me.trwExplorer.EndUpdate()
    End Sub

    Public Sub CollapseTopNode()
        Me.trwExplorer.BeginUpdate()
        Me.trwExplorer.TopNode.Collapse(False)
        Me.trwExplorer.EndUpdate()
    End Sub

    ''' <summary>
    ''' This raises AfterCheck, so auto-check propagation applies as for a user click.
    ''' </summary>
    Public Sub TopNodeCheckedState(state As Boolean)
        Me.trwExplorer.TopNode.Checked = state
    End Sub

    Private Sub trwExplorer_AfterCheck(sender As System.Object, e As System.Windows.Forms.TreeViewEventArgs) Handles trwExplorer.AfterCheck
        Me.OnCheckedNodeChanged(e)
    End Sub

    Private Sub trwExplorer_AfterSelect(sender As System.Object, e As System.Windows.Forms.TreeViewEventArgs) Handles trwExplorer.AfterSelect
        RaiseEvent SelectedNodeChanged(Me, e)
    End Sub

    Private Sub trwExplorer_BeforeExpand(sender As System.Object, e As System.Windows.Forms.TreeViewCancelEventArgs) Handles trwExplorer.BeforeExpand
        ' Check if was already loaded
        If e.Node.Name = "Loaded" Then Exit Sub

        ' Set Wait cursor to show working
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' Reset node
        e.Node.Nodes.Clear()

        ' Create child nodes of current node
        If TypeOf e.Node.Tag Is RootEntity Then

            ' Add root fields or sub-entities
            Me.LoadEntityNode(e.Node, CType(e.Node.Tag, RootEntity))

        ElseIf TypeOf e.Node.Tag Is NetworkObjectCollection Then

            ' Add entities
            Me.LoadEntityNodesOfCollection(e.Node, CType(e.Node.Tag, NetworkObjectCollection))
        End If

        ' Add node content
        If TypeOf e.Node.Tag Is DataEntity Then
            Me.LoadNode(e.Node, CType(e.Node.Tag, DataEntity))
        End If

        ' Add field node content
        If TypeOf e.Node.Tag Is TreeNodeBase Then
            Me.LoadNode(e.Node, CType(e.Node.Tag, TreeNodeBase))
        End If

        ' Remember loaded status
        e.Node.Name = "Loaded"

        ' Reset cursor
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

#End Region

#Region "Network Interface Pannel"

    Private Sub chkNetworkAttached_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkNetworkAttached.CheckedChanged
        ' Only the interface and mode controls are disabled, so the attached flag itself stays
        ' editable.
        Me.pnlOptions.Enabled = Me.chkNetworkAttached.Checked
    End Sub

    Private Sub LoadNetworkInterfaces()
        ' A server that is not an LNS server leaves the list empty.
        Me.cboInterface.Items.Clear()

        ' Are we working with an LNS object server?
        If Me.m_Manager IsNot Nothing AndAlso
            TypeOf Me.m_Manager Is LnsObjectServer Then

            ' Load each available interfaces
            For Each curInterface As LnsNetworkInterface In CType(Me.m_Manager, LnsObjectServer).NetworkInterfaces
                Me.cboInterface.Items.Add(curInterface)
            Next

            ' Select the first interface by default
            If Me.cboInterface.Items.Count > 0 Then
                Me.cboInterface.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub SetNetworkInterfaceOptions(network As LnsNetwork)
        ' network already open?
        If network.IsOpen Then Return

        ' Set whether the network is attached
        network.NetworkAttached = Me.chkNetworkAttached.Checked

        If Me.rbtnOnNet.Checked Then
            network.ManagementMode = ManagementMode.OnNet
        Else
            network.ManagementMode = ManagementMode.OffNet
        End If

        ' This is Nothing when the server offered no interfaces, and it is assigned as is.
        network.NetworkInterface = CType(Me.cboInterface.SelectedItem, LnsNetworkInterface)
    End Sub

    Private Sub btnCloseNetwork_Click(sender As Object, e As System.EventArgs) Handles btnCloseNetwork.Click
        ' Network have to be selected
        If Not TypeOf Me.SelectedObject Is LonNetwork Then Return

        ' Close network
        CType(Me.SelectedObject, LonNetwork).Close()

        ' Update node
        Me.trwExplorer.SelectedNode.Name = String.Empty
        Me.trwExplorer.SelectedNode.Nodes.Clear()
        Me.trwExplorer.SelectedNode.Nodes.Add("")
        Me.trwExplorer.SelectedNode.Nodes(0).Name = "TempNode"
        Me.trwExplorer.SelectedNode.Collapse()
    End Sub

#End Region

#Region "Helper Methods"

    ''' <summary>
    ''' Nodes at every depth are collected, in tree order, parents before their children.
    ''' </summary>
    Private Sub FillCheckedNodeList(checkedNodes As List(Of TreeNode), fromNode As TreeNode)
        ' Add checked node
        If fromNode.Checked Then
            checkedNodes.Add(fromNode)
        End If

        ' Scan children
        For Each child As TreeNode In fromNode.Nodes
            Me.FillCheckedNodeList(checkedNodes, child)
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search by reference equality that returns the first match, and value types match
    ''' only the same boxed instance.
    ''' </summary>
    Private Function GetNodeFromTag(tag As Object, startNode As TreeNode) As TreeNode
        Dim nodeCollection As TreeNodeCollection

        ' Get collection to scan
        If startNode Is Nothing Then
            nodeCollection = Me.trwExplorer.Nodes
        Else
            nodeCollection = startNode.Nodes
        End If

        ' Scan node collection
        For Each curNode As TreeNode In nodeCollection
            If curNode.Tag Is tag Then
                Return curNode
            Else
                Dim result As TreeNode = Me.GetNodeFromTag(tag, curNode)
                If result IsNot Nothing Then
                    Return result
                End If
            End If
        Next

        ' Not found
        Return Nothing
    End Function

    Public Sub ClearCheckedNodes()
        ClearCheckedNodes(Nothing)
    End Sub

    Private Sub ClearCheckedNodes(startNode As TreeNode)
        Dim nodeCollection As TreeNodeCollection

        ' Get collection to scan
        If startNode Is Nothing Then
            nodeCollection = Me.trwExplorer.Nodes
        Else
            nodeCollection = startNode.Nodes
        End If

        ' Scan and clear node collection
        For Each curNode As TreeNode In nodeCollection
            ' Each assignment can raise AfterCheck, so CheckedNodeChanged may fire while clearing
            ' and auto-check may update parents as it goes.
            curNode.Checked = False
            Me.ClearCheckedNodes(curNode)
        Next
    End Sub

#End Region

End Class
End Namespace
