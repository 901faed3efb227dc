Imports System.IO
Imports Braretix.Gpl.Model

''' <summary>A project saved by ProjectStreamManager and opened again.</summary>
Public Class ProjectStreamTests

    <Fact>
    Public Sub SavedProjectOpensWithItsDocument()
        Dim project As New Project()
        project.Name = "Plant room"
        project.Documents.Add(New DrawingDocument("Boiler"))

        Using stream As New MemoryStream()
            ProjectStreamManager.Instance.SaveProject(stream, project, Compatibility.SerializationFormat.XmlZip, False)
            stream.Position = 0
            Dim opened As Project = ProjectStreamManager.Instance.OpenProject(stream)

            Assert.Equal("Plant room", opened.Name)
            Assert.Equal(1, opened.Documents.Count)
            Assert.Equal("Boiler", opened.Documents(0).Name)
            Assert.IsType(Of DrawingDocument)(opened.Documents(0))
        End Using
    End Sub

End Class
