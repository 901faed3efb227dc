' Synchronous is 0 and Aynchronous is 1.
Namespace Configuration.Common
Public Enum DeviceConfigurationProcessingType
    Synchronous
    Aynchronous
End Enum
End Namespace
