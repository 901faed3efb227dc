Imports Braretix.Gpl.Model.CodeLibrary

''' <summary>The code library (032): a project link copied into the folder that already holds its file, a folder and links moved to the root.</summary>
Public Class CodeLibraryCopyTests

    <Fact>
    Public Sub AProjectLinkCopiedIntoItsOwnFolderLeavesTheFolderAsItWas()
        Using library As New TempFolder()
            Dim folder As New CodeLibraryFolder(library.Path)
            Dim link As New CodeLibraryProjectLink("Demo.gpi")
            folder.Nodes.Add(link)
            File.WriteAllText(link.Path, "project")

            Assert.Throws(Of IOException)(Function() link.CopyTo(folder))
            ' No second node stands for the same file: removing one would delete the original.
            Assert.Same(link, Assert.Single(folder.Nodes))
        End Using
    End Sub

    <Fact>
    Public Sub AFolderMovedToTheLibraryRootLandsThereOnDiskAndInTheTree()
        Using root As New TempFolder()
            Directory.CreateDirectory(Path.Combine(root.Path, "Pumps", "Valves"))
            Dim library As New CodeLibrary(root.Path)
            Dim valves = library.Nodes("Pumps").Nodes("Valves")

            valves.MoveTo(Nothing)

            Assert.Same(library, valves.Parent)
            Assert.True(Directory.Exists(Path.Combine(root.Path, "Valves")))
            ' Links moved to the root take their files there too
            For Each link As CodeLibraryNode In {New CodeLibraryProjectLink("Demo.gpi"), New CodeLibrarySnippetLink("Demo.spt")}
                library.Nodes("Pumps").Nodes.Add(link)
                File.WriteAllText(link.Path, "")
                link.MoveTo(Nothing)
                Assert.True(File.Exists(Path.Combine(root.Path, Path.GetFileName(link.Path))))
            Next
        End Using
    End Sub

End Class
