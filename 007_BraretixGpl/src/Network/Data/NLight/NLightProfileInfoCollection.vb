' Turns the device's profiles XML into a list of profile descriptions: ReadFromDevice fetches the
' file and decodes it as UTF-8, ReadFromXml parses the text, and ReadFromXmlDocument adds one
' entry per Profile element.
Imports Braretix.Network.Data.Services
Imports System.Xml

Namespace Network.Data.NLight
Public Class NLightProfileInfoCollection
    Inherits List(Of NLightProfileInfo)

    ''' <summary>
    ''' Reads the profiles the device lists in nLight/profiles.xml, beside its nLight/devices.xml.
    ''' </summary>
    Public Sub ReadFromDevice(ByVal device As Braretix.Network.Data.IDevice)
        Dim fileService As IFileService = device.GetService(Of IFileService)()
        Dim xmlString As String = System.Text.Encoding.UTF8.GetString(fileService.ReadFile("nLight/profiles.xml"))

        Me.ReadFromXml(xmlString)
    End Sub

    Public Sub ReadFromXml(ByVal xml As String)
        Dim doc As New XmlDocument()
        doc.LoadXml(xml)
        Me.ReadFromXmlDocument(doc)
    End Sub

    Public Sub ReadFromXmlDocument(ByVal doc As XmlDocument)
        ' Entries are appended without clearing the list, so reading twice keeps both sets, and a
        ' document whose root is not Profiles adds nothing.
        For Each node As XmlElement In doc.SelectNodes("Profiles/Profile")
            Dim profile As New NLightProfileInfo()
            profile.ReadFromXmlNode(node)
            Me.Add(profile)
        Next
    End Sub
End Class
End Namespace
