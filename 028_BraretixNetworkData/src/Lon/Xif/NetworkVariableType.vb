' Codes network variable kinds as 0 through 4 in declared order.
Option Explicit On
Option Strict On

Namespace Lon.Xif


    Public Enum NetworkVariableType
        Nci = 0
        Nvi
        NviTypeChangeable
        NvoTypeChangeable
        Nvo
    End Enum

End Namespace
