Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' Represents the state of the detector's operation.
    ''' </summary>
    Public Enum ChangeDetectionState
        ''' <summary>
        ''' Not running, the detector is ready to verify the changes.
        ''' </summary>
        Ready = 0

        ''' <summary>
        ''' The detector is processing the changes.
        ''' </summary>
        Working

        ''' <summary>
        ''' Completed the last detection run.
        ''' </summary>
        Done
    End Enum
End Namespace
