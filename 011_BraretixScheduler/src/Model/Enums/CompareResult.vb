Namespace Model.Enums

    ''' <summary>
    ''' Flags values, so Less Or Equals combines, and HasFlag tests each bit.
    ''' </summary>
    <Flags()> _
    Public Enum CompareResult
        None = 0
        Less = 1
        Equals = 2
        Greater = &H4
        ''' <summary>
        ''' The items link back to one another.
        ''' </summary>
        Circular = &H8
    End Enum

End Namespace
