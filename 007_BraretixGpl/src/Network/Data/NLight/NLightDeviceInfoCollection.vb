' Reads the device list from the fixed nLight/devices.xml file on a device and builds one
' NLightDeviceInfo for each recognised element.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml

Namespace Network.Data.NLight
Public Class NLightDeviceInfoCollection
    Inherits List(Of NLightDeviceInfo)

    Public Sub ReadFromDevice(ByVal device As Braretix.Network.Data.IDevice)
        Dim fileService As IFileService = device.GetService(Of IFileService)()
        ' A missing file is not caught here, so the exception reaches the caller.
        Dim xmlString As String = System.Text.Encoding.UTF8.GetString(fileService.ReadFile("nLight/devices.xml"))

        Me.ReadFromXml(xmlString)
    End Sub

    Public Sub ReadFromXml(ByVal xml As String)
        Dim doc As New XmlDocument()
        doc.LoadXml(xml)
        Me.ReadFromXmlDocument(doc)
    End Sub

    Public Sub ReadFromXmlDocument(ByVal doc As XmlDocument)
        ' Only direct children of a Devices root are considered, and only those named exactly
        ' Gateway, Device or Device-offline (case-sensitive) become entries.
        For Each node As XmlElement In doc.SelectNodes("Devices/*")
            If New String() {"Gateway", "Device", "Device-offline"}.Contains(node.Name) Then
                Dim device As New NLightDeviceInfo()
                device.ReadFromXmlNode(node)
                Me.Add(device)
            End If
        Next
    End Sub
End Class
End Namespace
