' Writes an LCD screen resource to XML. Before writing, the resource's favorites groups are
' synchronized. After the base IP resource properties, the writer adds the About image file name,
' the favorites of each group, the full color table and the measurement system. The favorites step
' only fills Group elements that already exist in the document with a matching name attribute, and
' it creates no Group element itself.
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Configuration.IP

    ''' <summary>
    ''' Represents an LCD screen resource XML writer.
    ''' </summary>
    Public Class IPLcdScreenResourceXmlWriter
        Inherits IPResourceXmlWriter

        Public Overloads Property ObjectToWrite As IPLcdScreenResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IPLcdScreenResource)
            End Get
            Set(value As IPLcdScreenResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IPLcdScreenResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub BeginWriteToXmlNode(rootNode As System.Xml.XmlNode)
            MyBase.BeginWriteToXmlNode(rootNode)
            ObjectToWrite.SynchronizeFavoritesGroups()
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)
            WriteImageFilenameToXmlNode(node)
            WriteFavoritesToXmlNode(node)
            WriteColorsToXmlNode(node)
            WriteMeasurementSystemToXmlNode(node)
        End Sub

        Private Sub WriteImageFilenameToXmlNode(node As XmlNode)
            Dim currentDisplayStyle As Common.LcdScreenAboutPageDisplayStyle
            currentDisplayStyle = ObjectToWrite.AboutScreenStyle.Value
            ' Only the Custom style is skipped, so any non-Custom style, not just the default one,
            ' gets this fixed file name.
            If currentDisplayStyle <> Common.LcdScreenAboutPageDisplayStyle.Custom Then
                ' If the display style is default, write a default value.
                XmlTools.WriteElementValueFromPath(node, "Configuration/About/ImageFilename", "LcdAboutImage.png")
            End If
        End Sub

        Private Sub WriteFavoritesToXmlNode(node As XmlNode)
            Dim xpath As String
            Dim xmlGroupView As XmlNode
            Dim xmlFav As XmlNode

            For Each groupView As FavoriteGroup In ObjectToWrite.ResourceManager.Favorites.Groups
                ' The group is matched by its name attribute outside the XPath, so a name holding a
                ' quote still finds it.
                xpath = "//Favorites/Group"
                ' The path starts with //, so it searches the whole owning document rather than
                ' only below node, and the first Group with an equal name is used.
                xmlGroupView = node.SelectNodes(xpath).Cast(Of XmlNode)().FirstOrDefault(Function(g) g.Attributes("name") IsNot Nothing AndAlso g.Attributes("name").Value = groupView.Name.Value)
                ' A group without a matching node gets no favorites written.
                If xmlGroupView Is Nothing Then Continue For
                For Each favItem As Favorite In groupView.Favorites
                    'We check that it is not a Nothing in case it is not defined
                    If TypeOf favItem.Resource.Value Is IPResource Then
                        Dim ip As IPResource = DirectCast(favItem.Resource.Value, IPResource)
                        Dim resourcename As String = ip.GetDeviceResourceName()
                        ' Index is zero-based while resourceNumber counts from one, so the
                        ' resource at Index 0 is written as resourceNumber 1.
                        Dim resourceNumber As Integer = favItem.Resource.Value.Index + 1
                        xmlFav = xmlGroupView.OwnerDocument.CreateElement("Favorite")
                        ' resourceType holds the device resource name of the favorite's IP
                        ' resource, and favorites are appended in the group's list order.
                        XmlTools.SetAttributeValue("resourceType", xmlFav, resourcename)
                        XmlTools.SetAttributeValue("resourceNumber", xmlFav, resourceNumber)
                        xmlGroupView.AppendChild(xmlFav)
                    End If
                Next
            Next
        End Sub

        Private Sub WriteColorsToXmlNode(node As XmlNode)
            Const xpath As String = "Configuration/Colors"
            Dim xmlColors As XmlNode
            Dim xmlColor As XmlNode
            Dim colorDef As Common.LcdScreenColorDefinition

            xmlColors = XmlTools.CreateXmlElementFromPath(node, xpath)
            ' Colors are visited by code from 0 to Count - 1, so with three definitions the Color
            ' elements carry codes 0, 1 and 2 in that order.
            For colorCode As Integer = 0 To Common.LcdScreenColorHelper.ColorDefinitions.Count - 1

                colorDef = Common.LcdScreenColorHelper.GetColorDefinitionByColorCode(colorCode)

                ' We always write all colors because we just support name modification.
                xmlColor = xmlColors.OwnerDocument.CreateElement("Color")
                XmlTools.SetAttributeValue("colorIndex", xmlColor, colorDef.ColorCodeValue)
                xmlColor.InnerXml = colorDef.GetColorHtmlCode()
                xmlColors.AppendChild(xmlColor)
            Next
        End Sub

        Private Sub WriteMeasurementSystemToXmlNode(node As XmlNode)
            ' The measurement system is stored as the text that ToString returns for the project's
            ' value.
            XmlTools.WriteElementValueFromPath(node, "Configuration/MeasurementSystem", ObjectToWrite.Project.MeasurementSystem.ToString())
        End Sub

    End Class

End Namespace
