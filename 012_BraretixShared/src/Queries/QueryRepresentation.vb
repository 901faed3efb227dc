Namespace Queries
    ''' <summary>
    ''' Strong identifiers stay valid while the object lives (identity keys); weak ones are names.
    ''' </summary>
    Public Enum QueryRepresentation
        Strong
        Weak
        ''' <summary>
        ''' The schemes' own names for the two forms: identifiers and paths are written in the
        ''' strong form, names in the weak (quoted) form, so a query reads back in the mode it was
        ''' written in.
        ''' </summary>
        [Default] = Strong
        Identifier = Strong
        Path = Strong
        LocalQuery = Strong
        FullName = Strong
        Name = Weak
        Hierarchical = Weak
        AbsoluteName = Weak
        NameQuery = Weak
        Simplified = Weak
        Text = Weak
    End Enum
End Namespace
