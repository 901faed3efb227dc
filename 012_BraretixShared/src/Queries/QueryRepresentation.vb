Namespace Queries
    ''' <summary>
    ''' Strong identifiers stay valid while the object lives (identity keys); weak ones are names.
    ''' </summary>
    Public Enum QueryRepresentation
        Strong
        Weak
    End Enum
End Namespace
