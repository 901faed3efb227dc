' Configuration data whose content is held as a byte array.
Namespace Configuration
Public Interface IBinaryResourceConfigurationData
    Inherits IResourceConfigurationData

    Property BinaryData As Byte()

End Interface
End Namespace
