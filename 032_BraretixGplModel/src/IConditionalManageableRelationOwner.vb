''' <summary>
''' Reports, per target resource type, whether an ownership relation is manageable.
''' </summary>
Public Interface IConditionalManageableRelationOwner
    Function IsOwnershipRelationManageable(toResourceType As Type) As Boolean
End Interface
