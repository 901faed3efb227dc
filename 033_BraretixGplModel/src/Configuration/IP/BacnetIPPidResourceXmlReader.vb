' Reads PID resources from XML, handling ReverseAction itself and passing every other property to
' the base reader. ReverseAction is stored as text under Configuration, which the PID writer
' produces as Reverse or Direct.
Namespace Configuration.IP
    Public Class BacnetIPPidResourceXmlReader
        Inherits BacnetIPObjectResourceXmlReader

        Public Shadows Property ObjectToRead As BacnetIPPidResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As BacnetIPPidResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(BacnetIPPidResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadPropertyFromXmlNode(prop As [Shared].Properties.ObjectProperty, parentNode As Xml.XmlNode)
            ' Is compares references, so only this exact property object takes the custom path.
            If prop Is ObjectToRead.ReverseAction Then
                Dim node As Xml.XmlNode = parentNode.SelectSingleNode("Configuration/" & XmlAttributeResolver.GetXmlPropertyName(prop))
                If node IsNot Nothing Then
                    ' Only the exact text Reverse gives True; Direct or any other text gives
                    ' False.
                    ObjectToRead.ReverseAction.Value = node.InnerText = "Reverse"
                End If
            Else
                MyBase.ReadPropertyFromXmlNode(prop, parentNode)
            End If
        End Sub
    End Class
End Namespace
