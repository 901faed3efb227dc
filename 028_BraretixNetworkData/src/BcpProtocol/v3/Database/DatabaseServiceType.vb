Namespace BcpProtocol.v3.Database

  ''' <summary> Services of the database service class; values by position, as the server's. </summary>
  Public Enum DatabaseServiceType
    SetSessionSettings
    GetServerInfo
    GetUserInfo
    GetChallenge
    GetChallengeWithSalt
    Authentify
    AuthenticateDigest
    OpenTunnel
    GetNetworkTree
    GetNodeInfo
    GetDeviceState
    GetFieldBusAddress
    GetObjectValue
    SetObjectValue
    ReadProperty
    RenameSlot
    Search
    GetJobState
    RegisterListener
    UnregisterListener
    ListFiles
    ReadFile
    WriteFile
    DeleteFileFolder
  End Enum

  ''' <summary> How far GetNetworkTree walks from its start point. </summary>
  Public Enum DatabaseTreeBuildMode
    Recursive
    AllLonDevices
  End Enum

End Namespace
