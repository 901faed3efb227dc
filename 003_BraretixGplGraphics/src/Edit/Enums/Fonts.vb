Namespace Edit.Enums

    ''' <summary>
    ''' Values are implicit: Prototype 0, Normal 1, Bold 2.
    ''' </summary>
    Public Enum Fonts
        ''' <summary>Lower Case</summary>
        Prototype
        ''' <summary>Upper case short font</summary>
        Normal
        ''' <summary>Upper case font</summary>
        Bold

    End Enum

End Namespace
