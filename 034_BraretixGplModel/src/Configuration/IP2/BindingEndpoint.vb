Namespace Configuration.IP2
    ''' <summary>
    ''' Identifies a binding's endpoint.
    ''' </summary>
    Public Enum BindingEndpoint
        ''' <summary>
        ''' Being first, ElementA is 0 and the default value of the type.
        ''' </summary>
        ElementA
        ElementB
    End Enum
End Namespace
