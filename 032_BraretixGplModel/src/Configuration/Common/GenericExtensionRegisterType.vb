' Four register kinds with implicit values 0 to 3, as the trailing comments record, so reordering
' members changes their stored numbers.
Namespace Configuration.Common
    Public Enum GenericExtensionRegisterType
        RegisterTypeCoil                     ' 0
        RegisterTypeDiscreateInput           ' 1
        RegisterTypeInputRegister            ' 2
        RegisterTypeHoldingRegister          ' 3
    End Enum
End Namespace
