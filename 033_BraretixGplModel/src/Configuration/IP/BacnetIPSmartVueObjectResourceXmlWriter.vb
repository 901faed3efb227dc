' Writes Smart Vue BACnet IP object resources to XML on top of the generic object resource writer.
' Before the base writing runs, the COV increment and unit properties are tagged with a visibility
' attribute that depends on the object type. When virtual properties are written, the base set is
' written first and the module number is then added under a Configuration element.
#Region " Imports "

Imports System.Xml

Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

#End Region

Namespace Configuration.IP
    Public Class BacnetIPSmartVueObjectResourceXmlWriter
        Inherits BacnetIPObjectResourceXmlWriter

        Public Overloads Property ObjectToWrite As BacnetIPSmartVueObjectResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As BacnetIPSmartVueObjectResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#Region " Overriden methods "

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            Return GetType(BacnetIPSmartVueObjectResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub BeginWriteToXmlNode(rootNode As XmlNode)
            MyBase.BeginWriteToXmlNode(rootNode)
            ' Visibility is True only for AnalogValue objects; for any other object type the COV
            ' increment is tagged as not visible.
            ObjectToWrite.CovIncrement.AddAttribute(New XmlVisibleAttribute(ObjectToWrite.ObjectType = ObjectType.AnalogValue))
            ' Uses the same AnalogValue test, so the unit and the COV increment are always shown
            ' or hidden together.
            ObjectToWrite.ObjectUnit.AddAttribute(New XmlVisibleAttribute(ObjectToWrite.ObjectType = ObjectType.AnalogValue))
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)
            ' Runs after the base call, so the module number element comes after the inherited
            ' virtual properties in the node.
            WriteModuleNumberToXmlNode(node)
        End Sub

#End Region

#Region " Specific Smart Vue properties "

        Private Sub WriteModuleNumberToXmlNode(ByVal node As XmlNode)
            ' Builds the Configuration\ModuleNumber path under the given node and returns the
            ' innermost element, whose text receives the value.
            Dim propertyNode As XmlNode = XmlTools.CreateXmlElementFromPath(node, "Configuration\ModuleNumber", XmlNodeType.Text)
            propertyNode.InnerText = CStr(ObjectToWrite.GetModuleNumber)
        End Sub

#End Region

    End Class

End Namespace
