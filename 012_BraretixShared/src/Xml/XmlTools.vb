Imports System.Xml
Imports System.Xml.XPath
Imports System.IO
Imports System.Runtime.CompilerServices

Imports Braretix.Shared.Logging
Imports Braretix.Shared.Properties

Namespace Xml

  Public NotInheritable Class XmlTools

#Region "Shared logging service provider"

    ''' <summary>
    ''' Messages go to the logger named by LoggerNameProvider.XmlTools, so that NLog rule controls
    ''' them.
    ''' </summary>
    Private Shared m_Log As NLog.Logger = _
        NLog.LogManager.GetLogger(LoggerNameProvider.XmlTools)

#End Region

    Private Sub New()

    End Sub

#Region "Methods or properties to handle attributes information in an Xml document"

    ''' <summary>
    ''' Gets the value that represents the content of the attribute in the node
    ''' </summary>
    ''' <param name="attributeName"></param>
    ''' <param name="fromNode"></param>
    ''' <returns>A String value if the attribute exists or {String.Empty}</returns>
    ''' <remarks></remarks>
    Public Shared Function GetAttributeValue(ByVal attributeName As String,
                                             ByVal fromNode As XmlNode) As String
      Return GetAttributeValue(attributeName, fromNode, String.Empty)
    End Function
    Public Shared Function GetAttributeValue(ByVal attributeName As String, _
                                         ByVal fromNode As XmlNode, _
                                             ByVal defaultValue As Object) As String
      Dim node As XmlNode = Nothing

      ' Attribute names match without regard to case, and the comparison includes any prefix. The
      ' loop does not stop, so the last match wins. Non-element nodes have no Attributes
      ' collection, and the loop then throws.
      For Each attribute As XmlNode In fromNode.Attributes
        If attribute.Name.Equals(attributeName, _
                                  StringComparison.InvariantCultureIgnoreCase) _
        Then node = attribute
      Next
      If node Is Nothing Then
        ' Logged at Trace level only. A missing attribute is an expected case.
        m_Log.Trace(String.Format("{0} is not found in node {1}, " _
                                  & "Returning default value {2}",
                                  attributeName,
                                  fromNode.Name,
                                  If(defaultValue Is Nothing, "Nothing", defaultValue)))

        ' The default is converted to String.
        Return CType(defaultValue, String)
      Else : Return node.Value
      End If
    End Function

    ''' <summary>
    ''' Sets an attribute's value on an <see cref="XmlNode"/>
    ''' </summary>
    ''' <param name="attributeName">The name of the attribute to set the value</param>
    ''' <param name="fromNode">The <see cref="XmlNode"/> on which the attribute must be set</param>
    ''' <param name="value">The new value of the attribute</param>
    ''' <remarks></remarks>
    Public Shared Sub SetAttributeValue(ByVal attributeName As String, _
                                         ByVal fromNode As XmlNode, _
                                             ByVal value As Object)
      Dim node As XmlNode = Nothing

      ' Uses the same case-insensitive match as GetAttributeValue. An existing attribute keeps its
      ' original casing.
      For Each attribute As XmlNode In fromNode.Attributes
        If attribute.Name.Equals(attributeName, _
                                  StringComparison.InvariantCultureIgnoreCase) _
        Then node = attribute
      Next
      If node Is Nothing Then
        m_Log.Trace(String.Format("{0} is not found in node {1}", _
                                  attributeName, _
                                  fromNode.Name))
        ' Adding a new attribute needs an element. Any other node type throws
        ' InvalidCastException.
        Dim eRef As XmlElement = CType(fromNode, XmlElement)
        ' The attribute is created with no namespace and an empty value, then assigned.
        Dim attRef As XmlAttribute = _
            eRef.SetAttributeNode(attributeName, String.Empty)
        attRef.Value = value
      Else : node.Value = CType(value, String)
      End If
    End Sub

    ''' <summary>
    ''' Inserts a new attribute at the given zero-based index of the node's attributes; an index
    ''' at or past the count appends.
    ''' </summary>
    Public Shared Sub InsertAttribute(ByVal attributeName As String, _
                                      ByVal toNode As XmlNode, _
                                      ByVal value As Object, _
                                      Optional ByVal index As Integer = 0)
      Dim attRef As XmlAttribute = toNode.OwnerDocument.CreateAttribute(attributeName)
      attRef.Value = value
      If index < toNode.Attributes.Count Then
        toNode.Attributes.InsertBefore(attRef, toNode.Attributes(index))
      Else : toNode.Attributes.Append(attRef)
      End If
    End Sub
    ''' <summary>
    ''' Moves an attribute of the node to the given position among its attributes. Nothing is done
    ''' when the node has no such attribute.
    ''' </summary>
    Public Shared Sub MoveAttribute(ByVal attributeName As String, _
                                    ByVal node As XmlNode, _
                                    Optional ByVal index As Integer = 1)
      Dim attRef As XmlAttribute = node.Attributes(attributeName)
      If attRef Is Nothing Then Return
      node.Attributes.Remove(attRef)
      If index < node.Attributes.Count Then
        node.Attributes.InsertBefore(attRef, node.Attributes(index))
      Else : node.Attributes.Append(attRef)
      End If
    End Sub

    ''' <summary>
    ''' Imports the elements of an XML text under the given node. An empty text imports nothing.
    ''' </summary>
    Public Shared Sub ImportXmlIntoNode(ByVal xml As String, ByVal toNode As XmlNode)
      If String.IsNullOrEmpty(xml) Then Return
      Dim fragment As XmlDocumentFragment = toNode.OwnerDocument.CreateDocumentFragment()
      fragment.InnerXml = xml
      ' A block written whole starts with its XML declaration, which an element cannot hold.
      For Each declaration As XmlDeclaration In fragment.ChildNodes.OfType(Of XmlDeclaration)().ToList()
        fragment.RemoveChild(declaration)
      Next
      toNode.AppendChild(fragment)
    End Sub
#End Region

#Region "Methods to handle element information in an Xml document"

    Public Shared Function GetElementValue(ByVal elementName As String, _
                                        ByVal fromNode As XmlNode) As String

      Return GetElementValue(elementName, fromNode, String.Empty)

    End Function

    Public Shared Function GetElementValue(ByVal elementName As String, _
                                        ByVal fromNode As XmlNode, _
                                           ByVal defaultValue As Object) As String

      ' elementName is used inside an XPath expression, so it must be a valid name test. Only the
      ' first matching child is read.
      Dim node As XmlNode = fromNode.SelectSingleNode("child::" & elementName)

      If node Is Nothing Then Return CType(defaultValue, String)

      ' InnerText joins the text of all descendants.
      Return node.InnerText

    End Function

    Public Shared Function CreateXmlElementFromPath(ByVal parentNode As XmlNode, _
                                                    ByVal path As String) As XmlNode

      ' Integer.MaxValue means append at the end.
      Return CreateXmlElementFromPath(parentNode, path, Integer.MaxValue)

    End Function
    Public Shared Function CreateXmlElementFromPath(ByVal parentNode As XmlNode, _
                                                    ByVal path As String, _
                                                    ByVal index As Integer) As XmlNode

      ' Splits on both '/' and '\'. Empty segments are dropped, so leading, trailing or doubled
      ' separators are ignored, and an empty path returns parentNode.
      Dim parts As String() = path.Split("\/".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
      Dim currentNode As XmlNode = parentNode
      Dim subNode As XmlNode

      For i As Integer = 0 To parts.Length - 1
        ' An existing child is reused, taking the first match.
        subNode = currentNode.SelectSingleNode("child::" & parts(i))
        If subNode Is Nothing Then
          ' Only a missing last segment goes to the requested index. Missing intermediate segments
          ' are appended. Example: for "A/B/C" with only A present, B is appended under A and C is
          ' inserted under B.
          If (i = parts.Length - 1) Then
            subNode = InsertElement(currentNode, parts(i), index)
          Else : subNode = AppendElement(currentNode, parts(i))
          End If
        End If
        currentNode = subNode
      Next

      Return currentNode

    End Function

    ''' <summary>
    ''' Creates a new Xml element with the given name and appends it to the end of the children list
    ''' </summary>
    ''' <param name="parentNode">The node that will receive the element</param>
    ''' <param name="elementName">The name of the element to append</param>
    ''' <returns>The <see cref="XmlNode"/> that represents the newly created element</returns>
    ''' <remarks></remarks>
    Public Shared Function AppendElement(ByVal parentNode As XmlNode, _
                                         ByVal elementName As String) As XmlNode
      Return InsertElement(parentNode, elementName, Integer.MaxValue)
    End Function

    ''' <summary>
    ''' Creates a new Xml element with the given name and inserts it in the 
    ''' children list
    ''' </summary>
    ''' <param name="parentNode">The node that will receive the element</param>
    ''' <param name="elementName">The name of the element to append</param>
    ''' <param name="index">The zero-based index where the element will be inserted.</param>
    ''' <returns>The <see cref="XmlNode"/> that represents the newly created element</returns>
    ''' <remarks></remarks>
    Public Shared Function InsertElement(ByVal parentNode As XmlNode, _
                        ByVal elementName As String, _
                        ByVal index As Integer) As XmlNode

      Dim doc As XmlDocument

      ' An XmlDocument has no OwnerDocument, so it creates its own elements.
      If (TypeOf parentNode Is XmlDocument) Then
        doc = DirectCast(parentNode, XmlDocument)
      Else : doc = parentNode.OwnerDocument
      End If

      ' A negative index is treated as 0.
      If index < 0 Then index = 0

      ' The index counts all child nodes, including text and comments. Any index at or past the
      ' count appends.
      If (index < parentNode.ChildNodes.Count) Then

        Return parentNode.InsertBefore(doc.CreateElement(elementName), _
                                       parentNode.ChildNodes(index))
      Else : Return parentNode.AppendChild(doc.CreateElement(elementName))
      End If
    End Function

    ''' <summary>
    ''' Writes a value in an Xml node of element type according with Xml format where 
    ''' writer is the XmlWriter that writes data into Xml document
    ''' </summary>
    ''' <param name="elementName"></param>
    ''' <param name="writer"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Shared Sub WriteValueAsElement(ByVal elementName As String, _
                                          ByVal writer As XmlWriter, _
                                          ByVal value As Object)
      writer.WriteStartElement(elementName)

      ' Nothing is written as empty content.
      If value Is Nothing Then
        writer.WriteValue(String.Empty)
      Else : writer.WriteValue(value)
      End If

      writer.WriteEndElement()
    End Sub

    Public Shared Function WriteElementValueFromPath(ByVal parentNode As XmlNode, _
                                              ByVal path As String, _
                                              ByVal value As String) As XmlNode
      ' Integer.MaxValue means append at the end.
      Return WriteElementValueFromPath(parentNode, path, value, Integer.MaxValue)
    End Function
    Public Shared Function WriteElementValueFromPath(ByVal parentNode As XmlNode, _
                                              ByVal path As String, _
                                              ByVal value As String, _
                                              ByVal index As Integer) As XmlNode

      Dim node As XmlNode = CreateXmlElementFromPath(parentNode, path, index)

      ' InnerText replaces all existing children of the element with a single text node.
      node.InnerText = value

      Return node

    End Function

#End Region

#Region "Methods to access or modify the content of a node"

		''' <summary>
		''' Extracts the InnerText of a XML node and returns it to the calling application
		''' </summary>
		''' <param name="node"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function GetNodeValue(ByVal node As XmlNode) As String
			Return node.InnerText
		End Function

		''' <summary>
		''' The path of elements from the document down to a node, e.g. /DeviceMappings/DeviceMapping, for messages.
		''' </summary>
		Public Shared Function GetNodeAbsolutePath(ByVal node As XmlNode) As String
			Dim path As String = String.Empty
			While node IsNot Nothing AndAlso node.NodeType = XmlNodeType.Element
				path = "/" & node.Name & path
				node = node.ParentNode
			End While
			Return path
		End Function

