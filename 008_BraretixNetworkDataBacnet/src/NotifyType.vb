''' <summary>
''' Indicates type of event notification
''' </summary>
Public Enum NotifyType
    ''' <summary>
    ''' Deprecated, replaced by Event
    ''' </summary>
    Alarm

    ''' <summary>
    ''' Event
    ''' </summary>
    [Event]

    ''' <summary>
    ''' Only expected for Acknowledgement
    ''' </summary>
    AckNotification

End Enum
