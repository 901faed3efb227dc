''' <summary>
''' Log status
''' </summary>
Public Enum LogStatus
    ''' <summary>
    ''' Logging is disabled
    ''' </summary>
    LogDisabled

    ''' <summary>
    ''' Log buffer has been purged
    ''' </summary>
    BufferPurged
End Enum
