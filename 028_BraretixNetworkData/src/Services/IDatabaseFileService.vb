' File storage scoped to a network object: write, read, existence check, delete and listing. Each
' file call takes the INetworkObject, and all except ListFiles also take a file name.
' GetInvalidFilenameChars returns the characters a file name cannot contain.
Imports RALNEZO.Core

Namespace Services
    Public Interface IDatabaseFileService
        Inherits IService

        Sub WriteFile(ByVal obj As INetworkObject, ByVal filename As String, ByVal data As Byte())

        Function ReadFile(ByVal obj As INetworkObject, ByVal filename As String) As Byte()

        Function FileExists(ByVal obj As INetworkObject, ByVal filename As String) As Boolean

        Sub DeleteFile(ByVal obj As INetworkObject, ByVal filename As String)

        Function ListFiles(ByVal obj As INetworkObject) As IEnumerable(Of String)

        Function GetInvalidFilenameChars() As Char()
    End Interface
End Namespace
