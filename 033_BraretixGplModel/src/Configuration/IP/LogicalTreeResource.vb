' Keeps a logical tree of folders and resource nodes in step with "logical tree" tags stored on
' the project's taggable resources, and keeps the tree's copy on a device guarded by a CRC
' signature file. Edits to the tree (add, remove, folder rename) are turned into tag changes on
' the bound resources, and tag changes reported by the tag observer are turned back into folders
' and nodes. The shared flag m_NodeSyncEnabled is switched off while one direction runs, so the
' changes it makes do not echo back through the other. For device transfer, each tree is reduced
' to a normalized JSON form before its CRC is taken, and that CRC decides whether the
' configuration is written.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Rest
Imports Braretix.Shared.Collections.Trees.Extensions
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Xml

Namespace Configuration.IP
<Serializable()>
<Description("Logical Tree")>
<DefaultResourceMode([ResourceMode].All)>
<ResourceConfigurationInfoAttribute("LogicalTree")>
<ObjectXmlReader(GetType(IPResourceXmlReader))>
<ObjectXmlWriter(GetType(IPResourceXmlWriter))>
Public Class LogicalTreeResource
    Inherits IPResource
    Implements IDeviceDataCrcProtection
#Region "Fields"

    ''' <summary>
    ''' Re-entrancy guard between tree events and tag events; the Auto* methods run only when it is
    ''' True, clear it while they work and set it back to True (not to its prior value) in a Finally
    ''' block.
    ''' </summary>
    <NonSerialized> Private m_NodeSyncEnabled As Boolean
    <NonSerialized> Private m_ManualChange As Boolean
    ''' <summary>
    ''' Created lazily by the ResourceBindingHelper property and reset to Nothing whenever the
    ''' resource manager changes, so it is always built against the current manager.
    ''' </summary>
    <NonSerialized> Private m_ResourceBindingHelper As LogicalTreeNodeResourceBindingHelper

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on the tag handlers follow whichever observer is
    ''' assigned here; it is replaced for each new resource manager.
    ''' </summary>
    <NonSerialized> Private WithEvents m_TagObserver As LogicalTreeTagObserver

#End Region

#Region "Properties"
    ''' <summary>
    ''' Persisted tree; its JSON form is what is serialized, sent to the device and hashed for the
    ''' CRC checks.
    ''' </summary>
    <ReadOnlyProperty(True)> Public ReadOnly Property Tree As GenericProperty(Of LogicalTree)
        Get
            Return CType(Properties("Tree"), GenericProperty(Of LogicalTree))
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing until a resource manager with a project and a device platform is present;
    ''' callers that dereference it without a check depend on that setup having happened.
    ''' </summary>
    Public ReadOnly Property ResourceBindingHelper As LogicalTreeNodeResourceBindingHelper
        Get
            If (m_ResourceBindingHelper Is Nothing) AndAlso (ResourceManager IsNot Nothing AndAlso ResourceManager.Project IsNot Nothing AndAlso ResourceManager.Project.DevicePlatform IsNot Nothing) Then
                m_ResourceBindingHelper = New LogicalTreeNodeResourceBindingHelper(ResourceManager)
            End If

            Return m_ResourceBindingHelper
        End Get
    End Property
    ''' <summary>
    ''' Persisted flag that makes the one-time rebuild in InitializeResourceLogicalTreeTags run only
    ''' while it is False; new resources set it to True so they skip that rebuild.
    ''' </summary>
    Public ReadOnly Property LogicalTreeTagsInitialized As GenericProperty(Of Boolean)
        Get
            Return CType(Properties("LogicalTreeTagsInitialized"), GenericProperty(Of Boolean))
        End Get
    End Property
    Public Property NodeSyncEnabled As Boolean
        Set(ByVal value As Boolean)
            m_NodeSyncEnabled = value
        End Set
        Get
            Return m_NodeSyncEnabled
        End Get
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Normal constructor; the Tree and LogicalTreeTagsInitialized properties are added later in
    ''' InitializeProperties.
    ''' </summary>
    Public Sub New(ByVal index As Integer)
        MyBase.New(index)
    End Sub
    ''' <summary>
    ''' Serialization constructor; the Tree value is restored from its JSON entry by
    ''' DeserializeProperty.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Methods"

