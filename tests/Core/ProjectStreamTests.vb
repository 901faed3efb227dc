' Saves projects to a MemoryStream as XmlZip and reads them back, once through OpenProject and
' once by unzipping the stream and parsing the project information entry directly.
Imports System.IO
Imports Braretix.Gpl.Model

''' <summary>A project saved by ProjectStreamManager and opened again, and the project information saved with it.</summary>
Public Class ProjectStreamTests

    <Fact>
    Public Sub SavedProjectOpensWithItsDocument()
        Dim project As New Project()
        project.Name = "Plant room"
        project.Documents.Add(New DrawingDocument("Boiler"))

        Using stream As New MemoryStream()
            ProjectStreamManager.Instance.SaveProject(stream, project, Compatibility.SerializationFormat.XmlZip, False)
            ' Rewinds to the start, since writing leaves the stream's position past the saved
            ' data.
            stream.Position = 0
            Dim opened As Project = ProjectStreamManager.Instance.OpenProject(stream)

            Assert.Equal("Plant room", opened.Name)
            Assert.Equal(1, opened.Documents.Count)
            Assert.Equal("Boiler", opened.Documents(0).Name)
            ' The type check shows that the document's concrete type survives, not only its name.
            Assert.IsType(Of DrawingDocument)(opened.Documents(0))
        End Using
    End Sub

    <Fact>
    Public Sub TheProjectInformationSavedWithAProjectKeepsItsIdentifier()
        Using project As New Project(), stream As New MemoryStream()
            project.SetDevicePlatform(New Platforms.IP.IPPlatform(New Network.Data.DynamicDevice(), Nothing))
            ProjectStreamManager.Instance.SaveProject(stream, project, Compatibility.SerializationFormat.XmlZip, False)
            stream.Position = 0
            ' The entry is matched by its name with a backslash path; Single fails the test if it
            ' is missing or appears twice.
            Dim entry = Braretix.Shared.Tools.ZipCompressionTools.DecompressStreams(stream).Cast(Of Braretix.Shared.Tools.ZipEntry)().Single(Function(e) e.Name = "Info\ProjectInfo.xml")
            Dim info As New Xml.XmlDocument()
            ' The entry is loaded into an XmlDocument so that its OuterXml text can be handed to
            ' ProjectProperties.FromXml.
            info.Load(entry.Stream)

            ' As the IP controller's conflict check reads the project found on the device.
            Assert.Equal(project.Identifier, ProjectProperties.FromXml(info.OuterXml).Identifier)
        End Using
    End Sub

End Class
