' Reads a named file through the ReadFile service; the reply carries the response code and the
' file's bytes.
Namespace BcpProtocol.v3.Database

<SuccessObjectType(GetType(ReadFileSuccessResponse))> _
<DatabaseService(DatabaseServiceType.ReadFile)> _
Public Class ReadFileRequest
   Inherits DatabaseRequest

    <BcpMember(0)> Public FileName As String
End Class

Public Class ReadFileSuccessResponse
    <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
    <BcpMember(1)> Public Data() As Byte
End Class

End Namespace
