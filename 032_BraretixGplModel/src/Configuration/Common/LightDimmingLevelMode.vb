Imports System.ComponentModel

Namespace Configuration.Common
''' <summary>
''' Enumeration that identifies what the targeted light will do when an 'On' command is received.
''' </summary>
Public Enum LightDimmingLevelMode
    ''' <summary>
    ''' The light will come back to what the last known level was (before it was turned off).
    ''' </summary>
    <Description("Last level")> LastLevel = -1
    ''' <summary>
    ''' The light will not come back, stays turned off.
    ''' </summary>
    <Description("Off")> Off = 0
    ''' <summary>
    ''' The light will be set to a preconfigured light level.
    ''' </summary>
    <Description("Specific level")> SpecificLevel = 1
End Enum

End Namespace
