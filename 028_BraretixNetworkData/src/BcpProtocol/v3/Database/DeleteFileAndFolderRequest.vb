' Request naming a file or folder to delete through the DeleteFileFolder service, with a Recursive
' flag sent as member 1.
Namespace BcpProtocol.v3.Database

<DatabaseService(DatabaseServiceType.DeleteFileFolder)> _
Public Class DeleteFileAndFolderRequest
    Inherits DatabaseRequest

    <BcpMember(0)> Public FileName As String
    <BcpMember(1)> Public Recursive As Boolean

End Class
End Namespace
