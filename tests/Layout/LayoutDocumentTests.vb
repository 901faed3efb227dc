Imports System.IO
Imports Braretix.Gpl.Layout.Default.Documents
Imports Braretix.Gpl.Model

''' <summary>A configuration-assistant sheet (004) kept in a project that is saved and opened again.</summary>
Public Class LayoutDocumentTests

    <Fact>
    Public Sub SavedProjectOpensWithItsLayoutDocument()
        Dim project As New Project()
        project.Documents.Add(New DefaultLayoutDocument("New Configuration Assistant Sheet"))

        Using stream As New MemoryStream()
            ProjectStreamManager.Instance.SaveProject(stream, project, Compatibility.SerializationFormat.XmlZip, False)
            stream.Position = 0
            Dim opened As Project = ProjectStreamManager.Instance.OpenProject(stream)

            Dim sheet = Assert.IsType(Of DefaultLayoutDocument)(Assert.Single(opened.Documents))
            Assert.Equal("New Configuration Assistant Sheet", sheet.Name)
            Assert.NotNull(sheet.LayoutTree.ExplorerBar)
        End Using
    End Sub

End Class
