' None is -1, so an uninitialised EnumerationMode holds Binary (0).
Namespace Configuration.Common.ViewModel
    Public Enum EnumerationMode
        None = -1
        Binary = 0
        MultiValue = 1
        Free = 2
    End Enum
End Namespace
