' Describes one sensor input read from an Input XML element: its id, its name, and one
' ShortStackWirelessSensorPropertyInfo for each UserProperty or SystemProperty child. IsRepeated
' starts False. ShortStackWirelessSensorInfo sets it when a sibling property's repeat attribute
' names this input.
Imports Braretix.Shared

Namespace Configuration.ShortStack
Public Class ShortStackWirelessSensorInputInfo


#Region "Properties"

    Public ReadOnly Property WirelessSensorProperties() As List(Of ShortStackWirelessSensorPropertyInfo)

    Public ReadOnly Property Id() As Integer

    Public ReadOnly Property Name() As String

    Public Property IsRepeated() As Boolean

#End Region

#Region "Constructors"

    '''<summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal node As System.Xml.XmlNode)
        Me.WirelessSensorProperties = New List(Of ShortStackWirelessSensorPropertyInfo)
        ' A missing id attribute yields 1.
        Id = Xml.XmlTools.GetAttributeValue("id", node, "1")
        Name = Xml.XmlTools.GetAttributeValue("name", node, String.Empty)
        ' The XPath union returns both element kinds in document order.
        Dim propertiesNodes As System.Xml.XmlNodeList = node.SelectNodes("UserProperty|SystemProperty")
        Dim propertyNode As System.Xml.XmlNode
        For Each propertyNode In propertiesNodes
            Me.WirelessSensorProperties.Add(New ShortStackWirelessSensorPropertyInfo(propertyNode))
        Next
    End Sub

#End Region

End Class
End Namespace
