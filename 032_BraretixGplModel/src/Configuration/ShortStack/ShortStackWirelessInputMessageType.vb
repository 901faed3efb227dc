' Numeric codes for incoming wireless message kinds, in ORG or RORG form.
Namespace Configuration.ShortStack
Public Enum ShortStackWirelessInputMessageType
    RPS_ORG = 5
    OneBS_ORG = 6
    FourBS_ORG = 7
    HRC_ORG = 8
    RPS_RORG = 246
    OneBS_RORG = 213
    FourBS_RORG = 165
End Enum
End Namespace
