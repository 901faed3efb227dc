Namespace Edit.Enums
''' <summary>Selects or deselects element</summary>
Public Enum Selects
    ''' <summary>All elements will be select</summary>
    All = 0

    ''' <summary>All elements will be deselect</summary>
    None = 1

    ''' <summary>Inverts select element</summary>
    Inverse = 2
End Enum
End Namespace
