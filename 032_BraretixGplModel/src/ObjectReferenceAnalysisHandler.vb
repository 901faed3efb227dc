' Base class for reference analysis handlers that look for uses of resources. Subclasses implement
' AnalyzeReferences and can call the helpers here, which add entries to result.References under
' the analyzed item and return whether anything was found. Two graph walks support them: one
' follows relations both ways to gather connected resources, and the other follows only outgoing
' relations to gather children. Both walks use the item list as their visited set and skip
' manageable ownership relations registered in ManageableRelationHelper. Under the AllRefs scope
' the helpers keep collecting after the first hit; under any other scope they stop adding.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared

Public MustInherit Class ObjectReferenceAnalysisHandler
    Implements IReferenceAnalysisHandler

    Public MustOverride Function AnalyzeReferences(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, result As ReferenceAnalysisResult) As Boolean Implements IReferenceAnalysisHandler.AnalyzeReferences

    ''' <summary>
    ''' If the resource has users, this records a block reference owned by its first user's User. It
    ''' then records a reference for each connected resource that has users. An item that is not a
    ''' ResourceUsageInfo returns False and records nothing.
    ''' </summary>
    Public Function IsResourceReferencedOnBlock(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, result As ReferenceAnalysisResult) As Boolean
        Dim hasReferences As Boolean = False
        If (TypeOf referenceable Is ResourceUsageInfo) Then
            If (CType(referenceable, ResourceUsageInfo).ResourceUsers.Count > 0) Then
                ' References(referenceable) must already hold a list, which the
                ' ReferenceAnalysisResult constructor creates for each queried item; without it
                ' this indexer throws.
                result.References(referenceable).Add(New BlockReferenceInfo(referenceable, CType(referenceable, ResourceUsageInfo).ResourceUsers.Item(0).User))
                hasReferences = True
            End If
            ' The returned list starts with the resource itself, so under AllRefs a resource with
            ' users is recorded twice: once through its first user and once in this loop.
            Dim resourcesOnRelationShip As List(Of ResourceUsageInfo) = Me.GetResourcesOnRelationship(CType(referenceable, ResourceUsageInfo))
            For Each resource As ResourceUsageInfo In resourcesOnRelationShip
                If (Not hasReferences OrElse (result.Query.Options.Scope = ReferenceAnalysisScope.AllRefs)) Then
                    If (resource.ResourceUsers.Count > 0) Then
                        result.References(referenceable).Add(New BlockReferenceInfo(referenceable, resource))
                        hasReferences = True
                    End If
                End If
            Next
        End If
        Return hasReferences
    End Function

    ''' <summary>
    ''' Records the association relations of a resource whose runtime type is, or derives from, one
    ''' of resourceTypesToTest. Any relation with an end whose exact runtime type is excludedType is
    ''' skipped. A Nothing excludedType excludes nothing, because GetType never returns Nothing.
    ''' </summary>
    Public Function IsResourceReferencedOnBlockAssociationRelationIncluded(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, resultat As ReferenceAnalysisResult, resourceTypesToTest As List(Of Type), excludedType As Type) As Boolean
        Dim hasReferences As Boolean = False
        Dim relationship As ResourceRelationship
        Dim resource As ResourceRelationship
        If (TypeOf referenceable Is ResourceUsageInfo) Then
            For Each resourceToTest As Type In resourceTypesToTest
                If (Not hasReferences OrElse (resultat.Query.Options.Scope = ReferenceAnalysisScope.AllRefs)) Then
                    ' Example: if the list holds a base type, a derived resource passes; an
                    ' unrelated type in the list simply moves on to the next entry.
                    If (resourceToTest Is CType(referenceable, ResourceUsageInfo).GetType OrElse resourceToTest.IsAssignableFrom(CType(referenceable, ResourceUsageInfo).GetType)) Then
                        ' Only the direct relations of this resource are scanned here, with no
                        ' graph walk.
                        For Each resource In CType(referenceable, ResourceUsageInfo).GetAllRelations
                            If (Not hasReferences OrElse (resultat.Query.Options.Scope = ReferenceAnalysisScope.AllRefs)) Then
                                If ((resource.Type = ResourceRelationshipType.AssociationRelation) AndAlso (Not resource.ToResource.GetType Is excludedType) AndAlso (Not resource.FromResource.GetType Is excludedType)) Then
                                    relationship = resource
                                    ' The recorded owner is the end that is not the analyzed item;
                                    ' if both ends are the item, ToResource is used.
                                    resultat.References(referenceable).Add(New ResourceRelationReferenceInfo(referenceable, If(relationship.FromResource Is referenceable, relationship.ToResource, relationship.FromResource)))
                                    hasReferences = True
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        End If
        Return hasReferences
    End Function


    Public Function IsResourceReferencedOnBlockAssociationRelationIncluded(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, result As ReferenceAnalysisResult, resourceTypes As List(Of Type)) As Boolean
        Return Me.IsResourceReferencedOnBlockAssociationRelationIncluded(analyzer, referenceable, result, resourceTypes, Nothing)
    End Function

    ''' <summary>
    ''' Returns the resource plus everything reachable through relations in either direction.
    ''' Registered ownership relations and relations of no type are not followed, and association
    ''' relations are followed only when associationIncluded is True.
    ''' </summary>
    Protected Function GetResourcesOnRelationship(resource As ResourceUsageInfo, Optional associationIncluded As Boolean = False) As List(Of ResourceUsageInfo)
        Dim resultat As List(Of ResourceUsageInfo) = New List(Of ResourceUsageInfo)()
        FillResourceWithRelationship(resource, associationIncluded, resultat)
        Return resultat
    End Function

    ''' <summary>
    ''' items serves as the visited set: checking Contains before each recursive call makes cycles
    ''' end. Because Contains is a linear scan, large graphs cost quadratic time.
    ''' </summary>
    Private Sub FillResourceWithRelationship(resource As ResourceUsageInfo, associationIncluded As Boolean, items As List(Of ResourceUsageInfo))
        If (Not items.Contains(resource)) Then
            items.Add(resource)
        End If

        For Each relation As ResourceRelationship In resource.GetAllRelations()
            If relation.Type = ResourceRelationshipType.None Then Continue For
            If (Not ManageableRelationHelper.IsManageableOwnershipRelation(relation)) Then
                If (Not items.Contains(relation.ToResource)) Then
                    If (associationIncluded OrElse (relation.Type <> ResourceRelationshipType.AssociationRelation)) Then
                        FillResourceWithRelationship(relation.ToResource, associationIncluded, items)
                    End If
                End If
                If (Not items.Contains(relation.FromResource)) Then
                    If (associationIncluded OrElse (relation.Type <> ResourceRelationshipType.AssociationRelation)) Then
                        FillResourceWithRelationship(relation.FromResource, associationIncluded, items)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the item, if it is a T, followed by its child resources of type T in walk order,
    ''' without duplicates. Anything that is not a ResourceUsageInfo gives an empty list. Example:
    ''' for parent A (not a T) with children B and C, where only C is a T, the result is just C.
    ''' </summary>
    Protected Function GetOwnershipRelationChildrenResources(Of T As ResourceUsageInfo)(referenceable As IReferenceable) As List(Of T)
        Dim result As List(Of T) = New List(Of T)
        Dim allResources As List(Of ResourceUsageInfo)
        Dim resource As ResourceUsageInfo
        If Not (TypeOf referenceable Is ResourceUsageInfo) Then
            Return result
        End If
        If (TypeOf referenceable Is T) Then
            result.Add(CType(referenceable, T))
        End If
        allResources = New List(Of ResourceUsageInfo)()
        Me.FillAllChildrenResources(CType(referenceable, ResourceUsageInfo), allResources)
        For Each resource In allResources
            ' The starting item is also in allResources; the Contains check stops it from being
            ' added a second time.
            If ((TypeOf resource Is T) AndAlso (Not result.Contains(CType(resource, T)))) Then
                result.Add(CType(resource, T))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Only relations with resource as the source are followed, so parents are never collected.
    ''' Association relations, relations of no type and registered ownership relations stop the walk.
    ''' </summary>
    Protected Sub FillAllChildrenResources(resource As ResourceUsageInfo, items As List(Of ResourceUsageInfo))
        If (Not items.Contains(resource)) Then
            items.Add(resource)
        End If
        Dim resources As List(Of ResourceRelationship) = resource.GetRelationsAsSource
        For Each relation As ResourceRelationship In resources
            ' Checking items before recursing means a child reached by two paths is visited once,
            ' and cycles end.
            If (Not ManageableRelationHelper.IsManageableOwnershipRelation(relation)) AndAlso
               (relation.Type <> ResourceRelationshipType.AssociationRelation) AndAlso
               (relation.Type <> ResourceRelationshipType.None) AndAlso
               (Not items.Contains(relation.ToResource)) Then
                Me.FillAllChildrenResources(relation.ToResource, items)
            End If
        Next
    End Sub

End Class
