' Describes one sensor input read from an XML node. It holds the input's id, its name, and one
' BacnetWirelessSensorPropertyInfo for each UserProperty or SystemProperty child. IsRepeated is
' the only writable property, and this constructor leaves it False.
Imports Braretix.Shared

Namespace Configuration.Bacnet

Public Class BacnetWirelessSensorInputInfo

#Region "Properties"

    Public ReadOnly Property WirelessSensorProperties() As List(Of BacnetWirelessSensorPropertyInfo)

    Public ReadOnly Property Id() As Integer

    Public ReadOnly Property Name() As String

    Public Property IsRepeated() As Boolean

#End Region

#Region "Constructors"

    '''<summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal node As Xml.XmlNode)
        Me.WirelessSensorProperties = New List(Of BacnetWirelessSensorPropertyInfo)
        ' A missing id attribute yields 1.
        Id = Xml.XmlTools.GetAttributeValue("id", node, "1")
        Name = Xml.XmlTools.GetAttributeValue("name", node, String.Empty)
        ' The XPath union returns both element kinds in document order, so the list keeps the
        ' file's order.
        Dim propertiesNodes As Xml.XmlNodeList = node.SelectNodes("UserProperty|SystemProperty")
        Dim propertyNode As Xml.XmlNode
        For Each propertyNode In propertiesNodes
            Me.WirelessSensorProperties.Add(New BacnetWirelessSensorPropertyInfo(propertyNode))
        Next
    End Sub

#End Region

End Class
End Namespace
