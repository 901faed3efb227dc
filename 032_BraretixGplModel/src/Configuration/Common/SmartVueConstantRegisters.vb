' SmartVue constant register slots, numbered 0 to 4 in the listed order.
Namespace Configuration.Common
    Public Enum SmartVueConstantRegisters
        MacAddressHighLimit
        WirelessModuleNumber
        WirelessModuleId
        WirelessModuleIdPart2
        WirelessModuleValidityFlags
    End Enum
End Namespace
