' Keeps a list of device mapping entries and moves it to and from XML, through a device's file
' service or directly from text, documents and nodes. Reading converts UTF-8 bytes into an
' XmlDocument, finds the DeviceMappings root, and lets each DeviceMapping child fill its own
' entry. Writing builds the same shape. Entries are appended rather than replaced, so items
' already in the list stay.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Xml
Imports System
Imports System.IO
Imports System.Xml

Namespace Network.Data.NLight
Public Class NLightDeviceGlobalMappingInfoCollection
    Inherits PowerList(Of NLightDeviceGlobalMappingInfo)

    Private Const XmlRootName As String = "DeviceMappings"
    Private Const XmlElementName As String = "DeviceMapping"

    Public Sub New()
    End Sub
    ''' <summary>
    ''' When the file does not exist, the method returns with the list unchanged. Other file errors,
    ''' and XML that LoadXml rejects (including an empty file), go to the caller.
    ''' </summary>
    Public Sub ReadFromDevice(ByVal device As Braretix.Network.Data.IDevice, ByVal filename As String)
        Dim fileService As IFileService = device.GetService(Of IFileService)()
        Dim xmlString As String = String.Empty
        Try
            xmlString = System.Text.Encoding.UTF8.GetString(fileService.ReadFile(filename))
        Catch ex As FileNotFoundException
            Exit Sub
        End Try
        Me.ReadFromXml(xmlString)
    End Sub

    Public Sub ReadFromXml(ByVal xml As String)
        Dim doc As New XmlDocument()
        doc.LoadXml(xml)
        Me.ReadFromXmlDocument(doc)
    End Sub

    Public Sub ReadFromXmlDocument(ByVal doc As XmlDocument)
        ' Matches only when the document's root element is DeviceMappings; otherwise nothing is
        ' read.
        Dim node As XmlNode = doc.SelectSingleNode(XmlRootName)
        If node IsNot Nothing Then
            Me.ReadFromXmlNode(node)
        End If
    End Sub

    Public Sub ReadFromXmlNode(ByVal node As XmlNode)
        ' Each entry is added only after it parses without error, so a bad DeviceMapping is
        ' skipped whole and later ones still load.
        For Each childElement As XmlElement In node.SelectNodes(XmlElementName)
            Try
                Dim mapping As New NLightDeviceGlobalMappingInfo()
                mapping.ReadFromXmlNode(childElement)
                Me.Add(mapping)
            Catch ex As Exception
                ' Don't read malformed mapping
            End Try
        Next
    End Sub
#Region "operations"
    ''' <summary>
    ''' Sends the full list, one DeviceMapping per entry in list order, as UTF-8 bytes through the
    ''' device's file service.
    ''' </summary>
    Public Sub WriteToDevice(ByVal device As Braretix.Network.Data.IDevice, ByVal filename As String)
        Dim xmlString As String = Me.WriteToXml()
        Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(xmlString)

        Dim fileService As IFileService = device.GetService(Of IFileService)()
        fileService.WriteFile(filename, bytes)
    End Sub

    Public Function WriteToXml() As String
        Dim doc As XmlDocument = Me.WriteToXmlDocument()
        Return XmlTools.WriteIndentedXml(doc)
    End Function

    Public Function WriteToXmlDocument() As XmlDocument
        Dim result As New XmlDocument()
        Dim rootNode As XmlNode = XmlTools.AppendElement(result, XmlRootName)
        Me.WriteToXmlNode(rootNode)
        Return result
    End Function

    Public Sub WriteToXmlNode(ByVal node As XmlNode)
        For Each mapping As NLightDeviceGlobalMappingInfo In Me
            Dim mappingNode As XmlNode = XmlTools.AppendElement(node, XmlElementName)
            mapping.WriteToXmlNode(mappingNode)
        Next
    End Sub
#End Region
End Class
End Namespace
