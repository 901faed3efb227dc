Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services
Imports Braretix.Shared.Xml

Namespace Configuration.IP
    ''' <summary>
    ''' The class used to write IP controller specific data stores.
    ''' </summary>
    Public Class IPControllerSpecificDataStoreWriter
        Public ReadOnly Property DataStore As IPControllerSpecificDataStore

        ''' <summary>
        ''' Creates a new instance of <see cref="IPControllerSpecificDataStoreWriter"/>.
        ''' </summary>
        ''' <param name="dataStore">The source <see cref="IPControllerSpecificDataStore"/> object.</param>
        Public Sub New(dataStore As IPControllerSpecificDataStore)
            Me.DataStore = dataStore
        End Sub

        ''' <summary>
        ''' Writes the data store to the ace file of the specified platform device.
        ''' </summary>
        ''' <param name="platform">The IP platform.</param>
        Public Sub WriteToDevice(platform As IPPlatform)
            ' Support is not checked here; an empty filename is passed straight on to the device.
            Dim datastoreFilename = IPControllerSpecificDataStoreReadWriteHelper.GetDataStoreFilename(platform)

            WriteToDevice(platform.Device, datastoreFilename)
        End Sub

        ''' <summary>
        ''' Writes the data store to a file of the specified device.
        ''' </summary>
        ''' <param name="device">The device on which the file will be written.</param>
        ''' <param name="filename">The name of the file on the device on which the data store will be written.</param>
        Public Sub WriteToDevice(device As IDevice, filename As String)
            Dim fileService = device.GetService(Of IFileService)()

            ' Written as UTF-8 without a byte order mark, matching the UTF8.GetString decoding in
            ' the reader.
            Dim bytes = System.Text.Encoding.UTF8.GetBytes(ToXml())
            fileService.WriteFile(filename, bytes)
        End Sub

        Public Function ToXml() As String
            ' A fresh document is used so the store becomes its single root element.
            Dim doc = New Xml.XmlDocument()

            ToXmlDocument(doc)

            Return XmlTools.WriteIndentedXml(doc)
        End Function

        Public Sub ToXmlDocument(doc As Xml.XmlDocument)
            ' The document must not already hold a root element, since an XML document can have
            ' only one.
            Dim node = XmlTools.AppendElement(doc, IPControllerSpecificDataStoreReadWriteHelper.RootElementName)

            XmlTools.SetAttributeValue(IPControllerSpecificDataStoreReadWriteHelper.ProjectIdentifierAttributeName, node, Me.DataStore.ProjectIdentifier)

            WriteToXmlNode(node)
        End Sub

        Public Sub WriteToXmlNode(node As Xml.XmlNode)
            WriteEntriesToXmlNode(node)
        End Sub


        Private Sub WriteEntriesToXmlNode(node As Xml.XmlNode)
            ' The Resources element is written even with no entries, so an empty store writes an
            ' empty Resources element.
            Dim entriesNode = XmlTools.AppendElement(node, IPControllerSpecificDataStoreReadWriteHelper.EntriesElementName)

            WriteResourceEntriesToXmlNode(entriesNode)
        End Sub

        Private Sub WriteResourceEntriesToXmlNode(node As Xml.XmlNode)
            ' Entries are written in list order with no check for duplicates.
            For Each entry In Me.DataStore.ResourcesGroup.Entries
                Dim entryNode = XmlTools.AppendElement(node, IPControllerSpecificDataStoreReadWriteHelper.ResourceEntryElementName)

                WriteResourceEntryToXmlNode(entry, entryNode)
            Next
        End Sub

        Private Sub WriteResourceEntryToXmlNode(entry As IPControllerSpecificDataStoreResourceEntry, node As Xml.XmlNode)
            XmlTools.SetAttributeValue("resourceType", node, entry.ResourceType)
            ' The number is not validated here; the reader rejects values of zero or less and
            ' drops such an entry.
            XmlTools.SetAttributeValue("resourceNumber", node, entry.ResourceNumber)

            'Write properties anyway
            For Each prop In entry.Properties
                Dim propNode = XmlTools.AppendElement(node, IPControllerSpecificDataStoreReadWriteHelper.PropertyElementName)
                WriteResourcePropertyToXmlNode(prop, propNode)
            Next
        End Sub

        Private Sub WriteResourcePropertyToXmlNode(entryProperty As IPControllerSpecificDataStoreResourceProperty, node As Xml.XmlNode)
            XmlTools.SetAttributeValue("path", node, entryProperty.Path)
            XmlTools.SetAttributeValue("value", node, entryProperty.Value)
            ' The flag is written for every property; the reader treats a missing flag as False.
            XmlTools.SetAttributeValue(IPControllerSpecificDataStoreReadWriteHelper.ControllerSpecificAttributeName, node, entryProperty.IsSpecific)
        End Sub

    End Class

End Namespace
