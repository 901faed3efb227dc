''' <summary>
''' Life safety modes 0 to 14; brackets let the keywords On and Default name members.
''' </summary>
Public Enum LifeSafetyMode
    Off = 0
    [On] = 1
    Test = 2
    Manned = 3
    Unmanned = 4
    Armed = 5
    Disarmed = 6
    Prearmed = 7
    Slow = 8
    Fast = 9
    Disconnected = 10
    Enabled = 11
    Disabled = 12
    AutomaticReleaseDisabled = 13
    [Default] = 14
End Enum
