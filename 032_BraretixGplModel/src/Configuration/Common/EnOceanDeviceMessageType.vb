' Two numbering sets: the ORG members take 5 to 8, and the RORG members take high codes.
Namespace Configuration.Common
Public Enum EnOceanDeviceMessageType As Integer
    RPS_ORG = 5
    OneBS_ORG = 6
    FourBS_ORG = 7
    HRC_ORG = 8
    RPS_RORG = &HF6
    OneBS_RORG = &HD5
    FourBS_RORG = &HA5
End Enum
End Namespace
