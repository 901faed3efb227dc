' Configuration data with a settable context object and an emptiness test.
Namespace Configuration
Public Interface IResourceConfigurationData

    Property Context As Object
    ReadOnly Property IsEmpty As Boolean

End Interface
End Namespace
