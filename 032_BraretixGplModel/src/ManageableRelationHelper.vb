' Keeps a process-wide registry that maps a resource type to the child types it owns through
' manageable ownership relations, and answers lookups against it. Registration merges into any
' existing entry without duplicates. Lookups match the exact runtime type only, so registering a
' base type does not cover its subclasses. The analysis handlers call
' IsManageableOwnershipRelation to decide which relations their graph walks must not cross.
Imports Braretix.Shared
Imports Braretix.Gpl.Model.Configuration

Public NotInheritable Class ManageableRelationHelper

    Private Shared _ManageableOwnerships As Dictionary(Of Type, List(Of Type)) = New Dictionary(Of Type, List(Of Type))

    Public Shared Sub RegisterManageableOwnershipRelation(fromType As Type, toTypes As Type())
        If (Not _ManageableOwnerships.ContainsKey(fromType)) Then
            _ManageableOwnerships.Item(fromType) = New List(Of Type)
        End If
        For Each toType As Type In toTypes
            If (Not _ManageableOwnerships.Item(fromType).Contains(toType)) Then
                _ManageableOwnerships.Item(fromType).Add(toType)
            End If
        Next
    End Sub

    Public Shared Function IsManageableRelationOwner(resource As ResourceUsageInfo) As Boolean
        Return _ManageableOwnerships.ContainsKey(resource.GetType)
    End Function

    ''' <summary>
    ''' When the type is registered this returns the registry's own list, so a caller that changes
    ''' it changes the registry; otherwise it returns a new empty list.
    ''' </summary>
    Public Shared Function GetManageableOwneredTypes(resource As ResourceUsageInfo) As List(Of Type)
        If IsManageableRelationOwner(resource) Then
            Return _ManageableOwnerships.Item(resource.GetType)
        Else
            Return New List(Of Type)
        End If
    End Function

    Public Shared Function IsManageableOwnershipRelation(relation As ResourceRelationship) As Boolean
        If (relation.IsOwnershipRelation() AndAlso
            IsManageableRelationOwner(relation.FromResource) AndAlso
            _ManageableOwnerships.Item(relation.FromResource.GetType()).Contains(relation.ToResource.GetType())) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
