' Sixteen light groups as bit flags, one bit each from 1 up to 32768, so several groups combine
' with Or: groups 1 and 3 give 1 Or 4 = 5. NoLightGroup is zero, the empty set, and the
' descriptions give display names.
Imports System.ComponentModel

Namespace Configuration.IP
<Flags> _
Public Enum DaliLightGroups
    <Description("No group")> _
    NoLightGroup = 0
    <Description("Group 1")> _
    LightGroup1 = 1
    <Description("Group 2")> _
    LightGroup2 = 2
    <Description("Group 3")> _
    LightGroup3 = 4
    <Description("Group 4")> _
    LightGroup4 = 8
    <Description("Group 5")> _
    LightGroup5 = 16
    <Description("Group 6")> _
    LightGroup6 = 32
    <Description("Group 7")> _
    LightGroup7 = 64
    <Description("Group 8")> _
    LightGroup8 = 128
    <Description("Group 9")> _
    LightGroup9 = 256
    <Description("Group 10")> _
    LightGroup10 = 512
    <Description("Group 11")> _
    LightGroup11 = 1024
    <Description("Group 12")> _
    LightGroup12 = 2048
    <Description("Group 13")> _
    LightGroup13 = 4096
    <Description("Group 14")> _
    LightGroup14 = 8192
    <Description("Group 15")> _
    LightGroup15 = 16384
    <Description("Group 16")> _
    LightGroup16 = 32768
End Enum
End Namespace
