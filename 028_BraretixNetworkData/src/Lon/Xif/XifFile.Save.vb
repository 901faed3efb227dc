' Writes the parsed interface as an XML device template. The document has a fixed header, a
' NetworkInfo root with placeholder network fields, and one Device element holding LonMark
' objects, network variables and device-scope properties. Each item writer nests the properties
' from that item's own ConfigurationProperties list, so only device-level properties sit directly
' under Device. Every list starts with a Count element, and AddNewElement turns every value into
' element text.
Imports System.IO
Imports System.Xml
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared
Imports Braretix.Network.Data.Lon

Namespace Lon.Xif
    Partial Public Class XifFile

        ''' <summary>
        ''' The Object value is converted by implicit string conversion, so booleans become "True"
        ''' or "False" and numbers become plain decimal text.
        ''' </summary>
        Private Sub AddNewElement(node As XmlElement, name As String, value As Object, doc As XmlDocument)
            Dim el As XmlElement = doc.CreateElement(name)
            el.InnerText = value
            node.AppendChild(el)
        End Sub

        ''' <summary>
        ''' The document is built fully in memory and saved in one call, so a failure while building
        ''' writes nothing. The function returns True whenever saving doesn't throw.
        ''' </summary>
        Private Function SaveToXml(filePath As String) As Boolean
            Dim doc As New XmlDocument()
            AddHeader(doc)
            Dim networkRoot As XmlElement = doc.CreateElement("NetworkInfo")
            AddInfoAboutNetwork(networkRoot, doc)
            Dim device As XmlElement = doc.CreateElement("Device")
            AddInfoAboutDevice(device, doc)
            ' An empty list still produces its container with Count 0; only a Nothing list is
            ' skipped.
            If Not Me.LonMarkObjects Is Nothing Then _
                AddInfoLonMarkObjects(Me.LonMarkObjects, device, doc)
            If Not Me.NetworkVariables Is Nothing Then _
                AddInfoNetworkVariables(Me.NetworkVariables, device, doc)
            If Not Me.DeviceConfigurationProperties Is Nothing Then AddInfoConfigurationProperties(Me.DeviceConfigurationProperties, device, doc)
            networkRoot.AppendChild(device)
            doc.AppendChild(networkRoot)
            doc.Save(filePath)
            Return True
        End Function

        Private Sub AddHeader(doc As XmlDocument)
            doc.AppendChild(doc.CreateProcessingInstruction("xml", "version='1.0'"))
            doc.AppendChild(doc.CreateProcessingInstruction("xml-stylesheet", "type='text/xml' href='DeviceConfig.xsl'"))
            ' The comment holds the current local time, so two saves of the same data differ in
            ' this line.
            doc.AppendChild(doc.CreateComment(String.Format("AppDevice template xml file created using XML DOM object at {0}.", DateTime.Now.ToString())))
        End Sub

        ''' <summary>
        ''' Apart from the Version attribute, every network field is a constant placeholder.
        ''' </summary>
        Private Sub AddInfoAboutNetwork(root As XmlElement, doc As XmlDocument)
            root.SetAttribute("Version", "1.1")
            AddNewElement(root, "IsTurboEdition", False, doc)
            AddNewElement(root, "DatabasePath", "", doc)
            AddNewElement(root, "Description", "", doc)
            AddNewElement(root, "RemoteNetworkName", "", doc)
            AddNewElement(root, "OriginalName", "NA", doc)
            AddNewElement(root, "Handle", 0, doc)
            AddNewElement(root, "DomainId", "01", doc)
            AddNewElement(root, "SystemDescription", "", doc)
            AddNewElement(root, "ConnectDescTemplates", "", doc)
        End Sub

        ''' <summary>
        ''' Only Name and ProgramId come from the parsed file; the other device fields are fixed
        ''' values.
        ''' </summary>
        Private Sub AddInfoAboutDevice(device As XmlElement, doc As XmlDocument)
            AddNewElement(device, "Name", Me.Name, doc)
            AddNewElement(device, "AppImagePath", "", doc)
            AddNewElement(device, "AuthenticationEnabled", 0, doc)
            AddNewElement(device, "Description", "", doc)
            AddNewElement(device, "Location", "", doc)
            AddNewElement(device, "NeuronId", "000000000000", doc)
            AddNewElement(device, "Priority", 0, doc)
            AddNewElement(device, "PingClass", 0, doc)
            AddNewElement(device, "ProgramId", Me.ProgramId.ToString(), doc)
            AddNewElement(device, "Handle", 0, doc)
            AddNewElement(device, "IsHostBased", False, doc)
            AddNewElement(device, "Path", "", doc)
            AddNewElement(device, "InterfaceName", "", doc)
            AddNewElement(device, "ConfigPropertiesAvailable", 1, doc)
        End Sub

        ''' <summary>
        ''' Name is written both as Name and as FormatName, and TypeScope is written as Mode. A
        ''' read-only property is marked IsWritable 0 and carries no RawValue element.
        ''' </summary>
        Private Sub AddInfoConfigurationProperty(parent As XmlElement, item As ConfigurationProperty, position As Integer, doc As XmlDocument)
            Dim el As XmlElement = doc.CreateElement("ConfigProperty")
            AddNewElement(el, "Name", item.Name, doc)
            AddNewElement(el, "Description", "", doc)
            AddNewElement(el, "FormatName", item.Name, doc)
            AddNewElement(el, "Position", position, doc)
            AddNewElement(el, "Precision", 6, doc)
            AddNewElement(el, "Dimension", item.Dimension, doc)
            AddNewElement(el, "TypeIndex", item.TypeIndex, doc)
            AddNewElement(el, "Mode", item.TypeScope, doc)
            AddNewElement(el, "Index", item.Index, doc)
            AddNewElement(el, "Offset", item.Offset, doc)
            If item.IsReadOnly() Then
                AddNewElement(el, "IsWritable", "0", doc)
            Else
                AddNewElement(el, "IsWritable", "1", doc)
                AddNewElement(el, "RawValue", item.RawValue, doc)
            End If
            parent.AppendChild(el)
        End Sub

        ''' <summary>
        ''' SnvtTypeIsModifiable is 1 or 0 depending on ChangeableType. Position is the caller's
        ''' 1-based running number, while Index keeps the variable's own index.
        ''' </summary>
        Private Sub AddInfoNetworkVariable(parent As XmlElement, item As NetworkVariable, position As Integer, doc As XmlDocument)
            Dim el As XmlElement = doc.CreateElement("NetworkVariable")
            AddNewElement(el, "Name", item.Name, doc)
            AddNewElement(el, "Description", "", doc)
            AddNewElement(el, "LonMarkMemberIndex", item.LonMarkMemberIndex, doc)
            AddNewElement(el, "LonMarkMemberNumber", item.LonMarkMemberNumber, doc)
            AddNewElement(el, "LonMarkObjectNumber", item.LonMarkObjectNumber, doc)
            AddNewElement(el, "SnvtTypeIsModifiable", IIf(item.ChangeableType, 1, 0), doc)
            AddNewElement(el, "ConnectDescTemplateName", "", doc)
            AddNewElement(el, "Bound", 0, doc)
            AddNewElement(el, "DsFormatType", item.FormatName, doc)
            AddNewElement(el, "IsDynamic", 0, doc)
            AddNewElement(el, "ToString", "", doc)
            AddNewElement(el, "Index", item.Index, doc)
            AddNewElement(el, "Position", position, doc)
            AddNewElement(el, "ProgrammaticName", item.ProgrammaticName, doc)
            AddNewElement(el, "SnvtId", item.TypeIndex, doc)
            AddNewElement(el, "Direction", item.Direction, doc)
            ' Nested properties are written only when the variable has at least one.
            If Not item.ConfigurationProperties Is Nothing AndAlso item.ConfigurationProperties.Count > 0 Then _
                AddInfoConfigurationProperties(item.ConfigurationProperties, el, doc)
            parent.AppendChild(el)
        End Sub

        Private Sub AddInfoLonMarkObject(parent As XmlElement, item As LonMarkObject, position As Integer, doc As XmlDocument)
            Dim el As XmlElement = doc.CreateElement("LonMarkObject")
            AddNewElement(el, "Name", item.Name, doc)
            AddNewElement(el, "ProgrammaticName", item.ProgrammaticName, doc)
            AddNewElement(el, "TypeIndex", item.TypeIndex, doc)
            AddNewElement(el, "Mode", 0, doc)
            AddNewElement(el, "Index", item.Index, doc)
            AddNewElement(el, "Position", position, doc)
            AddNewElement(el, "AlarmFormat", 0, doc)
            AddNewElement(el, "IsDynamic", 0, doc)
            AddNewElement(el, "Description", "", doc)
            If Not item.ConfigurationProperties Is Nothing AndAlso item.ConfigurationProperties.Count > 0 Then _
                AddInfoConfigurationProperties(item.ConfigurationProperties, el, doc)
            parent.AppendChild(el)
        End Sub

        Private Sub AddInfoLonMarkObjects(dic As List(Of LonMarkObject), parent As XmlElement, doc As XmlDocument)
            If dic Is Nothing Then Exit Sub
            Dim el As XmlElement = doc.CreateElement("LonMarkObjects")
            AddNewElement(el, "Count", dic.Count, doc)
            For Each item As LonMarkObject In dic
                ' Unlike variables and properties, an object's Position comes from its Index
                ' (Index 0 gives Position 1), not from its place in the list.
                AddInfoLonMarkObject(el, item, item.Index + 1, doc)
            Next
            parent.AppendChild(el)
        End Sub

        Private Sub AddInfoNetworkVariables(dic As List(Of NetworkVariable), parent As XmlElement, doc As XmlDocument)
            If dic Is Nothing Then Exit Sub
            Dim el As XmlElement = doc.CreateElement("NetworkVariables")
            ' Positions start at 1 and follow list order.
            Dim position As Integer = 1
            AddNewElement(el, "Count", dic.Count, doc)
            Dim networkVariable As NetworkVariable
            For Each networkVariable In dic
                AddInfoNetworkVariable(el, networkVariable, position, doc)
                position = position + 1
            Next
            parent.AppendChild(el)
        End Sub

        ''' <summary>
        ''' Serves both the device list and the lists nested under objects and variables, and
        ''' positions restart at 1 in each list.
        ''' </summary>
        Private Sub AddInfoConfigurationProperties(dic As List(Of ConfigurationProperty), parent As XmlElement, doc As XmlDocument)
            If dic Is Nothing Then Exit Sub
            Dim el As XmlElement = doc.CreateElement("ConfigurationProperties")
            Dim position As Integer = 1
            AddNewElement(el, "Count", dic.Count, doc)
            Dim configurationProperty As ConfigurationProperty
            For Each configurationProperty In dic
                AddInfoConfigurationProperty(el, configurationProperty, position, doc)
                position = position + 1
            Next
            parent.AppendChild(el)
        End Sub

    End Class

End Namespace
