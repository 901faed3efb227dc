' Loads and saves a list of channel mapping entries as XML, either through a device's file service
' or from text, documents and nodes. A read passes UTF-8 bytes to an XmlDocument, finds the
' ChannelMappings root, and lets each ChannelMapping child fill its own entry. A write builds the
' same shape and stores it as UTF-8 bytes. Reading appends to whatever the list already holds, so
' reading twice without clearing gives duplicates.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Xml
Imports System
Imports System.IO
Imports System.Xml

Namespace Network.Data.NLight
Public Class NLightChannelGlobalMappingInfoCollection
    Inherits PowerList(Of NLightChannelGlobalMappingInfo)

    Private Const XmlRootName As String = "ChannelMappings"
    Private Const XmlElementName As String = "ChannelMapping"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A missing file leaves the list untouched and returns quietly. Any other file service error
    ''' reaches the caller, and so does XML that LoadXml rejects, including an empty file.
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
        ' The path is relative to the document, so it matches only a root element named
        ' ChannelMappings; any other root adds nothing.
        Dim node As XmlNode = doc.SelectSingleNode(XmlRootName)
        If node IsNot Nothing Then
            Me.ReadFromXmlNode(node)
        End If
    End Sub

    Public Sub ReadFromXmlNode(ByVal node As XmlNode)
        ' Only direct ChannelMapping children are read. An entry is added only after it parses, so
        ' one that throws is dropped whole and the rest still load.
        For Each childElement As XmlElement In node.SelectNodes(XmlElementName)
            Try
                Dim mapping As New NLightChannelGlobalMappingInfo()
                mapping.ReadFromXmlNode(childElement)
                Me.Add(mapping)
            Catch ex As Exception
                ' Don't read malformed mapping
            End Try
        Next
    End Sub
#Region "operations"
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
        ' Produces a ChannelMappings root with one ChannelMapping per entry in list order, which
        ' is the shape ReadFromXmlDocument accepts.
        Dim rootNode As XmlNode = XmlTools.AppendElement(result, XmlRootName)
        Me.WriteToXmlNode(rootNode)
        Return result
    End Function

    Public Sub WriteToXmlNode(ByVal node As XmlNode)
        For Each mapping As NLightChannelGlobalMappingInfo In Me
            Dim mappingNode As XmlNode = XmlTools.AppendElement(node, XmlElementName)
            mapping.WriteToXmlNode(mappingNode)
        Next
    End Sub
#End Region
End Class
End Namespace
