' Links logical tree nodes to the project's BACnet IP resources by resource type and index. The
' constructor fills a string-keyed lookup with every resource whose type is both taggable and a
' BACnet IP object. The resource manager's add and remove events keep that lookup current for
' restore, paste, reset and cut. A node is bound by deriving its resource type and index from its
' object identifier, and it is then resolved against the lookup. This lets callers find a node's
' resource, find the nodes that point to a resource, and prune nodes whose resource no longer
' exists.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Collections.Trees
Imports Braretix.Shared.Collections.Trees.Extensions

Namespace Configuration.IP
	
    Public Class LogicalTreeNodeResourceBindingHelper
		
		#Region " Constants "
		#End Region
		
		#Region " Members "
		
		''' <summary>
		''' Declared WithEvents so that OnResourceAdded and OnResourceRemoved follow the manager's
		''' resource events.
		''' </summary>
		Private WithEvents m_ResourceManager As ResourceManager
		Private m_BindableResourceTypes As List(Of Type)
		''' <summary>
		''' Keys have the form "&lt;type name&gt; &lt;index&gt;". They are built the same way for
		''' resources and for bound nodes, so the two can be matched.
		''' </summary>
		Private m_ResourceLookup As Dictionary(Of String, AdvancedConfigurableResource)
		
		#End Region
		
		#Region " Construction "

		Public Sub New(ByVal resourceManager As ResourceManager)
			' The dictionary is created before InitResourceLookup runs, because that method fills
			' it.
			Me.m_ResourceLookup = New Dictionary(Of String, AdvancedConfigurableResource)()
			Me.m_ResourceManager = resourceManager
			Me.InitResourceLookup()
		End Sub

		#End Region
		
		#Region " Properties "

		Private ReadOnly Property ResourceManager() As ResourceManager
			Get
				Return Me.m_ResourceManager
			End Get
		End Property

		Public ReadOnly Property BindableResourceTypes() As List(Of Type)
			Get
				' The list is computed once per helper from the project's device platform and
				' cached. Later changes to the platform's resource types are not picked up.
				If Me.m_BindableResourceTypes Is Nothing Then

					Dim bindableTypes As List(Of Type) = New List(Of Type)()

					For Each resourceType As Type In Me.ResourceManager.Project.DevicePlatform.GetAllResourceTypes()

						If LogicalTreeNodeResourceBindingHelper.IsBindableResourceType(resourceType) Then
							bindableTypes.Add(resourceType)
						End If
					Next

					Me.m_BindableResourceTypes = bindableTypes

				End If
				Return Me.m_BindableResourceTypes
			End Get
		End Property

		Private ReadOnly Property ResourceLookup() As Dictionary(Of String, AdvancedConfigurableResource)
			Get
				Return Me.m_ResourceLookup
			End Get
		End Property

		#End Region
		
		#Region " Methods "

		Public Shared Function IsBindableResource(ByVal resource As ResourceUsageInfo) As Boolean
			If resource IsNot Nothing Then
				Return LogicalTreeNodeResourceBindingHelper.IsBindableResourceType(resource.GetType())
			Else
				Return False
			End If
		End Function

		Public Shared Function IsBindableResourceType(ByVal resourceType As Type) As Boolean

			' Both interfaces are required; a type that lacks either one is not bindable.
			If Not GetType(ITaggablePropertyContainer).IsAssignableFrom(resourceType) Then
				Return False
			ElseIf Not GetType(IBacnetIPObjectResource).IsAssignableFrom(resourceType) Then
				Return False
			Else
				Return True
			End If

		End Function

		Public Shared Function IsBindableNode(ByVal node As ILogicalTreeNode)
			If node IsNot Nothing Then
				Return LogicalTreeNodeResourceBindingHelper.IsBindableNodeType(node.GetType())
			Else
				Return False
			End If
		End Function

		Public Shared Function IsBindableNodeType(ByVal nodeType As Type)
			' Any LogicalTreeObjectResource subtype counts, whether bound or not; folders do not
			' count.
			Return GetType(LogicalTreeObjectResource).IsAssignableFrom(nodeType)
		End Function

		Public Function IsNodeBound(ByVal node As ILogicalTreeNode) As Boolean

			If Not TypeOf node Is LogicalTreeObjectResource Then
				Return False
			Else
				' A node counts as bound once its ResourceType holds a type, whatever its index.
				Return DirectCast(node, LogicalTreeObjectResource).ResourceType.Value IsNot Nothing
			End If
		End Function

		Public Sub BindNodes(ByVal container As ITreeNodeContainer(Of ILogicalTreeNode), ByVal recurseChildNodes As Boolean)

			' A container that is not itself an ILogicalTreeNode is only recursed into and is
			' never bound itself.
			If TypeOf container Is ILogicalTreeNode Then
				Dim node As ILogicalTreeNode = DirectCast(container, ILogicalTreeNode)
				If LogicalTreeNodeResourceBindingHelper.IsBindableNode(node) Then
					Me.BindNode(node)
				End If
			End If

			If recurseChildNodes Then
				For Each childNode As ILogicalTreeNode In container.ChildNodes
					' Recursion always passes True, so one call with True covers the whole
					' subtree, while False binds only the container.
					Me.BindNodes(childNode, True)
				Next
			End If

		End Sub

		Public Sub BindNode(ByVal node As ILogicalTreeNode)
			' Already bound nodes keep their values, so repeated calls change nothing. Only BACnet
			' object nodes are handled.
			If Not Me.IsNodeBound(node) AndAlso TypeOf node Is LogicalTreeBacnetObject Then
				Dim objNode As LogicalTreeBacnetObject = DirectCast(node, LogicalTreeBacnetObject)
				' The project's platform must be an IPPlatform; the DirectCast throws otherwise.
				objNode.ResourceType.Value = DirectCast(Me.ResourceManager.Project.DevicePlatform, IPPlatform).GetResourceTypeFromObjectIdentifier(objNode.ObjectIdentifier.Value)
				' Instance numbers map to zero-based indexes, so instance 5 gives index 4. A
				' device resource overrides this with index 0.
				objNode.ResourceIndex.Value = objNode.ObjectIdentifier.Value.InstanceId - 1

				If objNode.ResourceType.Value Is GetType(BacnetIPDeviceResource) Then
					objNode.ResourceIndex.Value = 0
				End If
			End If
		End Sub

		Private Sub InitResourceLookup()
			Me.ResourceLookup.Clear()

			For Each resourceType As Type In Me.BindableResourceTypes
				For Each resource As AdvancedConfigurableResource In Me.ResourceManager.GetResources(resourceType, True)
					Me.AddResourceToLookup(resource)
				Next
			Next
		End Sub

		Private Sub AddResourceToLookup(ByVal resource As AdvancedConfigurableResource)
			' Assigning through the indexer means that a resource with an existing key replaces
			' the earlier entry instead of throwing.
			Me.ResourceLookup(Me.GetResourceLookupKey(resource)) = resource
		End Sub

		Private Sub RemoveResourceFromLookup(ByVal resource As AdvancedConfigurableResource)
			Me.ResourceLookup.Remove(Me.GetResourceLookupKey(resource))
		End Sub

		Private Function GetResourceLookupKey(ByVal resource As AdvancedConfigurableResource) As String
			' For example, a BacnetIPDeviceResource at index 0 gets the key
			' "BacnetIPDeviceResource 0".
			Return resource.GetType().Name & " " & DirectCast(resource, ResourceUsageInfo).Index
		End Function

		Private Function GetNodeLookupKey(ByVal node As ILogicalTreeNode) As String
			' Unbound nodes and non-resource nodes get Nothing, which never matches an entry in
			' the lookup.
			If TypeOf node Is LogicalTreeObjectResource AndAlso DirectCast(node, LogicalTreeObjectResource).ResourceType.Value IsNot Nothing Then
				Return DirectCast(node, LogicalTreeObjectResource).ResourceType.Value.Name & " " & DirectCast(node, LogicalTreeObjectResource).ResourceIndex.Value
			Else
				Return Nothing
			End If
		End Function

		Private Sub OnResourceAdded(ByVal sender As Object, ByVal e As ResourceEventArgs) Handles m_ResourceManager.ResourceAdded
			' Only restore and paste additions are tracked; other add contexts leave the lookup
			' unchanged.
			Select Case e.Context
				Case ResourceEventContext.Restore, ResourceEventContext.Paste
					If LogicalTreeNodeResourceBindingHelper.IsBindableResource(e.Resource) Then
						Me.AddResourceToLookup(DirectCast(e.Resource, AdvancedConfigurableResource))
					End If
			End Select
		End Sub

		Private Sub OnResourceRemoved(ByVal sender As Object, ByVal e As ResourceEventArgs) Handles m_ResourceManager.ResourceRemoved
			Select Case e.Context
				' Likewise, only reset and cut removals drop the entry from the lookup.
				Case ResourceEventContext.Reset, ResourceEventContext.Cut

					If LogicalTreeNodeResourceBindingHelper.IsBindableResource(e.Resource) Then
						Me.RemoveResourceFromLookup(DirectCast(e.Resource, AdvancedConfigurableResource))
					End If

			End Select
		End Sub

		Public Function FindResourceReferredByNode(ByVal node As ILogicalTreeNode) As AdvancedConfigurableResource
			Dim key As String = Me.GetNodeLookupKey(node)
			' Nothing is returned both for unbound nodes and for bound nodes whose key has no
			' resource.
			If key IsNot Nothing AndAlso Me.ResourceLookup.ContainsKey(key) Then
				Return Me.ResourceLookup(key)
			Else
				Return Nothing
			End If
		End Function

		Public Function FindNodesReferredByResource(ByVal resource As AdvancedConfigurableResource, ByVal container As ITreeNodeContainer(Of ILogicalTreeNode)) As List(Of ILogicalTreeNode)
			Dim nodes As List(Of ILogicalTreeNode) = New List(Of ILogicalTreeNode)()
			If LogicalTreeNodeResourceBindingHelper.IsBindableResource(resource) Then
				' Matching compares type and index directly rather than going through the lookup,
				' so it also works for resources that are not in the lookup.
				container.TraverseNodes(Sub(node)
											If Me.IsResourceReferredByNode(resource, DirectCast(node, ILogicalTreeNode)) Then
												nodes.Add(DirectCast(node, ILogicalTreeNode))
											End If
										End Sub)
			End If
			Return nodes
		End Function

		Public Function IsResourceReferredByNode(ByVal resource As AdvancedConfigurableResource, ByVal node As ILogicalTreeNode) As Boolean
			If resource Is Nothing Then
				Return False
			ElseIf Not LogicalTreeNodeResourceBindingHelper.IsBindableNode(node) Then
				Return False
			Else
				' The type must match exactly; a subclass of the node's resource type does not
				' count.
				Return DirectCast(node, LogicalTreeObjectResource).ResourceType.Value Is resource.GetType() AndAlso DirectCast(node, LogicalTreeObjectResource).ResourceIndex.Value = DirectCast(resource, ResourceUsageInfo).Index
			End If
		End Function

		Public Function FindNodesWithMissingResourceReferences(ByVal container As ITreeNodeContainer(Of ILogicalTreeNode)) As List(Of ILogicalTreeNode)
			Dim nodes As List(Of ILogicalTreeNode) = New List(Of ILogicalTreeNode)()
			container.TraverseNodes(Sub(node)
										' Unbound bindable nodes have no key, so they are reported
										' as missing as well.
										If LogicalTreeNodeResourceBindingHelper.IsBindableNode(DirectCast(node, ILogicalTreeNode)) AndAlso Me.FindResourceReferredByNode(DirectCast(node, ILogicalTreeNode)) Is Nothing Then
											nodes.Add(DirectCast(node, ILogicalTreeNode))
										End If
									End Sub)
			Return nodes
		End Function

		Public Shared Function CreateResourceNode(ByVal resource As AdvancedConfigurableResource) As ILogicalTreeNode
			If Not LogicalTreeNodeResourceBindingHelper.IsBindableResource(resource) Then
				Return Nothing
			ElseIf TypeOf resource Is IBacnetIPObjectResource Then
				Return LogicalTreeNodeResourceBindingHelper.CreateBacnetObjectResourceNode(resource)
			Else
				Return Nothing
			End If
		End Function

		Private Shared Function CreateBacnetObjectResourceNode(ByVal resource As AdvancedConfigurableResource) As ILogicalTreeNode
			Dim node As New LogicalTreeBacnetObject()
			' Here the index is copied from the resource as it is, unlike BindNode, which derives
			' the index from the instance number.
			node.ObjectIdentifier.Value = DirectCast(resource, IBacnetIPObjectResource).GetObjectIdentifier()
			node.ResourceIndex.Value = DirectCast(resource, ResourceUsageInfo).Index
			node.ResourceType.Value = resource.GetType()
			node.Name.Value = DirectCast(resource, ResourceUsageInfo).Name
			' ResourceType is already set at this point, so IsNodeBound is True for the new node
			' and BindNode leaves it alone.
			node.Save()
			Return node
		End Function

		Public Sub RemoveNodesWithMissingResourceReferences(ByVal container As ITreeNodeContainer(Of ILogicalTreeNode))
			' The list is built in full before any removal, so removing nodes does not disturb the
			' traversal that found them.
			For Each node As ILogicalTreeNode In Me.FindNodesWithMissingResourceReferences(container)
				node.Remove()
			Next
		End Sub

		#End Region
		
    End Class
    
End Namespace
