' Flags for register binding direction, where Both combines the two bits into 3.
Namespace Shapes.Blocks.IP

    <Flags>
    Public Enum IPSmartVueRegisterBindingDirection
        None = 0
        ObjectToRegister = 1
        RegisterToObject = 2
        Both = ObjectToRegister Or RegisterToObject
    End Enum

End Namespace
