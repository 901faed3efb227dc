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
    ''' <summary> The names the SmartSense resources use. </summary>
    Normal = Association
    Uses = Association
    Strong = SingleOwnership
    ''' <summary>
    ''' Relations the nLight resources give their BACnet objects. No file settles the values: the next ones.
    ''' </summary>
    Network = 3
    Configuration = 4
End Enum
End Namespace