#Region "Resource Management"

    ''' <summary>
    ''' Detaches this resource from the tree and manager events before the base deletion, so a
    ''' deleted resource no longer reacts to node or resource changes.
    ''' </summary>
    Public Overrides Sub Delete()
        RemoveHandler Tree.Value.NodeAdded, AddressOf OnTreeNodeAdded
        RemoveHandler Tree.Value.NodeRemoved, AddressOf OnTreeNodeRemoved
        RemoveHandler Tree.Value.NodePropertyChanged, AddressOf OnTreeNodePropertyChanged
        RemoveHandler Tree.Value.NodeSerializing, AddressOf OnTreeNodeSerializing

        If ResourceManager IsNot Nothing Then
            RemoveHandler ResourceManager.ResourceAdded, AddressOf OnResourceAdded
            RemoveHandler ResourceManager.ResourceRemoved, AddressOf OnResourceRemoved
        End If

        MyBase.Delete()
    End Sub

    ''' <summary>
    ''' Adds the Tree and LogicalTreeTagsInitialized properties and wires the tree's node events to
    ''' the handlers of this class.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()
        Properties.Add(New GenericProperty(Of LogicalTree)(Me, "Tree", New LogicalTree()))
        Properties.Add(New GenericProperty(Of Boolean)(Me, "LogicalTreeTagsInitialized", False))

        AddHandler Tree.Value.NodeAdded, AddressOf OnTreeNodeAdded
        AddHandler Tree.Value.NodeRemoved, AddressOf OnTreeNodeRemoved
        AddHandler Tree.Value.NodePropertyChanged, AddressOf OnTreeNodePropertyChanged
        AddHandler Tree.Value.NodeSerializing, AddressOf OnTreeNodeSerializing

        ' A new resource has no older tags to migrate, so sync starts enabled and the tag rebuild
        ' in InitializeResourceLogicalTreeTags is marked as already done.
        If IsNew Then
            m_NodeSyncEnabled = True
            LogicalTreeTagsInitialized.Value = True
        End If

        Save()
    End Sub
    ''' <summary>
    ''' Tree?.Value? lets the call run when no tree exists yet; the recursive helper then does
    ''' nothing on Nothing.
    ''' </summary>
    Private Sub OnResourceIndexChanged(ByVal sender As Object, ByVal e As ResourceIndexChangeEventArgs)
        UpdateLogicalResourceNodeAfterResourceIndexChanged(Tree?.Value?.ChildNodes,
                                                           e.Resource, e.OldIndex)
    End Sub
    ''' <summary>
    ''' Walks the whole subtree depth-first and rewrites the stored index of every resource node
    ''' that pointed at oldIndex for the same resource type, saving each change; e.g. a node holding
    ''' index 3 of that type is moved to the resource's new index.
    ''' </summary>
    Private Sub UpdateLogicalResourceNodeAfterResourceIndexChanged(nodes As [Shared].Collections.ITreeNodeCollection(Of ILogicalTreeNode), resource As ResourceUsageInfo, oldIndex As Integer)
        If nodes IsNot Nothing Then
            For Each childNode As ILogicalTreeNode In nodes
                Dim asLogicalTreeObjectResource As LogicalTreeObjectResource = TryCast(childNode, LogicalTreeObjectResource)
                ' Both the old index and the resource type must match, because indexes are only
                ' unique within one resource type.
                If asLogicalTreeObjectResource IsNot Nothing AndAlso asLogicalTreeObjectResource.ResourceIndex.Value = oldIndex AndAlso asLogicalTreeObjectResource.ResourceType.Value Is resource.GetType() Then
                    asLogicalTreeObjectResource.ResourceIndex.Value = resource.Index
                    asLogicalTreeObjectResource.ResourceIndex.Save()
                End If

                If childNode.HasChildren Then
                    UpdateLogicalResourceNodeAfterResourceIndexChanged(childNode.ChildNodes, resource, oldIndex)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' The Tree property is not serialized as an object; it is stored as JSON text under the
    ''' "TreeJson" entry, wrapped together with a relative file name.
    ''' </summary>
    Protected Overrides Sub SerializeProperty(ByVal prop As [Shared].Properties.ObjectProperty, ByVal info As System.Runtime.Serialization.SerializationInfo)
        If prop Is Tree Then
            Dim json = New [Shared].Serialization.Xml.OuterableObject("Config\IP\LogicalTree.json", Tree.Value.ToJson())
            info.AddValue("TreeJson", json)
        Else
            MyBase.SerializeProperty(prop, info)
        End If
    End Sub

    ''' <summary>
    ''' Before a node is written, a BACnet node is refreshed from the resource it is bound to, so
    ''' the stored object identifier and name match the current resource.
    ''' </summary>
    Private Sub OnTreeNodeSerializing(ByVal sender As Object, ByVal e As [Shared].Collections.TreeNodeEventArgs(Of ILogicalTreeNode))
        Dim bacnetNode As LogicalTreeBacnetObject = TryCast(e.Node, LogicalTreeBacnetObject)
        If bacnetNode IsNot Nothing Then
            Dim resource As AdvancedConfigurableResource = ResourceBindingHelper.FindResourceReferredByNode(bacnetNode)

            ' Only resources implementing IBacnetIPObjectResource supply an identifier; the value
            ' is written only when it differs, to avoid a needless property change.
            If TypeOf resource Is IBacnetIPObjectResource Then
                Dim objectIdentifier As ObjectIdentifier = CType(resource, IBacnetIPObjectResource).GetObjectIdentifier()
                If objectIdentifier <> bacnetNode.ObjectIdentifier.Value Then
                    bacnetNode.ObjectIdentifier.Value = objectIdentifier
                End If
            End If

            If resource IsNot Nothing Then
                bacnetNode.Name.Value = CType(resource, ResourceUsageInfo).Name
            Else
                ' With no bound resource the name is built from the node's own identifier: the
                ' object type's text, a space, then the instance number.
                Dim o As ObjectIdentifier = bacnetNode.ObjectIdentifier.Value
                bacnetNode.Name.Value = o.ObjectType.ToString() & " " & o.InstanceId
            End If

            bacnetNode.Save()
        End If
    End Sub

    ''' <summary>
    ''' Reads the JSON written by SerializeProperty; if the "TreeJson" entry is absent the tree
    ''' keeps the empty value created in InitializeProperties.
    ''' </summary>
    Protected Overrides Sub DeserializeProperty(ByVal prop As [Shared].Properties.ObjectProperty, ByVal info As System.Runtime.Serialization.SerializationInfo)
        If prop Is Tree Then
            Dim json = String.Empty
            If [Shared].Serialization.SerializationTools.TryGetElementInSerializationInfo(info, "TreeJson", json) Then
                LoadJSon(Tree.Value, json)
            End If
        Else
            MyBase.DeserializeProperty(prop, info)
        End If
    End Sub

    Private Sub LoadJSon(targetTree As LogicalTree, json As String)
        targetTree.FromJson(json)
    End Sub


    ''' <summary>
    ''' Only XML-style configuration data is accepted; its XmlData text is passed on as tree JSON
    ''' and fully replaces the current tree and its tags.
    ''' </summary>
    Public Overrides Sub AssignConfigurationData(data As IResourceConfigurationData, saveAfter As Boolean)
        Dim asXmlData As IXmlResourceConfigurationData = TryCast(data, IXmlResourceConfigurationData)
        If asXmlData Is Nothing Then
            Throw New ArgumentException(
                $"Incompatible data type. Expected: {GetType(IXmlResourceConfigurationData).Name}, Actual: {data.GetType().Name}.")
        End If

        LoadTreeFromJson(asXmlData.XmlData)
    End Sub

