' Declares an empty interface that configuration requests can carry as an optional context.
Namespace Configuration.IP2

    Public Interface IIP2ConfigurationContext

    End Interface

End Namespace
