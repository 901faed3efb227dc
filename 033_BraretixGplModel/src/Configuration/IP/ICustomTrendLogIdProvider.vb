' Lets an implementer return an integer trend log offset for its resource.
Namespace Configuration.IP

    Public Interface ICustomTrendLogIdProvider

        Function GetResourceTrendLogOffset() As Integer

    End Interface

End Namespace
