''' <summary>
''' Undefined and NotOnline are negative, so they never equal a device status code from 0 up.
''' </summary>
Public Enum DeviceStatus
    Undefined = -2
    NotOnline = -1
    Operational = 0
    OperationalReadOnly = 1
    DownloadRequired = 2
    DownloadInProgress = 3
    NonOperational = 4
    BackupInProgress = 5
    ' Names the other callers use for the same states: not yet read, and no answer.
    Unknown = Undefined
    NotSet = Undefined
    Unreachable = NotOnline
    Disconnected = NotOnline
    RequestFailed = NotOnline
    RequestTimedOut = NotOnline
    Responsive = Operational
    Online = Operational
    Running = Operational
    OK = Operational
    Offline = NotOnline
    NoResponse = NotOnline
    ' Guessed values (no file settles them): states beyond the device's system status codes 0 to 5.
    Initializing = 6
    OnlineInError = 7
    Warning = 8
End Enum
