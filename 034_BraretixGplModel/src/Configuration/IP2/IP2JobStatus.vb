' Names the states of a job, each with an uppercase Description text; Canceled's Description is
' spelled CANCELLED.
Imports System.ComponentModel

Namespace Configuration.IP2
    Public Enum IP2JobStatus
        <Description("IDLE")>
        Idle

        <Description("WAITING")>
        Waiting

        <Description("RUNNING")>
        Running

        <Description("COMPLETED")>
        Completed

        <Description("FAILED")>
        Failed

        <Description("CANCELLED")>
        Canceled
    End Enum
End Namespace
