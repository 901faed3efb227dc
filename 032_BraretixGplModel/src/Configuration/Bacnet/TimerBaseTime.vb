' Time units 0 to 3, with display texts from the DCDescription attribute.
Namespace Configuration.Bacnet
Public Enum TimerBaseTime
    <DCDescription("Seconds")> Seconds   = 0
    <DCDescription("Minutes")> Minutes   = 1
    <DCDescription("Hours")>   Hours     = 2
    <DCDescription("Days")>    Days      = 3
End Enum
End Namespace
