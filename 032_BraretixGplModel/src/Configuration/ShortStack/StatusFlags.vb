' Only the values 1 and 3 are named; no member has the value 0.
Namespace Configuration.ShortStack
    Public Enum StatusFlags
        Fault = 1
        OutOfService = 3
    End Enum
End Namespace
