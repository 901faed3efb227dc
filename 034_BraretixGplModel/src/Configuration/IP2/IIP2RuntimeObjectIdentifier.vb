Namespace Configuration.IP2
    ''' <summary>
    ''' Interface used to identify an IP2 runtime object.
    ''' </summary>
    Public Interface IIP2RuntimeObjectIdentifier

        ''' <summary>
        ''' Gets the type of runtime object.
        ''' </summary>
        ReadOnly Property [Type] As IP2RuntimeObjectType

        ''' <summary>
        ''' Gets the runtime identifier of the [Object] referenced by this BindingEndpoint
        ''' </summary>
        ReadOnly Property Id As Integer

    End Interface
End Namespace
