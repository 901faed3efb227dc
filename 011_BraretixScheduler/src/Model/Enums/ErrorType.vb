Namespace Model.Enums

    ''' <summary>
    ''' The kind of message shown in the status bar; passed to SchedulerApplication.ClearInfo.
    ''' </summary>
    Public Enum ErrorType
        ''' <summary>
        ''' An error in the shown data (the events of the day view).
        ''' </summary>
        Data = 1
    End Enum

End Namespace
