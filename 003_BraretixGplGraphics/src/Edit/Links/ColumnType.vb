Namespace Edit.Links

    ''' <summary>
    ''' Flags can be combined bitwise. For example, Extremity Or ExtremeLeft = 40 marks the first
    ''' column, and None (0) means no flag is set.
    ''' </summary>
    <Flags()>
    Public Enum ColumnType
        ''' <summary>
        ''' Undefined
        ''' </summary>
        None = 0
        ''' <summary>
        ''' Column can be removed
        ''' </summary>
        Removable = 1
        ''' <summary>
        ''' Node before this one can remove it and transfer link to following node
        ''' </summary>
        ExportToPrevious = 2
        ''' <summary>
        ''' Node after this one can remove it and transfer link to preceding node
        ''' </summary>
        ExportToNext = 4
        ''' <summary>
        ''' Column is either the first or the last
        ''' </summary>
        Extremity = 8
        ''' <summary>
        ''' Column is the last one
        ''' </summary>
        ExtremeRight = 16
        ''' <summary>
        ''' Column is the first one
        ''' </summary>
        ExtremeLeft = 32
    End Enum

End Namespace
