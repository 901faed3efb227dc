' Gives each listened-for message kind a fixed number: 26, 27 or 30.
Namespace BcpProtocol.Database
Public Enum DatabaseListenType
    IAm = 26
    IHave = 27
    PrivateTransfer = 30
End Enum
End Namespace
