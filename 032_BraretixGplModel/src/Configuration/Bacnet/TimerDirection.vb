' CountUp is 0 and CountDown is 1; DCDescription gives Up and Down.
Namespace Configuration.Bacnet
Public Enum TimerDirection
    <DCDescription("Up")>   CountUp
    <DCDescription("Down")> CountDown
End Enum
End Namespace
