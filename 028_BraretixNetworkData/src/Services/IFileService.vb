' Path-based file access: write a whole file or write from a start position, read, list a folder
' as one String, and delete a single file or a batch.
Namespace Services
    Public Interface IFileService
        Inherits IService

        Sub WriteFile(ByVal path As String, ByVal data As Byte())
        Sub WriteFile(ByVal path As String, ByVal data As Byte(), ByVal startPosition As Integer)

        Function ReadFile(ByVal path As String) As Byte()

        Function ListFolder(ByVal path As String) As String

        Sub DeleteFile(ByVal path As String)

        Sub DeleteFiles(ByVal paths As IEnumerable(Of String))
    End Interface
End Namespace
