' Writes a SmartSenseGroupDefinition with its Index as an "id" attribute at position 0 and "name"
' at position 1. In CRC mode the id is left out, so the CRC does not depend on the definition's
' index.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP.SmartSense
    Public Class SmartSenseGroupDefinitionXmlWriter
        Inherits ComponentXmlWriter

        Public Shadows Property ObjectToWrite As SmartSenseGroupDefinition
            Get
                Return DirectCast(MyBase.ObjectToWrite, SmartSenseGroupDefinition)
            End Get
            Set(value As SmartSenseGroupDefinition)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
            Return GetType(SmartSenseGroupDefinition).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As Xml.XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)

            If Not ObjectToWrite.IsComputingConfigurationCrcData Then
                XmlTools.InsertAttribute("id", node, ObjectToWrite.Index, 0)
            End If
            ' The move runs in both modes, so "name" is placed at position 1 even when no id was
            ' inserted.
            XmlTools.MoveAttribute("name", node, 1)
        End Sub

    End Class
End Namespace