#End Region


    ''' <summary>
    ''' Binds all tree nodes to resources first, so the tag rebuild that follows can find the
    ''' resource behind each node; node sync is only switched on after that.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
        MyBase.InternalSetupResource()

        ResourceBindingHelper.BindNodes(Tree.Value, True)

        InitializeResourceLogicalTreeTags()

        m_NodeSyncEnabled = True
        Tree.Save()
    End Sub

    ''' <summary>
    ''' Moves the resource-added, resource-removed and index-changed subscriptions from the old
    ''' manager to the new one and recreates the tag observer for the new manager.
    ''' </summary>
    Protected Overrides Sub OnResourceManagerChanged(ByVal oldManager As ResourceManager, ByVal newManager As ResourceManager)
        MyBase.OnResourceManagerChanged(oldManager, newManager)

        ' Cleared so the ResourceBindingHelper property rebuilds it against the new manager on
        ' next access.
        m_ResourceBindingHelper = Nothing

        If oldManager IsNot Nothing Then
            RemoveHandler oldManager.ResourceAdded, AddressOf OnResourceAdded
            RemoveHandler oldManager.ResourceRemoved, AddressOf OnResourceRemoved
            RemoveHandler oldManager.ResourceIndexChanged, AddressOf OnResourceIndexChanged
        End If

        ' The old observer is disposed before a new one is assigned, so tag events from the
        ' previous manager stop arriving.
        If m_TagObserver IsNot Nothing Then
            m_TagObserver.Dispose()
            m_TagObserver = Nothing
        End If

        If newManager IsNot Nothing Then
            m_TagObserver = New LogicalTreeTagObserver(newManager)

            AddHandler newManager.ResourceAdded, AddressOf OnResourceAdded
            AddHandler newManager.ResourceRemoved, AddressOf OnResourceRemoved
            AddHandler newManager.ResourceIndexChanged, AddressOf OnResourceIndexChanged
        End If
    End Sub

    ''' <summary>
    ''' When the Tree property receives a different LogicalTree instance, the node event handlers
    ''' are moved from the old tree to the new one; setting the same instance again changes nothing.
    ''' </summary>
    Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
        If e.RootEvent.Property Is Tree Then
            If Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                If e.RootEvent.OldValue IsNot Nothing Then
                    RemoveHandler CType(e.RootEvent.OldValue, LogicalTree).NodeAdded, AddressOf OnTreeNodeAdded
                    RemoveHandler CType(e.RootEvent.OldValue, LogicalTree).NodeRemoved, AddressOf OnTreeNodeRemoved
                    RemoveHandler CType(e.RootEvent.OldValue, LogicalTree).NodePropertyChanged, AddressOf OnTreeNodePropertyChanged
                    RemoveHandler CType(e.RootEvent.OldValue, LogicalTree).NodeSerializing, AddressOf OnTreeNodeSerializing

                End If

                If e.RootEvent.NewValue IsNot Nothing Then
                    AddHandler CType(e.RootEvent.NewValue, LogicalTree).NodeAdded, AddressOf OnTreeNodeAdded
                    AddHandler CType(e.RootEvent.NewValue, LogicalTree).NodeRemoved, AddressOf OnTreeNodeRemoved
                    AddHandler CType(e.RootEvent.NewValue, LogicalTree).NodePropertyChanged, AddressOf OnTreeNodePropertyChanged
                    AddHandler CType(e.RootEvent.NewValue, LogicalTree).NodeSerializing, AddressOf OnTreeNodeSerializing


                End If
            End If
        End If
        MyBase.OnResourcePropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the platform gives this resource no device file; otherwise the tree's
    ''' JSON is written into a memory stream handed to the file entry.
    ''' </summary>
    Protected Overrides Function CreateDeviceFileEntryForResource() As IDeviceFileEntry
        Dim deleteWhenNoRelatedContent As Boolean
        Dim filePath = GetResourceDeviceFilePath(DevicePlatform, Me, deleteWhenNoRelatedContent)
        If String.IsNullOrEmpty(filePath) Then
            Return Nothing
        Else
            Dim stream As System.IO.MemoryStream = New System.IO.MemoryStream()
            Tree.Value.WriteJson(stream, True)

            Return New DeviceFileEntry(filePath, stream, deleteWhenNoRelatedContent, Me)
        End If
    End Function

#Region "Node Management"

    ''' <summary>
    ''' Only resources added by creation are handled, and only AdvancedConfigurableResource ones;
    ''' their tags are rebuilt from any nodes already bound to them in the tree.
    ''' </summary>
    Private Sub OnResourceAdded(ByVal sender As Object, ByVal e As ResourceEventArgs)
        If e.Context = ResourceEventContext.Creation Then
            If TypeOf e.Resource Is AdvancedConfigurableResource Then
                If m_NodeSyncEnabled Then
                    ' A new resource was added to the project and Auto Sync is enabled

                    'Auto Add Logical Tree Tags for resource!!!
                    RefreshResourceLogicalTreeTags(e.Resource)
                End If
            End If
        End If
    End Sub

    Private Sub OnResourceRemoved(ByVal sender As Object, ByVal e As ResourceEventArgs)
    End Sub

    ''' <summary>
    ''' A node added to the tree is first bound to its resource (when a binding helper exists), then
    ''' tags are created for it and its descendants.
    ''' </summary>
    Private Sub OnTreeNodeAdded(ByVal sender As Object, ByVal e As [Shared].Collections.TreeNodeEventArgs(Of ILogicalTreeNode))
        If ResourceBindingHelper IsNot Nothing Then
            ResourceBindingHelper.BindNodes(e.Node, True)
        End If

        AutoCreateResourceLogicalTreeTagsFromTreeNode(e.Node)
    End Sub

    Private Sub OnTreeNodeRemoved(ByVal sender As Object, ByVal e As [Shared].Collections.TreeNodeEventArgs(Of ILogicalTreeNode))
        ' e.Container is passed on because the removed node is already detached and cannot give
        ' its full folder path by itself.
        AutoRemoveResourceLogicalTreeTagsFromTreeNode(e.Node, e.Container)
    End Sub

    Private Sub OnTreeNodePropertyChanged(ByVal sender As Object, ByVal e As [Shared].Collections.TreeNodePropertyChangedEventArgs(Of ILogicalTreeNode))
        ' Only a folder rename with a changed value is handled, since a folder name is a segment
        ' of the tag paths of everything under it.
        If TypeOf e.Node Is LogicalTreeFolder AndAlso DirectCast(e.ChangedEvent.RootEvent.Property, ObjectMember).Name = "Name" AndAlso e.ChangedEvent.RootEvent.ValueChanged Then
            AutoRenameResourceLogicalTreeTagsFromTreeNode(e.Node, e.ChangedEvent.RootEvent.OldValue, e.ChangedEvent.RootEvent.NewValue)
        End If
    End Sub

    ''' <summary>
    ''' A tag added to a resource produces a matching resource node in the tree under the tag's
    ''' folder path, creating missing folders.
    ''' </summary>
    Private Sub OnLogicalTreeTagAdded(ByVal sender As Object, ByVal e As ResourceTagEventArgs(Of LogicalTreeTag)) Handles m_TagObserver.ResourceTagAdded
        AutoCreateTreeNodeFromResourceTagPath(e.Resource, CType(e, LogicalTreeTagObserverEventArgs).TreePath)
    End Sub

    ''' <summary>
    ''' A tag removed from a resource removes the matching node and, with removeEmptyFolders True,
    ''' any folders it leaves empty.
    ''' </summary>
    Private Sub OnLogicalTreeTagRemoved(ByVal sender As Object, ByVal e As ResourceTagEventArgs(Of LogicalTreeTag)) Handles m_TagObserver.ResourceTagRemoved
        AutoRemoveResourceTreeNodeFromPath(e.Resource, CType(e, LogicalTreeTagObserverEventArgs).TreePath, True)
    End Sub

    ''' <summary>
    ''' One-time rebuild: all logical tree tags on every resource are cleared and recreated from the
    ''' tree as it stands, then the flag is saved so this does not run again.
    ''' </summary>
    Private Sub InitializeResourceLogicalTreeTags()
        If Not LogicalTreeTagsInitialized.Value Then
            ' Remove unwanted tags first
            ClearLogicalTreeTags()

            ' Create resource logical tree tags for existing configuration nodes
            Tree.Value.TraverseNodes(
               Sub(node As [Shared].Collections.ITreeNode(Of ILogicalTreeNode))
                   ' The traversal already visits every node, so recursion is switched off here to
                   ' avoid creating tags twice for the same node.
                   CreateResourceLogicalTreeTagsFromTreeNode(node, False)
               End Sub,
               New [Shared].Collections.TreeDepthFirstTraversal(Of ILogicalTreeNode)([Shared].Collections.TreeDepthFirstTraversalMode.PostOrder))

            ' Each resource's tags property is saved explicitly because the tags were added and
            ' removed directly on its value.
            For Each taggableResource As ITaggablePropertyContainer In ResourceManager.GetResources(Of ITaggablePropertyContainer)(True)
                If taggableResource.TagsProperty.Value IsNot Nothing Then
                    taggableResource.TagsProperty.Save()
                End If
            Next

            LogicalTreeTagsInitialized.Value = True
            LogicalTreeTagsInitialized.Save()
        End If
    End Sub

    ''' <summary>
    ''' Entry point used by tree events; does nothing while a sync in the other direction is
    ''' running.
    ''' </summary>
    Public Sub AutoCreateResourceLogicalTreeTagsFromTreeNode(ByVal node As ILogicalTreeNode)
        If m_NodeSyncEnabled Then
            m_NodeSyncEnabled = False

            Try
                CreateResourceLogicalTreeTagsFromTreeNode(node, True)
            Finally
                m_NodeSyncEnabled = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The tag path is the node's folder path, e.g. a resource node inside folder A, itself inside
    ''' folder B at the top, gets a tag "B\A"; resources without a tags value are skipped.
    ''' </summary>
    Public Sub CreateResourceLogicalTreeTagsFromTreeNode(ByVal node As ILogicalTreeNode, ByVal recurseChildNodes As Boolean)
        ' Process current node
        Dim resource = ResourceBindingHelper.FindResourceReferredByNode(node)
        If TypeOf resource Is ITaggablePropertyContainer AndAlso CType(resource, ITaggablePropertyContainer).TagsProperty.Value IsNot Nothing Then
            Dim path = FormatFolderPath(GetTreeNodeFolderPath(node))
            AddResourceLogicalTreeTag(CType(resource, ITaggablePropertyContainer), path)
        End If

        ' Recursivity
        If recurseChildNodes Then
            For Each childNode As ILogicalTreeNode In node.ChildNodes
                CreateResourceLogicalTreeTagsFromTreeNode(childNode, True)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds a new tag even when an equal one exists; one tag per node is the rule, so a resource
    ''' used by two nodes in the same folder holds two tags with that path.
    ''' </summary>
    Public Sub AddResourceLogicalTreeTag(ByVal taggableResource As ITaggablePropertyContainer, ByVal path As String)
        Dim tag = New LogicalTreeTag()
        tag.Data.Value = path
        taggableResource.TagsProperty.Value.Add(tag)
    End Sub

    ''' <summary>
    ''' Entry point used by the node-removed event; nodeContainer is the container the node was
    ''' removed from.
    ''' </summary>
    Public Sub AutoRemoveResourceLogicalTreeTagsFromTreeNode(ByVal node As ILogicalTreeNode, Optional ByVal nodeContainer As [Shared].Collections.ITreeNodeContainer(Of ILogicalTreeNode) = Nothing)
        If m_NodeSyncEnabled Then
            m_NodeSyncEnabled = False

            Try
                RemoveResourceLogicalTreeTagsForTreeNode(node, True, nodeContainer)
            Finally
                m_NodeSyncEnabled = True
            End Try
        End If
    End Sub

    Public Sub RemoveResourceLogicalTreeTagsForTreeNode(ByVal node As ILogicalTreeNode, ByVal recurseChildNodes As Boolean, Optional ByVal nodeContainer As [Shared].Collections.ITreeNodeContainer(Of ILogicalTreeNode) = Nothing)
        ' Process current node
        Dim resource = ResourceBindingHelper.FindResourceReferredByNode(node)
        ' Only one tag per node is removed, matching the one tag per node created by
        ' AddResourceLogicalTreeTag.
        If TypeOf resource Is ITaggablePropertyContainer AndAlso CType(resource, ITaggablePropertyContainer).TagsProperty.Value IsNot Nothing Then
            Dim path = GetTreeNodeFolderPath(node)
            ' Compute the absolute path when node removal is triggerred by node removal
            ' A node with no ancestors is detached
            ' The presence of nodeContainer wich is on the tree means that node was just removed
            ' In this case, append node's ancestors folder path to node container's folder path
            If node.Tree Is Nothing AndAlso TypeOf nodeContainer Is ILogicalTreeNode AndAlso
                CType(nodeContainer, ILogicalTreeNode).Tree Is Tree.Value Then
                ' Example: folder B is removed from top-level folder A, and B holds a resource
                ' node; for that node B is the only ancestor, giving ["B"], the container adds
                ' ["A"], and the tag "A\B" is found and removed.
                path = CombineFolderPaths(GetTreeNodeFolderPath(nodeContainer), path)
            End If

            RemoveResourceLogicalTreeTag(CType(resource, ITaggablePropertyContainer), FormatFolderPath(path))
        End If

        ' Recursivity
        If recurseChildNodes Then
            For Each childNode As ILogicalTreeNode In node.ChildNodes
                ' The same nodeContainer is passed down, because the descendants stay attached to
                ' the detached node and need the same prefix.
                RemoveResourceLogicalTreeTagsForTreeNode(childNode, True, nodeContainer)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Removes at most one tag, the first whose normalized path matches; does nothing if none
    ''' matches.
    ''' </summary>
    Public Sub RemoveResourceLogicalTreeTag(ByVal taggableResource As ITaggablePropertyContainer, ByVal path As String)
        Dim tag = FindResourceLogicalTreeTag(taggableResource, path)
        If tag IsNot Nothing Then
            taggableResource.TagsProperty.Value.Remove(tag)
        End If
    End Sub

    ''' <summary>
    ''' Find in the taggableResource LogicalTree Tags that matches path
    ''' </summary>
    ''' <param name="taggableResource"></param>
    ''' <param name="path"></param>
    ''' <returns></returns>
    Private Function FindResourceLogicalTreeTag(ByVal taggableResource As ITaggablePropertyContainer, ByVal path As String) As LogicalTreeTag
        ' Stored tag data is split and reformatted before comparison, so a tag written as "A/B" or
        ' "\A\B" matches the path "A\B"; the comparison is case-sensitive.
        For Each logicalTreeTag In taggableResource.TagsProperty.Value.OfType(Of LogicalTreeTag)()
            Dim logicalTreeTagPath = FormatFolderPath(SplitFolderPath(CType(logicalTreeTag.Data.Value, String)))
            If [String].Equals(path, logicalTreeTagPath, StringComparison.InvariantCulture) Then
                Return logicalTreeTag
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Does nothing without a resource manager; otherwise removes every logical tree tag from every
    ''' taggable resource, leaving other tag kinds in place.
    ''' </summary>
    Private Sub ClearLogicalTreeTags()
        If ResourceManager IsNot Nothing Then
            For Each taggableResource As ITaggablePropertyContainer In ResourceManager.GetResources(Of ITaggablePropertyContainer)(True)
                ClearResourceTags(taggableResource)
            Next
        End If
    End Sub

    Private Sub ClearResourceTags(ByVal taggableResource As ITaggablePropertyContainer)
        If taggableResource.TagsProperty.Value IsNot Nothing Then
            ' The tags are copied to a list first because the tag collection is changed while they
            ' are removed.
            Dim tags = taggableResource.TagsProperty.Value.OfType(Of LogicalTreeTag).ToList()
            If tags.Count = 0 Then Return
            For Each tag As LogicalTreeTag In tags
                taggableResource.TagsProperty.Value.Remove(tag)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Gathers the resource nodes bound to this resource across the whole tree and reconciles its
    ''' tags with them.
    ''' </summary>
    Public Sub RefreshResourceLogicalTreeTags(ByVal resource As ResourceUsageInfo)
        RefreshResourceLogicalTreeTags(resource, ResourceBindingHelper.FindNodesReferredByResource(resource, Tree.Value).OfType(Of LogicalTreeObjectResource).ToList())
    End Sub

    ''' <summary>
    ''' Reconciles per folder path: for each path that has nodes, the number of tags with that path
    ''' is made equal to the number of nodes there. Example: two nodes in "A\B" and one tag "A\B"
    ''' gives one tag added; one node and three tags removes the first two tags. Tags whose path has
    ''' no node are left as they are.
    ''' </summary>
    Public Sub RefreshResourceLogicalTreeTags(ByVal resource As ResourceUsageInfo, ByVal resourceNodes As List(Of LogicalTreeObjectResource))
        If TypeOf resource Is ITaggablePropertyContainer AndAlso CType(resource, ITaggablePropertyContainer).TagsProperty.Value IsNot Nothing Then
            Try
                ' Disabled so the tag changes below are not turned back into tree nodes by the tag
                ' observer handlers.
                m_NodeSyncEnabled = False

                ' List resource nodes
                Dim nodeList = New List(Of Tuple(Of LogicalTreeObjectResource, String))()
                For Each node In resourceNodes
                    nodeList.Add(New Tuple(Of LogicalTreeObjectResource, String)(node, FormatFolderPath(GetTreeNodeFolderPath(node))))
                Next

                ' List logical tree tags for resource
                Dim tagList = New List(Of Tuple(Of LogicalTreeTag, String))()
                For Each tag As LogicalTreeTag In CType(resource, ITaggablePropertyContainer).TagsProperty.Value.OfType(Of LogicalTreeTag)()
                    tagList.Add(New Tuple(Of LogicalTreeTag, String)(tag, FormatFolderPath(SplitFolderPath(CType(tag.Data.Value, String)))))
                Next

                ' Records folder paths already reconciled, so a path shared by several nodes is
                ' processed only once.
                Dim groupedPath = New HashSet(Of String)()

                For Each nodeItem In nodeList
                    If Not groupedPath.Contains(nodeItem.Item2) Then
                        Dim filteredNodeList = New List(Of LogicalTreeObjectResource)()
                        nodeList.ForEach(Sub(n) If String.Equals(n.Item2, nodeItem.Item2, StringComparison.InvariantCulture) Then filteredNodeList.Add(n.Item1))

                        Dim filteredTagList = New List(Of LogicalTreeTag)()
                        tagList.ForEach(Sub(t) If String.Equals(t.Item2, nodeItem.Item2, StringComparison.InvariantCulture) Then filteredTagList.Add(t.Item1))

                        If filteredNodeList.Count > filteredTagList.Count Then
                            ' Add resource logical tags
                            For i As Integer = 0 To (filteredNodeList.Count - filteredTagList.Count - 1)
                                Dim tag = New LogicalTreeTag()
                                tag.Data.Value = nodeItem.Item2
                                CType(resource, ITaggablePropertyContainer).TagsProperty.Value.Add(tag)
                            Next
                        ElseIf filteredNodeList.Count < filteredTagList.Count Then
                            ' Remove resource logical tags
                            For i As Integer = 0 To (filteredTagList.Count - filteredNodeList.Count - 1)
                                CType(resource, ITaggablePropertyContainer).TagsProperty.Value.Remove(filteredTagList(i))
                            Next
                        End If

                        groupedPath.Add(nodeItem.Item2)
                    End If
                Next
            Finally
                m_NodeSyncEnabled = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Refreshes tags for every resource bound to at least one node; resources that no node refers
    ''' to are not visited, so their tags stay unchanged.
    ''' </summary>
    Public Sub RefreshResourceLogicalTreeTags()
        ' List all tree resource nodes and group them by resource
        Dim resourceNodeGroups = New Dictionary(Of AdvancedConfigurableResource, List(Of LogicalTreeObjectResource))()
        Tree.Value.TraverseNodes(
            Sub(node As [Shared].Collections.ITreeNode(Of ILogicalTreeNode))
                If LogicalTreeNodeResourceBindingHelper.IsBindableNode(node) Then
                    Dim resource As AdvancedConfigurableResource = ResourceBindingHelper.FindResourceReferredByNode(node)
                    If resource IsNot Nothing Then
                        If Not resourceNodeGroups.ContainsKey(resource) Then
                            resourceNodeGroups(resource) = New List(Of LogicalTreeObjectResource)()
                        End If

                        resourceNodeGroups(resource).Add(TryCast(node, LogicalTreeObjectResource))
                    End If
                End If
            End Sub)

        ' Refresh resource logical tree tags grouped by resource
        For Each item In resourceNodeGroups
            RefreshResourceLogicalTreeTags(item.Key, item.Value)
        Next
    End Sub

    ''' <summary>
    ''' Each given node without children is removed, together with any ancestors that become empty
    ''' as a result.
    ''' </summary>
    Public Sub RemoveEmptyLogicalTreeFolders(ByVal folders As IEnumerable(Of ILogicalTreeNode))
        For Each node In folders
            If node.ChildNodes.Count <= 0 Then
                RemoveResourceTreeNode(node, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Entry point for folder renames; does nothing while a sync in the other direction is running.
    ''' </summary>
    Public Sub AutoRenameResourceLogicalTreeTagsFromTreeNode(ByVal node As ILogicalTreeNode, ByVal oldName As String, ByVal newName As String)
        If m_NodeSyncEnabled Then
            m_NodeSyncEnabled = False

            Try
                RenameResourceLogicalTagsTagsFromTreeNode(node, oldName, newName)
            Finally
                m_NodeSyncEnabled = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds the folder's full path before and after the rename from its parent's path plus the
    ''' old and new names.
    ''' </summary>
    Public Sub RenameResourceLogicalTagsTagsFromTreeNode(ByVal node As ILogicalTreeNode, ByVal oldName As String, ByVal newName As String)
        Dim oldPath = GetTreeNodeFolderPath(node.ParentNode)
        oldPath.Add(oldName)
        Dim newPath = GetTreeNodeFolderPath(node.ParentNode)
        newPath.Add(newName)
        RenameResourceLogicalTreeTags(oldPath, newPath)
    End Sub

    ''' <summary>
    ''' Rewrites the prefix of every matching tag of every taggable resource. Example: old
    ''' ["A","B"], new ["A","C"]: tag "A\B\D" becomes "A\C\D" and "A\B" becomes "A\C", while "A\BX"
    ''' is left alone because prefixes are compared whole segment by segment.
    ''' </summary>
    Public Sub RenameResourceLogicalTreeTags(ByVal oldPath As List(Of String), ByVal newPath As List(Of String))
        Dim strOldPath = FormatFolderPath(oldPath)

        For Each taggableResource As ITaggablePropertyContainer In ResourceManager.GetResources(Of ITaggablePropertyContainer)(True)
            If taggableResource.TagsProperty.Value IsNot Nothing Then
                For Each tag As LogicalTreeTag In taggableResource.TagsProperty.Value.OfType(Of LogicalTreeTag)()
                    Dim tagPath = SplitFolderPath(CType(tag.Data.Value, String))
                    If tagPath.Count >= oldPath.Count AndAlso [String].Equals(FormatFolderPath(tagPath.GetRange(0, oldPath.Count)), strOldPath, StringComparison.InvariantCulture) Then
                        Dim replace = New List(Of String)(newPath)
                        If tagPath.Count > oldPath.Count Then
                            replace.AddRange(tagPath.GetRange(oldPath.Count, tagPath.Count - oldPath.Count))
                        End If

                        tag.Data.Value = FormatFolderPath(replace)
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' The new node is added with sync disabled, so its NodeAdded event does not create a second
    ''' tag for the tag that caused it.
    ''' </summary>
    Private Sub AutoCreateTreeNodeFromResourceTagPath(ByVal resource As ResourceUsageInfo, ByVal resourceTagPath As String)
        If m_NodeSyncEnabled Then
            m_NodeSyncEnabled = False

            Try
                ' Create folder path if not already present in tree
                Dim container = CreateTreeFolderPath(Tree.Value, SplitFolderPath(resourceTagPath))
                Dim newNode = LogicalTreeNodeResourceBindingHelper.CreateResourceNode(resource)
                container.ChildNodes.Add(newNode)
            Finally
                m_NodeSyncEnabled = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Walks the path one segment at a time, reusing an existing folder of that name or creating
    ''' one, and returns the deepest folder; an empty or Nothing path returns the given container,
    ''' i.e. the tree root.
    ''' </summary>
    Private Function CreateTreeFolderPath(ByVal container As [Shared].Collections.ITreeNodeContainer(Of ILogicalTreeNode), ByVal folderPath As List(Of String)) As [Shared].Collections.ITreeNodeContainer(Of ILogicalTreeNode)
        If folderPath Is Nothing OrElse folderPath.Count = 0 Then
            Return container
        End If

        Dim childName = folderPath.Item(0)

        Dim folder = TryGetChildFolderNode(container, childName)
        If folder Is Nothing Then
            folder = New LogicalTreeFolder()
            folder.Name.Value = childName

            container.ChildNodes.Add(folder)
        End If

        If folderPath.Count > 1 Then
            Return CreateTreeFolderPath(folder, folderPath.GetRange(1, folderPath.Count - 1))
        Else
            Return folder
        End If
    End Function

    ''' <summary>
    ''' Only folders are considered and names must match exactly (case-sensitive); resource nodes
    ''' with the same name are ignored.
    ''' </summary>
    Private Function TryGetChildFolderNode(ByVal container As [Shared].Collections.ITreeNodeContainer(Of ILogicalTreeNode), ByVal folderName As String) As LogicalTreeFolder
        Return CType(container.ChildNodes.FirstOrDefault(
                        Function(node As ILogicalTreeNode)
                            If TypeOf node IsNot LogicalTreeFolder Then
                                Return False
                            End If

                            Return [String].Equals(CType(node, LogicalTreeFolder).Name.Value, folderName, StringComparison.InvariantCulture)
                        End Function), LogicalTreeFolder)
    End Function

    ''' <summary>
    ''' Only direct children of the folder at the tag path are searched, and only the first node
    ''' bound to the resource is removed; a path not present in the tree leaves the tree unchanged.
    ''' </summary>
    Private Sub AutoRemoveResourceTreeNodeFromPath(ByVal resource As ResourceUsageInfo, ByVal resourcePath As String, ByVal removeEmptyFolders As Boolean)
        If m_NodeSyncEnabled Then
            m_NodeSyncEnabled = False

            Try
                ' if folder path not present in tree do nothing
                Dim container = TryGetTreeFolderFromPath(Tree.Value, SplitFolderPath(resourcePath))
                ' Returning here still runs the Finally block, so the sync flag is set back to
                ' True.
                If container Is Nothing Then Return

                Dim node As ILogicalTreeNode = Nothing
                For Each child In container.ChildNodes
                    If ResourceBindingHelper.IsResourceReferredByNode(resource, child) Then
                        node = child
                        Exit For
                    End If
                Next

                If node IsNot Nothing Then RemoveResourceTreeNode(node, removeEmptyFolders)
            Finally
                m_NodeSyncEnabled = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The parent is captured before Remove, because the node no longer has a parent afterwards;
    ''' removal then climbs upward while each ancestor is left with no children.
    ''' </summary>
    Private Sub RemoveResourceTreeNode(ByVal node As ILogicalTreeNode, ByVal removeEmptyAncestors As Boolean)
        Dim ancestor = node.ParentNode

        node.Remove()

        If removeEmptyAncestors AndAlso ancestor IsNot Nothing AndAlso ancestor.ChildNodes.Count = 0 Then
            RemoveResourceTreeNode(ancestor, True)
        End If
    End Sub

    ''' <summary>
    ''' Read-only counterpart of CreateTreeFolderPath: returns Nothing as soon as a path segment has
    ''' no matching folder instead of creating it.
    ''' </summary>
    Private Function TryGetTreeFolderFromPath(ByVal container As [Shared].Collections.ITreeNodeContainer(Of ILogicalTreeNode), ByVal folderPath As List(Of String)) As [Shared].Collections.ITreeNodeContainer(Of ILogicalTreeNode)
        If folderPath Is Nothing OrElse folderPath.Count = 0 Then Return container

        Dim childName = folderPath.Item(0)
        Dim folder = TryGetChildFolderNode(container, childName)
        If folder Is Nothing Then Return Nothing

        If folderPath.Count > 1 Then
            Return TryGetTreeFolderFromPath(folder, folderPath.GetRange(1, folderPath.Count - 1))
        Else
            Return folder
        End If
    End Function

