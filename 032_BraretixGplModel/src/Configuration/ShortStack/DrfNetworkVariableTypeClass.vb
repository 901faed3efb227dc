' Three network variable type classes: Simple 0, Array 1 and Complex 2.
Namespace Configuration.ShortStack
    Public Enum DrfNetworkVariableTypeClass
        Simple
        Array
        Complex
    End Enum
End Namespace
