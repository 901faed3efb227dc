' Timer settings with display texts through DCDescription: the count direction is Up 0 or Down 1,
' and the base time unit runs from Seconds 0 to Days 3.
Imports Braretix.Shared.Tools

Namespace Configuration.ShortStack
    Public Enum TimerDirection
        <DCDescription("Up")> CountUp = 0
        <DCDescription("Down")> CountDown = 1
    End Enum

    Public Enum TimerBaseTime
        <DCDescription("Seconds")> Seconds = 0
        <DCDescription("Minutes")> Minutes = 1
        <DCDescription("Hours")> Hours = 2
        <DCDescription("Days")> Days = 3
    End Enum
End Namespace
