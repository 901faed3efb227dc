' Writes BacnetIPDeviceResource objects like any IP resource, then strips the
' Configuration/Description element from the written node.
Imports System.Xml

Namespace Configuration.IP

    Public Class BacnetIPDeviceResourceXmlWriter

        Inherits IPResourceXmlWriter

        Public Overloads Property ObjectToWrite As BacnetIPDeviceResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPDeviceResource)
            End Get
            Set(ByVal value As BacnetIPDeviceResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            Return GetType(BacnetIPDeviceResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)

            'Description of Bacnet Device is not handled at this level
            Dim descriptionNode As XmlNode = node.SelectSingleNode("Configuration/Description")
            ' The removal has to follow the base call, because it can only drop an element that is
            ' already in the node. When no such element exists, the node stays as the base wrote
            ' it.
            If descriptionNode IsNot Nothing Then
                descriptionNode.ParentNode.RemoveChild(descriptionNode)
            End If

        End Sub

    End Class

End Namespace
