' Resource ids are all explicit, from 1 to 24 with 9 unused. No member has 0, so an uninitialised
' ResourceId holds no named value. Brackets only escape identifiers, so bracketed names behave
' like plain ones.
Namespace Configuration.ShortStack
    Public Enum ResourceId
        [NetworkVariableInput] = 1
        [NetworkVariableOutput] = 2
        [HardwareInput] = 3
        [HardwareOutput] = 4
        [EnumConstant] = 5
        [NumericConstant] = 6
        [EnumValue] = 7
        [NumericValue] = 8
        [WirelessInput] = 10
        PressureSensor = 11
        FlowSensor = 12
        DamperMotor = 13
        [WirelessOutput] = 14
        [ComSensorOutput] = 15
        [BooleanValue] = 16
        [BooleanConstant] = 17
        [SetpointConstant] = 18
        [NetworkVariable] = 19
        [MultiSensor] = 20
        LightOutput = 21
        SunblindOutputRotation = 22
        SunblindOutputTranslation = 23
        [PidLoop] = 24
    End Enum
End Namespace
