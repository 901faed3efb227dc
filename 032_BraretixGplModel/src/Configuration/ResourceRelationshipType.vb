Namespace Configuration
''' <summary>
''' Enumerates the kind of relationships a resource could have with the rest of the graph.
''' </summary>
Public Enum ResourceRelationshipType
    ''' <summary>
    ''' Values are implicit (0, 1, 2), so inserting a member renumbers every member after it.
    ''' </summary>
    Association
    SingleOwnership
    MutualOwnership
    ''' <summary> No relationship: any relation of this type is allowed. </summary>
    None = -1
    AssociationRelation = Association
End Enum
End Namespace
