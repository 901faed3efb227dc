' Loads an IPControllerSpecificDataStore from XML that is read from a device file or supplied as
' text or as a parsed document. ReadFromDevice resolves the filename through the read/write
' helper, fetches the bytes through the device's IFileService and decodes them as UTF-8. FromXml
' then parses the text, and FromXmlDocument checks the root element and takes the project
' identifier. ReadFromXmlNode clears the existing resource entries before refilling them from the
' "Resources" child, so each read replaces the entries rather than merging them. A missing root
' element throws, while malformed resource entries and properties are skipped one at a time.
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services
Imports Braretix.Shared.Xml
Imports System.Text

Namespace Configuration.IP
    ''' <summary>
    ''' The class used to read IP controller specific data stores.
    ''' </summary>
    Public Class IPControllerSpecificDataStoreReader

        ''' <summary>
        ''' The resulting data store.
        ''' </summary>
        Public ReadOnly Property DataStore As IPControllerSpecificDataStore

        ''' <summary>
        ''' Creates a new instance of <see cref="IPControllerSpecificDataStoreReader"/>.
        ''' </summary>
        ''' <param name="dataStore">The <see cref="IPControllerSpecificDataStore"/> object that will be updated
        ''' by the data store reader.</param>
        Public Sub New(dataStore As IPControllerSpecificDataStore)
            Me.DataStore = dataStore
        End Sub

        ''' <summary>
        ''' Read the data store from the specified platform device.
        ''' </summary>
        ''' <param name="platform">The IP platform.</param>
        Public Sub ReadFromDevice(platform As IPPlatform)
            ' The helper returns an empty string when the platform's device template has no
            ' component of type DeviceFileComponent under the data store name.
            Dim datastoreFilename = IPControllerSpecificDataStoreReadWriteHelper.GetDataStoreFilename(platform)

            ReadFromDevice(platform.Device, datastoreFilename)
        End Sub

        Public Sub ReadFromDevice(device As IDevice, filename As String)
            Dim fileService = device.GetService(Of IFileService)()
            Dim xml As String

            ' Any read failure empties the resource entries and returns without an exception, and
            ' ProjectIdentifier keeps whatever value it had before.
            Try
                xml = System.Text.Encoding.UTF8.GetString(fileService.ReadFile(filename))
            Catch ex As Exception
                'Could not read the file; most probably doesn't exist on the device.
                Me.DataStore.ResourcesGroup.Entries.Clear()
                Return
            End Try

            FromXml(xml)
        End Sub

        Public Sub FromXml(xml As String)
            Dim doc = New Xml.XmlDocument()

            ' LoadXml throws on text that is not well-formed; nothing here catches it, so a file
            ' that exists but is malformed reaches the caller.
            doc.LoadXml(xml)
            FromXmlDocument(doc)
        End Sub

        Public Sub FromXmlDocument(doc As Xml.XmlDocument)
            'Read the root node
            Dim rootNode = doc.SelectSingleNode(IPControllerSpecificDataStoreReadWriteHelper.RootElementName)
            ' The root is looked up by name from the document node, so the document element must
            ' carry exactly this name.
            If rootNode Is Nothing Then
                Throw New Xml.XmlException($"Expecting '{IPControllerSpecificDataStoreReadWriteHelper.RootElementName}' root element on ControllerSpecificDataStore document")
            End If

            Me.DataStore.ProjectIdentifier = XmlTools.GetAttributeValue(IPControllerSpecificDataStoreReadWriteHelper.ProjectIdentifierAttributeName, rootNode)

            ReadFromXmlNode(rootNode)
        End Sub

        Public Sub ReadFromXmlNode(node As Xml.XmlNode)
            'Clear all the groups before reading the data
            Me.DataStore.ResourcesGroup.Entries.Clear()

            ' A document without a "Resources" child ends up with an empty group and raises no
            ' error.
            ReadEntriesFromXmlNode(node)
        End Sub

        Private Sub ReadEntriesFromXmlNode(node As Xml.XmlNode)
            Dim entriesNode = node.SelectSingleNode(IPControllerSpecificDataStoreReadWriteHelper.EntriesElementName)

            If entriesNode IsNot Nothing Then
                ReadResourceEntriesFromXmlNode(entriesNode)
            End If
        End Sub

        Private Sub ReadResourceEntriesFromXmlNode(node As Xml.XmlNode)
            For Each resourceEntryNode As Xml.XmlElement In node.SelectNodes(IPControllerSpecificDataStoreReadWriteHelper.ResourceEntryElementName)
                ' An entry that throws, such as one missing its type or having a non-positive
                ' number, is dropped and the loop moves on to the next element.
                Try
                    Me.DataStore.ResourcesGroup.Entries.Add(ReadResourceEntryFromXmlNode(resourceEntryNode))
                Catch ex As Exception
                End Try
            Next
        End Sub

        Private Function ReadResourceEntryFromXmlNode(node As Xml.XmlNode) As IPControllerSpecificDataStoreResourceEntry
            Dim entry = New IPControllerSpecificDataStoreResourceEntry()

            'Resource type
            entry.ResourceType = XmlTools.GetAttributeValue("resourceType", node, String.Empty)

            If String.IsNullOrEmpty(entry.ResourceType) Then
                Throw New Xml.XmlException("Expected 'resourceType' attribute on ControllerSpecificDataStore entry")
            End If


            ' A missing attribute yields the default 0, so only values of 1 or higher pass; both
            ' an absent attribute and resourceNumber="0" throw.
            entry.ResourceNumber = XmlTools.GetAttributeValue("resourceNumber", node, 0)
            If entry.ResourceNumber <= 0 Then
                Throw New Xml.XmlException("Expected 'resourceNumber' attribute on ControllerSpecificDataStore entry")
            End If

            'Properties
            For Each propertyNode As Xml.XmlElement In node.SelectNodes(IPControllerSpecificDataStoreReadWriteHelper.PropertyElementName)
                ' A property that fails to read is left out, and the rest of the entry is still
                ' kept.
                Try
                    entry.Properties.Add(ReadResourceEntryPropertyFromXmlNode(propertyNode))
                Catch ex As Exception
                End Try
            Next

            Return entry
        End Function

        Private Function ReadResourceEntryPropertyFromXmlNode(node As Xml.XmlNode) As IPControllerSpecificDataStoreResourceProperty
            ' A missing path or value becomes an empty string, and a missing specific flag reads
            ' as False.
            Return New IPControllerSpecificDataStoreResourceProperty() With {
                .Path = XmlTools.GetAttributeValue("path", node, String.Empty),
                .Value = XmlTools.GetAttributeValue("value", node, String.Empty),
                .IsSpecific = XmlTools.GetAttributeValue(IPControllerSpecificDataStoreReadWriteHelper.ControllerSpecificAttributeName, node, False)
            }
        End Function

    End Class

End Namespace
