' Finds logical-tree nodes that bind to resources owned by a resource usage info and records them
' as references. The matching reference info rewrites a node's resource index when its resource is
' renumbered. The handler reads the logical tree at index 0 and searches it recursively for each
' owned child. It records one reference per matching node under the referenceable being analyzed,
' with the child resource as the reference's target.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Collections

Namespace Platforms.IP
  Public Class IPEnvysionDataTreeAnalysisHandler
    Inherits ObjectReferenceAnalysisHandler

    Public Overrides Function AnalyzeReferences(ByVal analyzer As ReferenceAnalyzer, ByVal referenceable As IReferenceable, ByVal result As ReferenceAnalysisResult) As Boolean
      ' Only resource usage infos are analyzed; anything else reports no references.
      If TypeOf referenceable IsNot ResourceUsageInfo Then Return False

      Dim resourceManager As ResourceManager = analyzer.Project.ResourceManager

      Dim valuesTree As LogicalTreeResource = CType(resourceManager.GetResourceInfo(GetType(LogicalTreeResource), 0, True), LogicalTreeResource)
      ' Without a logical tree there is nothing to search.
      If valuesTree Is Nothing Then Return False

      Dim success As Boolean = False
      Dim ownershipRelationChildrenResources As List(Of ResourceUsageInfo) = GetOwnershipRelationChildrenResources(Of ResourceUsageInfo)(referenceable)
      For Each childResource As ResourceUsageInfo In ownershipRelationChildrenResources
        Dim logicalTreeResources As New List(Of LogicalTreeObjectResource)()
        ' A fresh list for each child keeps that child's matches separate. One child may be bound
        ' by several nodes, and each of them becomes its own reference.
        If TryGetLogicalTreeNodeBindingToResource(valuesTree.Tree.Value.ChildNodes, childResource.[GetType](), childResource.Index, logicalTreeResources) Then
          For Each logicalTreeObjectResource As LogicalTreeObjectResource In logicalTreeResources
            result.References(referenceable).Add(New IPEnvysionDataTreeReferenceInfo(referenceable, childResource, logicalTreeObjectResource))
          Next
          success = True
        End If
      Next

      Return success
    End Function

    ''' <summary>
    ''' Depth-first search that collects every LogicalTreeObjectResource whose resource type is
    ''' exactly resourceType and whose resource index equals index. A derived type does not match,
    ''' because the Type objects are compared by reference.
    ''' </summary>
    Private Function TryGetLogicalTreeNodeBindingToResource(ByVal nodes As ITreeNodeCollection(Of ILogicalTreeNode), ByVal resourceType As Type, ByVal index As Integer, ByRef ltResources As List(Of LogicalTreeObjectResource)) As Boolean
      Dim success As Boolean = False
      For Each node As ILogicalTreeNode In nodes
        Dim so As LogicalTreeObjectResource = TryCast(node, LogicalTreeObjectResource)
        If so IsNot Nothing AndAlso so.ResourceType.Value Is resourceType AndAlso so.ResourceIndex.Value = index Then
          ltResources.Add(so)
          success = True
        End If

        ' Or, not OrElse, so the subtree is still searched after a match and nodes further down
        ' are collected too.
        success = success Or TryGetLogicalTreeNodeBindingToResource(node.ChildNodes, resourceType, index, ltResources)
      Next

      Return success
    End Function
  End Class

  ''' <summary>
  ''' Reference from a logical-tree node to the resource it binds. The node is kept as From.Owner
  ''' and the resource as To.
  ''' </summary>
  Public Class IPEnvysionDataTreeReferenceInfo
    Inherits ExplicitReferenceInfo

    Public ReadOnly Property Resource() As ResourceUsageInfo
      Get
        Return CType([To], ResourceUsageInfo)
      End Get
    End Property

    Public ReadOnly Property LogicalTreeObjectResource() As LogicalTreeObjectResource
      Get
        Return CType(From.Owner, LogicalTreeObjectResource)
      End Get
    End Property

    Public Sub New(ByVal referenceable As IReferenceable, ByVal owner As ResourceUsageInfo, ByVal info As LogicalTreeObjectResource)
      MyBase.New(referenceable, info, owner)
    End Sub

    Protected Overrides Sub Update()
      ' The node stores the resource's own, zero-based index, as the binding helper writes it.
      LogicalTreeObjectResource.ResourceIndex.FastSetValue(Resource.Index)
      LogicalTreeObjectResource.ResourceIndex.Save()
    End Sub

  End Class
End Namespace