#End Region

    ''' <summary>
    ''' Makes any text a valid XML attribute name; characters not allowed are encoded (a space
    ''' becomes _x0020_), so reading and writing with the same name meet.
    ''' </summary>
    Public Shared Function NormalizeAttributeName(ByVal attributeName As String) As String
      Return XmlConvert.EncodeLocalName(attributeName)
    End Function

    ''' <summary>
    ''' The document as indented XML text.
    ''' </summary>
    Public Shared Function WriteIndentedXml(ByVal document As XmlDocument) As String
      ' Written as UTF-8, so the declaration says utf-8: the callers store the text as UTF-8 bytes (device files).
      Using ms As New MemoryStream()
        Using writer As XmlWriter = XmlWriter.Create(ms, New XmlWriterSettings With {.Indent = True, .Encoding = New System.Text.UTF8Encoding(False)})
          document.Save(writer)
        End Using
        Return System.Text.Encoding.UTF8.GetString(ms.ToArray())
      End Using
    End Function


    ''' <summary>
    ''' Imports a node, with its content, into the document of the target node and appends it
    ''' there.
    ''' </summary>
    ''' <returns>The copy appended to the target node.</returns>
    Public Shared Function ImportNodeIntoNode(ByVal sourceNode As XmlNode, ByVal targetNode As XmlNode) As XmlNode
      Dim targetDocument As XmlDocument = If(TypeOf targetNode Is XmlDocument, DirectCast(targetNode, XmlDocument), targetNode.OwnerDocument)
      Dim importedNode As XmlNode = targetDocument.ImportNode(sourceNode, True)
      Return targetNode.AppendChild(importedNode)
    End Function

  End Class

  ''' <summary>
  ''' The <see cref="XmlTools"/> element helpers as extension methods of XmlNode.
  ''' </summary>
  Public Module XmlNodeExtensions

    <Extension()>
    Public Function AppendElement(ByVal parentNode As XmlNode, ByVal elementName As String) As XmlNode
      Return XmlTools.AppendElement(parentNode, elementName)
    End Function

  End Module

End Namespace
