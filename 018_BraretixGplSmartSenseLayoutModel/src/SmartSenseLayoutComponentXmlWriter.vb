' Writes SmartSenseLayoutComponent objects to XML and adds the component Id as an attribute. Some
' properties are marked AsAttribute and hold a property container. For these, the container is
' first written into a detached scratch element. That element tree is then flattened into
' attributes whose names are built from each node's path. The attributes are set on the component
' node, or on a sub-element named by an XmlElementPath attribute.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports Braretix.Shared.ObjectWrite.Xml

Imports System.Xml

Public Class SmartSenseLayoutComponentXmlWriter
    Inherits ComponentXmlWriter

    ''' <summary>
    ''' Typed view over the base ObjectToWrite, so the Id can be read without casting.
    ''' </summary>
    Public Overloads Property [ObjectToWrite] As SmartSenseLayoutComponent
        Get
            Return MyBase.ObjectToWrite
        End Get
        Set
            MyBase.ObjectToWrite = Value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
        ' Accepts SmartSenseLayoutComponent and every subclass.
        Return GetType(SmartSenseLayoutComponent).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Override this method to transform some composite properties/category into attributes.
    ''' </summary>
    Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
        ' Only container values are flattened. A simple value marked AsAttribute, such as Name,
        ' falls through to the base writer.
        Dim representation As XmlRepresentationAttribute = prop.GetAttribute(Of XmlRepresentationAttribute)()
        If representation IsNot Nothing AndAlso
           representation.Representation = XmlRepresentation.AsAttribute AndAlso
           TypeOf prop.Value Is IObjectPropertyContainer Then
            Me.WriteContainerToXmlNodeAsPropertyAttributes(DirectCast(prop.Value, IObjectPropertyContainer), prop, node)
        Else
            MyBase.WritePropertyToXmlNode(prop, node)
        End If
    End Sub

    ''' <summary>
    ''' Evaluates virtual properties to be written to the Xml node.
    ''' </summary>
    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
        MyBase.WriteVirtualPropertiesToXmlNode(node)

        ' The Id is added after the base virtual properties.
        Me.WriteIdToXmlNode(node)
    End Sub

    ''' <summary>
    ''' Inserts the component Id property in Xml node.
    ''' </summary>
    Protected Overridable Sub WriteIdToXmlNode(node As Object)
        XmlTools.InsertAttribute("Id", node, Me.ObjectToWrite.Id, 0)
    End Sub

    Private Sub WriteContainerToXmlNodeAsPropertyAttributes(container As IObjectPropertyContainer, prop As ObjectProperty, node As XmlNode)
        ' The element is created in the node's document but never appended, so it has no parent.
        ' Its name, taken from the property's XML name, becomes the prefix of every generated
        ' attribute name.
        Dim containerNode As XmlNode = node.OwnerDocument.CreateElement(Me.XmlAttributeResolver.GetXmlPropertyName(prop))
        ObjectXmlHelper.WriteToXmlNode(container, containerNode, False, Me.WriterResolver)

        Dim elementPath As XmlElementPathAttribute = prop.GetAttribute(Of XmlElementPathAttribute)()
        If elementPath IsNot Nothing AndAlso Not String.IsNullOrEmpty(elementPath.Path) Then
            ' With a non-empty XmlElementPath, the attributes go onto the element that
            ' XmlTools.CreateXmlElementFromPath returns for that path instead of onto the node
            ' itself.
            node = XmlTools.CreateXmlElementFromPath(node, elementPath.Path)
        End If

        Dim attributeList As List(Of XmlAttribute) = SmartSenseLayoutComponentXmlWriter.TranslateXmlNodeTreeToAttributes(containerNode)

        For Each attribute In attributeList
            XmlTools.SetAttributeValue(XmlTools.NormalizeAttributeName(attribute.Name), node, attribute.Value)
        Next
    End Sub

    ''' <summary>
    ''' Flattens a node tree depth-first. Each attribute becomes a leaf, and child elements are
    ''' recursed into. A node with no element children becomes one attribute carrying its InnerText.
    ''' For example, a scratch element "margins" holding
    ''' &lt;left&gt;5&lt;/left&gt;&lt;top&gt;3&lt;/top&gt; gives MarginsLeft="5" and MarginsTop="3".
    ''' </summary>
    Private Shared Function TranslateXmlNodeTreeToAttributes(node As XmlNode) As List(Of XmlAttribute)
        Dim attributeList As List(Of XmlAttribute) = New List(Of XmlAttribute)

        If node.Attributes IsNot Nothing AndAlso node.Attributes.Count > 0 Then
            For Each n As XmlNode In node.Attributes
                ' An attribute node has no element children, so this recursion turns it straight
                ' into a leaf named after its owner element's path.
                attributeList.AddRange(SmartSenseLayoutComponentXmlWriter.TranslateXmlNodeTreeToAttributes(n))
            Next
        End If

        Dim childElementList As List(Of XmlNode) = New List(Of XmlNode)
        If node.HasChildNodes Then
            ' Only element children count. Text beside element children is dropped, and a leaf
            ' that also has attributes yields both its attributes and itself.
            childElementList.AddRange(node.ChildNodes.OfType(Of XmlElement)())
        End If
        If childElementList.Count = 0 Then
            Dim attributeName = SmartSenseLayoutComponentXmlWriter.BuildAttributeNameFromNodePath(node)
            Dim attribute As XmlAttribute = node.OwnerDocument.CreateAttribute(attributeName)
            attribute.Value = node.InnerText
            attributeList.Add(attribute)
        Else
            For Each child In childElementList
                attributeList.AddRange(SmartSenseLayoutComponentXmlWriter.TranslateXmlNodeTreeToAttributes(child))
            Next
        End If


        Return attributeList
    End Function

    ''' <summary>
    ''' Builds a name by capitalizing the first letter of each node name and prefixing the path of
    ''' its ancestors; an attribute uses its owner element as its parent.
    ''' </summary>
    Private Shared Function BuildAttributeNameFromNodePath(node As XmlNode) As String
        Dim result As String
        Dim name As String = node.Name.Substring(0, 1).ToUpper() + node.Name.Substring(1)
        If TypeOf node Is XmlAttribute Then
            result = SmartSenseLayoutComponentXmlWriter.BuildAttributeNameFromNodePath(DirectCast(node, XmlAttribute).OwnerElement) & name
        ElseIf node.ParentNode IsNot Nothing Then
            Dim siblingNameList As List(Of XmlNode) = New List(Of XmlNode)()
            ' Siblings are compared by capitalized name, so "left" and "Left" count as the same
            ' name.
            For Each n In node.ParentNode.ChildNodes
                Dim nodeName As String = n.Name.Substring(0, 1).ToUpper() & n.Name.Substring(1)
                If String.Equals(name, nodeName) Then siblingNameList.Add(CType(n, XmlNode))
            Next
            ' Same-named siblings get a 1-based index. Two "value" children of "margins" become
            ' MarginsValue1 and MarginsValue2.
            If siblingNameList.Count > 1 Then name = name & (siblingNameList.IndexOf(node) + 1)
            result = SmartSenseLayoutComponentXmlWriter.BuildAttributeNameFromNodePath(node.ParentNode) & name
        Else
            ' The detached scratch element has no parent, so the recursion stops here and its name
            ' starts the path.
            result = name
        End If
        Return result
    End Function

End Class
