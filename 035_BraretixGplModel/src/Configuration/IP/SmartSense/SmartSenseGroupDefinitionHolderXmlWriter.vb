' Writes a SmartSenseGroupDefinitionHolder to XML, with different output when the holder is
' computing configuration CRC data. In that mode the reference index property is left out, and a
' "GroupDefinitionCrc" element with the held definition's CRC is appended. The holder's CRC
' therefore reflects the definition's content but not its reference index.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP.SmartSense
    Public Class SmartSenseGroupDefinitionHolderXmlWriter
        Inherits ComponentXmlWriter

        ''' <summary>
        ''' This gives a typed view of the base ObjectToWrite. The DirectCast throws if the base
        ''' holds some other type.
        ''' </summary>
        Public Shadows Property ObjectToWrite As SmartSenseGroupDefinitionHolder
            Get
                Return DirectCast(MyBase.ObjectToWrite, SmartSenseGroupDefinitionHolder)
            End Get
            Set(value As SmartSenseGroupDefinitionHolder)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
            ' The writer accepts SmartSenseGroupDefinitionHolder and any type derived from it.
            Return GetType(SmartSenseGroupDefinitionHolder).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As Xml.XmlNode)
            ' The property is matched by reference to the holder's own ReferenceIndexProperty
            ' instance.
            If prop Is ObjectToWrite.ReferenceIndexProperty AndAlso ObjectToWrite.IsComputingConfigurationCrcData Then
                '-> Skip reference index which is not part of the configuration crc data
                Return
            End If

            MyBase.WritePropertyToXmlNode(prop, node)
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As Xml.XmlNode)
            ' The base virtual properties are written first, so the CRC element comes after them.
            MyBase.WriteVirtualPropertiesToXmlNode(node)

            If ObjectToWrite.IsComputingConfigurationCrcData Then
                '-> GroupDefinition crc is written outside the GroupDefinitionHolder
                Dim groupDef = ObjectToWrite.GetGroupDefinition
                ' When there is no definition, the element is omitted rather than written empty.
                If groupDef IsNot Nothing Then
                    XmlTools.AppendElement(node, "GroupDefinitionCrc").InnerText = groupDef.ComputeConfigurationCrc().ToString()
                End If
            End If
        End Sub

    End Class
End Namespace
