' Write is 0 and Read is 1, so an unset value means Write.
Namespace Configuration.Common
Public Enum GenericExtensionRegisterAccessType
    Write
    Read
End Enum
End Namespace