#Region "Helper methods for the fourth level GUI"
    ''' <summary>
    ''' Replaces the whole tree with the given JSON and rebuilds the tags from it. ClearTree sets
    ''' sync back to True in its own Finally block, so sync must be switched off after it and before
    ''' loading, or every loaded node would create tags as it is added.
    ''' </summary>
    Public Sub LoadTreeFromJson(json As String)
        Try
            Tree.Value.BeginUpdate()
            ClearTree()
            m_NodeSyncEnabled = False
            ' The JSON is normalized first, so a firmware folder in it is dropped and nodes are
            ' bound before loading.
            LoadJSon(Tree.Value, GetUniqueJsonPresentation(json))
            Tree.Value.TraverseNodes(
              Sub(node As [Shared].Collections.ITreeNode(Of ILogicalTreeNode))
                  CreateResourceLogicalTreeTagsFromTreeNode(node, False)
              End Sub,
              New [Shared].Collections.TreeDepthFirstTraversal(Of ILogicalTreeNode)([Shared].Collections.TreeDepthFirstTraversalMode.PostOrder))
        Finally
            m_NodeSyncEnabled = True
            Tree.Value.EndUpdate()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Reads the device's tree file over the network and returns the CRC of its normalized form.
    ''' </summary>
    Private Function GetDeviceDataTreeCrcValue(ByVal platform As Platforms.Platform) As UInteger
        'Start by reading the tree file from the device
        Dim deviceJson As String = GetTreeDataFromDevice(platform)

        'Compute a crc from device tree
        Return GetCRCValue(deviceJson)
    End Function

    ''' <summary>
    ''' Clears all nodes and all logical tree tags with sync off, so neither removal triggers the
    ''' other; without a resource manager nothing is cleared.
    ''' </summary>
    Public Sub ClearTree()
        If ResourceManager IsNot Nothing Then
            Try
                m_NodeSyncEnabled = False

                Tree.Value.ChildNodes.Clear()

                ClearLogicalTreeTags()
            Finally
                m_NodeSyncEnabled = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Splits on both "/" and "\" and drops empty segments. Example: "\A/B\\C" gives ["A","B","C"];
    ''' an empty or whitespace-only string gives an empty list.
    ''' </summary>
    Private Function SplitFolderPath(ByVal path As String) As List(Of String)
        Dim folderPath = New List(Of String)()
        If [String].IsNullOrEmpty(path) OrElse [String].IsNullOrWhiteSpace(path) Then
            Return folderPath
        End If

        ' The lazy first alternative takes the text up to each separator; the second catches the
        ' last segment, and the empty matches it also produces are filtered out below.
        Dim folderRegex = New Regex("(?<Folder>.*?)(?<Separator>[/\\])|(?<Folder>.*)")
        Dim matches = folderRegex.Matches(path)
        For Each folderMatch As Match In matches
            Dim folder As String = folderMatch.Groups("Folder").Value
            If Not [String].IsNullOrEmpty(folder) Then
                folderPath.Add(folder)
            End If
        Next

        Return folderPath
    End Function

    ''' <summary>
    ''' Joins segments with "\" and no leading separator, e.g. ["A","B"] gives "A\B"; an empty list
    ''' gives "\", which stands for the root.
    ''' </summary>
    Public Function FormatFolderPath(ByVal folderPath As List(Of String)) As String
        If folderPath.Count = 0 Then
            Return "\"
        End If

        Dim builder = New Text.StringBuilder()
        For Each folderName In folderPath
            If builder.Length <> 0 Then
                builder.Append("\")
            End If

            builder.Append(folderName)
        Next

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' A folder's path includes its own name; any other node's path is made only of its ancestors'
    ''' names. Each ancestor is cast to LogicalTreeFolder, so every ancestor is expected to be a
    ''' folder.
    ''' </summary>
    Public Function GetTreeNodeFolderPath(ByVal node As ILogicalTreeNode) As List(Of String)
        Dim path = New List(Of String)()

        If node IsNot Nothing Then
            If TypeOf node Is LogicalTreeFolder Then
                path.Insert(0, CType(node, LogicalTreeFolder).Name.Value)
            End If

            ' Inserting each ancestor at the front reverses the order in which Ancestors lists
            ' them.
            For Each folder As LogicalTreeFolder In node.Ancestors
                path.Insert(0, folder.Name.Value)
            Next
        End If

        Return path
    End Function

    ''' <summary>
    ''' Returns a new list of path1 then path2; neither input is changed.
    ''' </summary>
    Public Function CombineFolderPaths(ByVal path1 As List(Of String), ByVal path2 As List(Of String)) As List(Of String)
        Dim path = New List(Of String)(path1)
        path.AddRange(path2)
        Return path
    End Function

    ''' <summary>
    ''' Lists the root "\" first, then every folder's formatted path in post-order, so deeper
    ''' folders appear before their parents.
    ''' </summary>
    Public Function FlattenTreeFolderPaths() As List(Of String)
        Dim paths = New List(Of String)()
        paths.Add("\")
        If Tree.Value IsNot Nothing Then

            Tree.Value.TraverseNodes(
                  Sub([node] As Braretix.Shared.Collections.ITreeNode(Of ILogicalTreeNode))
                      If TypeOf [node] Is LogicalTreeFolder Then
                          paths.Add(FormatFolderPath(GetTreeNodeFolderPath([node])))
                      End If
                  End Sub,
                  New Braretix.Shared.Collections.TreeDepthFirstTraversal(Of ILogicalTreeNode)(Braretix.Shared.Collections.TreeDepthFirstTraversalMode.PostOrder))

        End If
        Return paths
    End Function

#End Region

#End Region

#Region "Crc Protection"

    ''' <summary>
    ''' Loads the device's tree into this resource, then stores the CRC of the result on the device
    ''' as its signature, so the next comparison sees the two as in step.
    ''' </summary>
    Public Sub ReadDataTreeFromDevice()
        LoadTreeFromJson(GetTreeDataFromDevice(DevicePlatform))
        WriteDataTreeSignatureInDevice(GetDataTreeCrc(), DevicePlatform)
    End Sub

    ''' <summary>
    ''' A missing path or a FileNotFoundException both yield the JSON of an empty tree; other read
    ''' errors propagate to the caller.
    ''' </summary>
    Private Function GetTreeDataFromDevice(ByVal platform As Platforms.Platform) As String
        Dim filePath = GetResourceDeviceFilePath(platform, Me)
        If String.IsNullOrEmpty(filePath) Then Return New LogicalTree().ToJson() ' the device template gives the tree no file

        Dim content() As Byte
        Try
            content = DirectCast(platform.Device, Network.Data.INetworkObject).GetService(Of Network.Data.Services.IFileService).ReadFile(filePath)
        Catch ex As System.IO.FileNotFoundException
            'But If device's file is not found ( when device running old firmware ) , erase the local file with an empty json (new format slightly differ from old one )
            Return New LogicalTree().ToJson()
        End Try

        Return GetUniqueJsonPresentation(Text.Encoding.UTF8.GetString(content))
    End Function

    ''' <summary>
    ''' After the base read, the CRC of the tree now held locally is stored as the device's
    ''' signature.
    ''' </summary>
    Public Overrides Sub ReadConfigurationFromDevice(ByVal platform As Platforms.Platform)
        MyBase.ReadConfigurationFromDevice(platform)
        WriteDataTreeSignatureInDevice(GetDataTreeCrc(), platform)
    End Sub

    ''' <summary>
    ''' Looks only at top-level children and removes at most one matching folder, leaving the loop
    ''' at once because the collection was just changed.
    ''' </summary>
    Private Sub RemoveFirmwareFolder(ByVal targetTree As LogicalTree)
        For Each item In targetTree.ChildNodes
            If "nLight BACnet".Equals(item.Name) AndAlso TypeOf item Is LogicalTreeFolder Then
                targetTree.ChildNodes.Remove(item)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' CRC of the current tree in normalized form, the same form used for the device tree, so the
    ''' two values can be compared.
    ''' </summary>
    Private Function GetDataTreeCrc() As UInteger
        Return GetCRCValue(GetUniqueJsonPresentation(Tree.Value.ToJson()))
    End Function

    ''' <summary>
    ''' Method user to compare crc values between different platforms when a crc check is required.
    ''' We deserialize from json so we dont want to mess up existing resource!
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns>The json of the tree without the firmware folder.</returns>
    Private Function GetUniqueJsonPresentation(ByVal value As String) As String
        ' A separate LogicalTree is parsed, so normalizing never changes this resource's own tree
        ' or fires its node events.
        Dim parsedTree = New LogicalTree()
        LoadJSon(parsedTree, value)

        'Remove firmware folder if exists
        RemoveFirmwareFolder(parsedTree)

        'Bind tree with resource such as to associate unbinded active nodes with resources on uniqueness
        ResourceBindingHelper.BindNodes(parsedTree, True)

        Return parsedTree.ToJson()
    End Function


    ''' <summary>
    ''' Hashes the UTF-8 bytes with CRC32, takes the hash bytes in big-endian order and converts
    ''' them to an unsigned 32-bit value.
    ''' </summary>
    Private Function GetCRCValue(ByVal json As String) As UInteger
        Using crc = New [Shared].Encryption.CRC32()

            crc.OutputEndianness = [Shared].Tools.Endianness.BigEndian

            Dim result = crc.ComputeHash(Text.Encoding.UTF8.GetBytes(json))

            Return [Shared].Tools.BinaryConverter.ToUInt32(result)
        End Using
    End Function

    Private Function GetEmptyTreeCRCValue() As UInteger
        Return GetCRCValue(New LogicalTree().ToJson())

    End Function

    ''' <summary>
    ''' Decides whether sending may go ahead. An empty device tree always passes. If the device CRC
    ''' differs from the stored signature, the device changed since the last write, and it passes
    ''' only when it already equals the local tree. Otherwise it passes only when the local tree
    ''' differs from the device. Example: signature S, device S, local S gives False, which CrcTest
    ''' reports as already up to date.
    ''' </summary>
    Private Function DeviceCrcMatches(ByVal currentCrc As UInteger, ByVal deviceCrc As UInteger, ByVal platform As Platforms.Platform) As Boolean
        Dim storedSignature As UInteger = ReadDataTreeSignatureFromDevice(platform)
        If deviceCrc = GetEmptyTreeCRCValue() Then
            Return True
        End If

        If deviceCrc <> storedSignature Then
            If deviceCrc = currentCrc Then
                Return True
            End If
            Return False
        End If

        Return deviceCrc <> currentCrc
    End Function

    Public Function GetResourceInfo() As Platforms.IP.ResourceInfo
        ' ResourceNumber is one-based: index 0 gives 1. The CRC comes from reading the tree on
        ' this resource's own device.
        Return New Platforms.IP.ExtraResourceInfo(Me.GetType(), GetDeviceDataTreeCrcValue(Me.DevicePlatform)) With {.BacnetObjectName = Me.Name, .ResourceNumber = Me.Index + 1, .BacnetObjectType = Me.GetType().Name}
    End Function

    ''' <summary>
    ''' Used to compare a crc value from a device different than the one linked to this resource
    ''' </summary>
    ''' <param name="deviceCrc">The given crc from different device</param>
    ''' <param name="platform">The platform to be analysed</param>
    Private Sub CrcTest(ByVal deviceCrc As UInteger, ByVal platform As Platforms.Platform) Implements Platforms.IP.IDeviceDataCrcProtection.CrcTest
        Dim currentcrc As UInteger = GetDataTreeCrc()
        If Not DeviceCrcMatches(currentcrc, deviceCrc, platform) Then
            ' Equal CRCs mean there is nothing to send; different CRCs mean the device tree
            ' changed outside this resource and would be overwritten.
            If currentcrc = deviceCrc Then
                Throw New OperationCanceledException("Envysion Data Tree is already up to date.")
            Else
                Throw New InvalidConfigurationException("Envysion Data Tree has not been sent to device since potential external changes have been detected.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Offline devices are skipped entirely. An OperationCanceledException from CrcTest is logged
    ''' as information and the write is skipped; any other exception is logged and rethrown, so the
    ''' base configuration is not sent.
    ''' </summary>
    Protected Overrides Sub InternalConfigureDevice(platform As Platforms.Platform)
        If platform.DeviceIsOnline Then

            Try
                CrcTest(GetDeviceDataTreeCrcValue(platform), platform)
            Catch ex As OperationCanceledException
                [Shared].Runtime.ErrorManager.LogMessage(ex.Message, "Configure Device", [Shared].Runtime.MessageSeverity.Info)
                Return
            Catch ex As Exception
                [Shared].Runtime.ErrorManager.LogMessage(ex.Message, "Configure Device", [Shared].Runtime.MessageSeverity.Exception)
                Throw
            End Try
            MyBase.InternalConfigureDevice(platform)

        End If
    End Sub

    ''' <summary>
    ''' The CRC file entry is added next to the base entries, so the device receives the tree and
    ''' its signature in the same transfer.
    ''' </summary>
    Protected Overloads Overrides Function BuildDeviceFileEntries() As List(Of IDeviceFileEntry)
        Dim result = MyBase.BuildDeviceFileEntries()
        Dim crcEntry = CreateDeviceFileEntryForDataTreeCrc(GetDataTreeCrc())
        If crcEntry IsNot Nothing Then result.Add(crcEntry)
        Return result
    End Function

    Private Function CreateDeviceFileEntryForDataTreeCrc(ByVal crc As UInteger) As IDeviceFileEntry
        ' The CRC is written in XML form to the same device path with a ".crc" extension.
        Dim filePath = GetXmlFilePath()

        If String.IsNullOrEmpty(filePath) Then
            Return Nothing
        Else
            Dim stream As System.IO.MemoryStream = New System.IO.MemoryStream()
            With stream
                Dim textBytes = Text.Encoding.UTF8.GetBytes(CrcToXml(crc))
                .Write(textBytes, 0, textBytes.Length)
            End With

            Return New DeviceFileEntry(filePath, stream, False, Me)

        End If
    End Function

    ''' <summary>
    ''' Failures are logged and not rethrown, so a failed signature write does not stop the
    ''' operation that called it.
    ''' </summary>
    Private Sub WriteDataTreeSignatureInDevice(ByVal crc As UInteger, ByVal platform As Platforms.Platform)
        Dim xmlFilePath As String = GetXmlFilePath()
        If Not [String].IsNullOrEmpty(xmlFilePath) Then

            Dim bytes As Byte() = New Byte(-1) {}
            Try
                bytes = Text.Encoding.UTF8.GetBytes(CrcToXml(crc))
                DirectCast(platform.Device, Network.Data.INetworkObject).GetService(Of Network.Data.Services.IFileService).WriteFile(xmlFilePath, bytes)
            Catch ex As Exception
                [Shared].Runtime.ErrorManager.LogError(ex, "Write EnvysionTree Info")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' This file has to be inserted in the xml file chain in order to read the crc when firmware is downgrade
    ''' </summary>
    ''' <returns></returns>
    Private Function GetXmlFilePath() As String
        ' The extension is replaced by text replacement, e.g. "LogicalTree.json" becomes
        ' "LogicalTree.crc"; with no device path an empty string is returned.
        Dim filePath = GetResourceDeviceFilePath(DevicePlatform, Me)
        If String.IsNullOrEmpty(filePath) Then Return String.Empty
        Return filePath.Replace(IO.Path.GetExtension(filePath), ".crc")
    End Function

    Private Function CrcToXml(ByVal crc As UInteger) As String
        Dim builder = New Text.StringBuilder()
        Dim settings As XmlWriterSettings = New XmlWriterSettings()
        With settings
            .Indent = True
            .Encoding = New Text.UTF8Encoding()
        End With

        ' Writes a single root element whose Crc attribute holds the CRC as decimal text.
        Dim writer As XmlWriter = XmlWriter.Create(builder, settings)
        writer.WriteProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8""")
        writer.WriteStartElement("EnvysionTree")
        writer.WriteAttributeString("Crc", crc)
        writer.WriteEndElement()
        writer.WriteEndDocument()
        writer.Close()

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Any failure to read the signature file yields the CRC of an empty tree; parse errors are
    ''' also logged before that value is returned.
    ''' </summary>
    Private Function ReadDataTreeSignatureFromDevice(ByVal platform As Platforms.Platform) As UInteger
        Dim xmlFilePath As String = GetXmlFilePath()
        If [String].IsNullOrEmpty(xmlFilePath) Then
            Return GetEmptyTreeCRCValue()
        End If

        Dim xml As String = [String].Empty
        Dim bytes As Byte() = New Byte(-1) {}
        Try
            bytes = DirectCast(platform.Device, Network.Data.INetworkObject).GetService(Of Network.Data.Services.IFileService).ReadFile(xmlFilePath)
        Catch e As Exception
            Return GetEmptyTreeCRCValue()
        End Try

        Try
            xml = Text.Encoding.UTF8.GetString(bytes)
            Return XmlToCrc(xml)
        Catch ex As Exception
            [Shared].Runtime.ErrorManager.LogError(ex, "Read EnvysionTree Info")
        End Try

        Return GetEmptyTreeCRCValue()
    End Function

    Private Function XmlToCrc(ByVal xml As String) As UInteger
        If Not [String].IsNullOrEmpty(xml) Then
            Dim document = New XmlDocument()
            ' With no resolver set, loading the signature XML does not fetch any external
            ' resources it refers to.
            document.XmlResolver = Nothing
            document.LoadXml(xml)

            ' Only a root element of that name counts; its Crc attribute is read from the first
            ' match.
            Dim rootElements As XmlNodeList = document.SelectNodes("EnvysionTree")
            If rootElements IsNot Nothing AndAlso rootElements.Count > 0 Then
                Return [Shared].Xml.XmlTools.GetAttributeValue("Crc", rootElements.Item(0))
            End If
        End If
    End Function

#End Region
End Class
End Namespace
