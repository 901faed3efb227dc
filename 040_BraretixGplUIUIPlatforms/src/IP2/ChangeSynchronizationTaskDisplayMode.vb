' Lists the filters for showing change synchronization tasks, each with Description text for
' display.
Imports System.ComponentModel

Namespace IP2
Public Enum ChangeSynchronizationTaskDisplayMode
    ''' <summary>
    ''' All is 0, and the later members count up from it in the declared order.
    ''' </summary>
    <Description("Show all tasks")>
    All = 0
    <Description("Show only pending tasks")>
    Pending
    <Description("Show only completed tasks")>
    Completed
    <Description("Show only tasks that succeeded")>
    Succeeded
    <Description("Show only tasks with errors")>
    Failed
    <Description("Show only canceled tasks")>
    Canceled
End Enum
End Namespace
