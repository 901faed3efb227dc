' Lets an implementer expose a read-only trend log name string.
Namespace Configuration.IP

    Public Interface ITrendLogNameProvider

        ReadOnly Property TrendLogName As String

    End Interface

End Namespace
