''' <summary>
''' Error codes keyed by numeric value and listed alphabetically, so the numbers jump around; Other
''' is 0 and the highest standard value is 136. The range 0 to 136 has gaps at 1, 6, 12, 15, 28 and
''' 33. Converting one of those numbers to ErrorCode succeeds, since Visual Basic enums accept any
''' value of their underlying type, but the result matches no named member.
''' </summary>
Public Enum ErrorCode
    ''' <summary>
    ''' The Abort codes line up with AbortReason but use other numbers. AbortReason values 1 to 4
    ''' become 51 to 54 here (BufferOverflow 1 becomes 51), while AbortReason.Other (0) corresponds
    ''' to AbortOther (56). Casting one enum to the other by value therefore gives the wrong member.
    ''' </summary>
    AbortApduTooLong = 123
    AbortApplicationExceededReplyTime = 124
    AbortBufferOverflow = 51
    AbortInsufficientSecurity = 135
    AbortInvalidApduInThisState = 52
    AbortOther = 56
    AbortOutOfResources = 125
    AbortPreemptedByHigherPriorityTask = 53
    AbortProprietary = 55
    AbortSecurityError = 136
    AbortSegmentationNotSupported = 54
    AbortTsmTimeout = 126
    AbortWindowSizeOutOfRange = 127
    AccessDenied = 85
    AddressingError = 115
    BadDestinationAddress = 86
    BadDestinationDeviceId = 87
    BadSignature = 88
    BadSourceAddress = 89
    BadTimestamp = 90
    Busy = 82
    CannotUseKey = 91
    CannotVerifyMessageId = 92
    CharacterSetNotSupported = 41
    CommunicationDisabled = 83
    ConfigurationInProgress = 2
    CorrectKeyRevision = 93
    CovSubscriptionFailed = 43
    DatatypeNotSupported = 47
    DeleteFdtEntryFailed = 120
    DeviceBusy = 3
    DestinationDeviceIdRequired = 94
    DistributeBroadcastFailed = 121
    DuplicateMessage = 95
    DuplicateName = 48
    DuplicateObjectId = 49
    DynamicCreationNotSupported = 4
    EncryptionNotConfigured = 96
    EncryptionRequired = 97
    FileAccessDenied = 5
    FileFull = 128
    InconsistentConfiguration = 129
    InconsistentObjectType = 130
    InconsistentParameters = 7
    InconsistentSelectionCriterion = 8
    IncorrectKey = 98
    InternalError = 131
    InvalidArrayIndex = 42
    InvalidConfigurationData = 46
    InvalidDataType = 9
    InvalidEventState = 73
    InvalidFileAccessMethod = 10
    InvalidFileStartPosition = 11
    InvalidKeyData = 99
    InvalidParameterDataType = 13
    InvalidTag = 57
    InvalidTimeStamp = 14
    KeyUpdateInProgress = 100
    ListElementNotFound = 81
    LogBufferFull = 75
    LoggedValuePurged = 76
    MalformedMessage = 101
    MessageTooLong = 113
    MissingRequiredParameter = 16
    NetworkDown = 58
    NoAlarmConfigured = 74
    NoObjectsOfSpecifiedType = 17
    NoPropertySpecified = 77
    NoSpaceForObject = 18
    NoSpaceToAddListElement = 19
    NoSpaceToWriteProperty = 20
    NoVtSessionsAvailable = 21
    NotConfigured = 132
    NotConfiguredForTriggeredLogging = 78
    NotCovProperty = 44
    NotKeyServer = 102
    NotRouterToDnet = 110
    ObjectDeletionNotPermitted = 23
    ObjectIdentifierAlreadyExists = 24
    ''' <summary>
    ''' Other is 0, so it is the value an unassigned ErrorCode variable holds.
    ''' </summary>
    Other = 0
    OperationalProblem = 25
    OptionalFunctionalityNotSupported = 45
    OutOfMemory = 133
    ParameterOutOfRange = 80
    PasswordFailure = 26
    PropertyIsNotAList = 22
    PropertyIsNotAnArray = 50
    ReadAccessDenied = 27
    ReadBdtFailed = 117
    ReadFdtFailed = 119
    RegisterForeignDeviceFailed = 118
    ''' <summary>
    ''' The Reject codes form one block from 59 to 69, ending with RejectProprietary at 68 and
    ''' RejectOther at 69.
    ''' </summary>
    RejectBufferOverflow = 59
    RejectInconsistentParameters = 60
    RejectInvalidParameterDataType = 61
    RejectInvalidTag = 62
    RejectMissingRequiredParameter = 63
    RejectParameterOutOfRange = 64
    RejectTooManyArguments = 65
    RejectUndefinedEnumeration = 66
    RejectUnrecognizedService = 67
    RejectProprietary = 68
    RejectOther = 69
    RouterBusy = 111
    SecurityError = 114
    SecurityNotConfigured = 103
    ServiceRequestDenied = 29
    SourceSecurityRequired = 104
    ''' <summary>
    ''' Success shares this enum with the failure codes, so holding an ErrorCode value does not by
    ''' itself mean something failed.
    ''' </summary>
    Success = 84
    Timeout = 30
    TooManyKeys = 105
    UnknownAuthenticationType = 106
    UnknownDevice = 70
    UnknownFileSize = 122
    UnknownKey = 107
    UnknownKeyRevision = 108
    UnknownNetworkMessage = 112
    UnknownObject = 31
    UnknownProperty = 32
    UnknownSubscription = 79
    UnknownRoute = 71
    UnknownSourceMessage = 109
    UnknownVtClass = 34
    UnknownVtSession = 35
    UnsupportedObjectType = 36
    ValueNotInitialized = 72
    ValueOutOfRange = 37
    ValueTooLong = 134
    VtSessionAlreadyClosed = 38
    VtSessionTerminationFailure = 39
    WriteAccessDenied = 40
    WriteBdtFailed = 116
    ''' <summary>The first proprietary error code (BACnet leaves 256 and above to vendors).</summary>
    Custom1 = 256
End Enum
