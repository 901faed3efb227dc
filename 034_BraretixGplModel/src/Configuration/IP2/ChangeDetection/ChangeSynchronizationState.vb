Imports System.ComponentModel

Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' Defines the position of a synchronization request in the process.
    ''' </summary>
    Public Enum ChangeSynchronizationState
        ''' <summary>
        ''' The requests is pending it's execution.
        ''' </summary>
        <Description("Awaiting synchronization")>
        Pending

        ''' <summary>
        ''' The request is being executed by the processor.
        ''' </summary>
        <Description("Synchronizing...")>
        Executing

        ''' <summary>
        ''' The request was successfully executed.
        ''' </summary>
        <Description("Successfully synchronized")>
        Succeeded

        ''' <summary>
        ''' The request failed.
        ''' </summary>
        <Description("Failed to synchronize")>
        Failed

        ''' <summary>
        ''' The request was canceled.
        ''' </summary>
        <Description("Synchronization canceled")>
        Cancelled
    End Enum
End Namespace
