' Sends a file's name and bytes to the WriteFile service, with Create defaulting to True.
Namespace BcpProtocol.v3.Database

<DatabaseService(DatabaseServiceType.WriteFile)> _
Public Class WriteFileRequest
    Inherits DatabaseRequest

    <BcpMember(0)> Public FileName As String
    <BcpMember(1)> Public Data() As Byte
    <BcpMember(2)> Public Create As Boolean = True

End Class
End Namespace
