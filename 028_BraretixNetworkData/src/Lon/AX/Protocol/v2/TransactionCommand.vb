Namespace Lon.AX.Protocol.v2

    ''' <summary>
    ''' Commands of the AX (BCoS) protocol v2. Each carries the data type of its payload and whether
    ''' a device handle may stand in for the device path (see TransactionAttribute).
    ''' </summary>
    Public Enum TransactionCommand
        <Transaction(TransactionDataType.String)> Authenticate = 1
        <Transaction(TransactionDataType.String)> AuthenticateDigest = 2
        <Transaction(TransactionDataType.String)> GetAuthenticationChallenge = 3
        <Transaction(TransactionDataType.String)> SetPluginContext = 4
        <Transaction(TransactionDataType.String)> SetVersionBcpSession = 5
        <Transaction(TransactionDataType.String)> GetNetworkTree = 6
        <Transaction(TransactionDataType.String)> GetDevices = 7
        <Transaction(TransactionDataType.String, True)> GetDevice = 8
        <Transaction(TransactionDataType.String)> GetFolders = 9
        <Transaction(TransactionDataType.String, True)> GetDeviceState = 10
        <Transaction(TransactionDataType.String, True)> GetLmo = 11
        <Transaction(TransactionDataType.String, True)> GetValueRaw = 12
        <Transaction(TransactionDataType.String, True)> ForceGetValueRaw = 13
        <Transaction(TransactionDataType.Raw, True)> SetRawValue = 14
        <Transaction(TransactionDataType.Short, True)> GetRefreshCPs = 15
        <Transaction(TransactionDataType.String, True)> ChangeNvType = 16
        <Transaction(TransactionDataType.String, True)> GetNvProperty = 17
        <Transaction(TransactionDataType.String, True)> GetNvHubs = 18
        <Transaction(TransactionDataType.String, True)> GetNvTargets = 19
        <Transaction(TransactionDataType.Raw)> CreateBinding = 20
        <Transaction(TransactionDataType.Raw)> RemoveBinding = 21
        <Transaction(TransactionDataType.Raw, True)> SendExplicitMessage = 22
        <Transaction(TransactionDataType.String, True)> ChangeSlotDisplayName = 23
        <Transaction(TransactionDataType.String, True)> ReadExtension = 24
        <Transaction(TransactionDataType.Raw, True)> WriteExtension = 25
        <Transaction(TransactionDataType.String, True)> RemoveExtension = 26
        <Transaction(TransactionDataType.String, True)> GetExtensionKeys = 27
        <Transaction(TransactionDataType.Raw, True)> FtpRead = 28
        <Transaction(TransactionDataType.Raw, True)> FtpWrite = 29
        <Transaction(TransactionDataType.Short)> GetJobState = 30
        <Transaction(TransactionDataType.String, True)> RegisterLonListener = 31
        <Transaction(TransactionDataType.String, True)> UnregisterLonListener = 32
        <Transaction(TransactionDataType.String, True)> LinkToLocalLonDevice = 33
        <Transaction(TransactionDataType.String, True)> GetStoredMessages = 34
    End Enum

    ''' <summary>
    ''' Data type of a transaction payload or of a decoded message member.
    ''' </summary>
    Public Enum TransactionDataType
        Unknown = 0
        [Short] = 1
        [Integer] = 2
        [String] = 3
        Raw = 4
    End Enum

    ''' <summary>
    ''' State of a server job, as returned by GetJobState.
    ''' </summary>
    Public Enum AxJobState
        Success = 0
        Failed = 1
        Canceled = 2
        Timeout = 3
        NotFound = 4
    End Enum

    ''' <summary>
    ''' Size of the transaction header the server speaks.
    ''' </summary>
    Public Enum ProtocolHeaderVersion
        Version12Bytes
        Version24Bytes
    End Enum

End Namespace
