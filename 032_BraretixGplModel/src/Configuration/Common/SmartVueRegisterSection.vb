' Four SmartVue register sections, valued 0 to 3 in listed order.
Namespace Configuration.Common
    Public Enum SmartVueRegisterSection
        DefaultRegisters
        StandardRegisters
        SharedRegisters
        ConstantRegisters
    End Enum
End Namespace
