' Flags for register direction; Input Or Output gives 3, meaning both directions.
Namespace Configuration.Common
    <Flags>
    Public Enum GenericExtensionRegisterDirection
        None = 0
        Input = 1
        Output = 2
    End Enum
End Namespace
