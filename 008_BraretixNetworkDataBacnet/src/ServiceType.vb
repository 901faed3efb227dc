''' <summary>
''' The bit positions of BACnetServicesSupported (21), used as BitString(Of ServiceType) in
''' protocol-services-supported.
''' </summary>
Public Enum ServiceType
    ''' <summary>
    ''' Each value is a bit position counted from 0, so a device that supports ReadProperty and
    ''' WhoIs has bits 12 and 34 set.
    ''' </summary>
    AcknowledgeAlarm = 0
    ConfirmedCovNotification = 1
    ConfirmedEventNotification = 2
    GetAlarmSummary = 3
    GetEnrollmentSummary = 4
    SubscribeCov = 5
    AtomicReadFile = 6
    AtomicWriteFile = 7
    AddListElement = 8
    RemoveListElement = 9
    CreateObject = 10
    DeleteObject = 11
    ReadProperty = 12
    ReadPropertyConditional = 13
    ReadPropertyMultiple = 14
    WriteProperty = 15
    WritePropertyMultiple = 16
    DeviceCommunicationControl = 17
    ConfirmedPrivateTransfer = 18
    ConfirmedTextMessage = 19
    ReinitializeDevice = 20
    VtOpen = 21
    VtClose = 22
    VtData = 23
    Authenticate = 24
    RequestKey = 25
    IAm = 26
    IHave = 27
    UnconfirmedCovNotification = 28
    UnconfirmedEventNotification = 29
    UnconfirmedPrivateTransfer = 30
    UnconfirmedTextMessage = 31
    ''' <summary>
    ''' TimeSynchronization (32) and UtcTimeSynchronization (36) are separate bits.
    ''' </summary>
    TimeSynchronization = 32
    WhoHas = 33
    WhoIs = 34
    ReadRange = 35
    UtcTimeSynchronization = 36
    LifeSafetyOperation = 37
    SubscribeCovProperty = 38
    GetEventInformation = 39
    ''' <summary>
    ''' Positions run from 0 to 40 without a gap, so a bit string holding every service needs 41
    ''' bits.
    ''' </summary>
    WriteGroup = 40
End Enum
