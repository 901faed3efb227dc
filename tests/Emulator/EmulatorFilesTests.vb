Imports Braretix.Emulator.Device.Model.FileSystem

''' <summary>The device emulator's files listing (015's tree, as its REST route builds it from the path and depth asked for).</summary>
Public Class EmulatorFilesTests

    <Fact>
    Public Sub AListingToDepthTwoLinksTheNestedFilesUnderTheFilesRoute()
        Using folder As New TempFolder()
            Directory.CreateDirectory(Path.Combine(folder.Path, "docs", "sub"))
            File.WriteAllText(Path.Combine(folder.Path, "docs", "sub", "a.txt"), "a")
            Dim docs = DirectCast(FileSystemObject.Create(Path.Combine(folder.Path, "docs"), "docs", 2), FolderObject)
            Assert.Equal("api/rest/v1/files/docs/sub/a.txt", docs.Folders.Items.Single().Files.Items.Single().Href)
        End Using
    End Sub

End Class
