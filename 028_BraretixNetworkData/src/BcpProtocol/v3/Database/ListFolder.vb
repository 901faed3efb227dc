' Asks the ListFiles service for a directory's contents, with a recursion flag and a filter
' string. The reply returns folder names and file names as separate string arrays.
Namespace BcpProtocol.v3.Database

<SuccessObjectType(GetType(ListFilesAndFoldersSuccessResponse))> _
<DatabaseService(DatabaseServiceType.ListFiles)> _
Public Class ListFilesAndFoldersRequest
    Inherits DatabaseRequest

    <BcpMember(0)> Public DirectoryPath As String
    <BcpMember(1)> Public Recursive As Boolean
    <BcpMember(2)> Public Filter As String
End Class

Public Class ListFilesAndFoldersSuccessResponse
    <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
    <BcpMember(1)> Public Folders() As String
    <BcpMember(2)> Public Files() As String
End Class

End Namespace
