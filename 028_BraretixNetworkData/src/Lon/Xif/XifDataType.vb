Namespace Lon.Xif
    ''' <summary>
    ''' Enumeration of xif data type
    ''' </summary>
    Public Enum XifDataType
        ''' <summary>
        ''' Values are implicit from Character = 0. The brackets let the keywords Short and Long
        ''' serve as member names.
        ''' </summary>
        [Character]
        [Short]
        [Long]
        [Bitfield]
        [Union]
        [Typeless]

    End Enum
End Namespace
