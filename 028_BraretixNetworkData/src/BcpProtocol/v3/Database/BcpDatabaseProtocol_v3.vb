Namespace BcpProtocol.v3.Database

#Region "Enumerations"

  ''' <summary> Doit rester en phase de synchronisation avec le ENUM DEV_S_STATE de Diban. </summary>
  Public Enum DatabaseDeviceState
    Online
    Offline
  End Enum

  ''' <summary> Doit rester en phase de synchronisation avec le ENUM DB_S_REPLY_CODE de Diban. </summary>
  Public Enum DatabaseResponseCode
    Success
    InternalErrorOccured
    InvalidDeviceHandle
    InvalidNetworkHandle
    IncompatibleVersion
    InvalidRequestArgument
    FileError
    NetworkServiceTunnelError
    RessourceNotAvailable
    UnsupportedNetworkType
    InvalidVersion
    DeviceNotInitialized
    FieldBusServiceError
    DatabaseServiceError
    ObjectReferenceError
    ServiceNotImplemented
    InvalidSessionCode
    PropertyNotFound
    TransactionProcessingError
    DeviceServiceNotSupported
    DatabaseDirectoryDoesNotExist
    TimeOut
    ''' <summary>
    ''' TimeOut above is 21 by position; 22 and 24 are skipped. Adding a member before TimeOut
    ''' shifts the implicit codes.
    ''' </summary>
    ResourceBusy = 23
    MaximumNumberOfConnectionExceeded = 25
  End Enum

  ''' <summary> Doit rester en phase de synchronisation avec le ENUM DB_S_JOB_STATE de Diban. </summary>
  Public Enum DatabaseJobState
    ''' <summary>
    ''' TimeOut is -1, below the 0 to 5 range of the other states.
    ''' </summary>
    TimeOut = -1
    NotFound = 0
    Running = 1
    Canceling = 2
    Canceled = 3
    Success = 4
    Failed = 5
  End Enum

#End Region

End Namespace
