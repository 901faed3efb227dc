Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Specialized custom image XML writer for the SmartSense project.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SmartSenseCustomImageXmlWriter
        Inherits ComponentXmlWriter

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overloads Property ObjectToWrite() As SmartSenseCustomImage
            Get
                Return DirectCast(MyBase.ObjectToWrite, SmartSenseCustomImage)
            End Get
            Set(ByVal value As SmartSenseCustomImage)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
            Return GetType(SmartSenseCustomImage).IsAssignableFrom(objectType)
        End Function

#End Region

#Region " Component XmlReader implementation. "

        Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
            ' We must intercept the data CRC and use the class constants instead if the data
            ' is built-in. This allows to compute a constant configuration CRC amongst several
            ' projects (ex. Legacy and 5X, which share the same built-in images).
            If prop Is ObjectToWrite.DataCrc AndAlso ObjectToWrite.IsComputingConfigurationCrcData Then
                ' Do we have a logo?
                If ObjectToWrite.DataCrc.Value = SmartSenseCustomImageManager.BuiltInCustomImages("LegacyLogo").DataCrc.Value Then
                    ' A legacy logo CRC is written as the standard logo CRC so projects sharing
                    ' built-in images give the same checksum. Return skips the base write, which
                    ' would put back the real CRC.
                    XmlTools.SetAttributeValue(XmlAttributeResolver.GetXmlPropertyName(prop), node, SmartSenseCustomImageManager.BuiltInCustomImages("Logo").DataCrc.Value)
                    Return
                ElseIf ObjectToWrite.DataCrc.Value = SmartSenseCustomImageManager.BuiltInCustomImages("LegacyCustomImage").DataCrc.Value Then
                    ' Same substitution for the legacy custom image.
                    XmlTools.SetAttributeValue(XmlAttributeResolver.GetXmlPropertyName(prop), node, SmartSenseCustomImageManager.BuiltInCustomImages("CustomImage").DataCrc.Value)
                    Return
                End If
            End If

            ' Every other property, and the CRC outside checksum computation, is written
            ' unchanged.
            MyBase.WritePropertyToXmlNode(prop, node)
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)

            ' Out of any compilation context, write the image ID.
            If Not ObjectToWrite.IsComputingConfigurationCrcData Then
                ' The index is left out while computing the checksum, so the checksum does not
                ' depend on the image's position.
                XmlTools.InsertAttribute("id", node, ObjectToWrite.Index)
            End If
            XmlTools.MoveAttribute("name", node)

            ' Out of any compilation context, write the file name.
            If Not ObjectToWrite.IsComputingConfigurationCrcData Then
                ' The file name is also left out of the checksum data.
                XmlTools.SetAttributeValue("file", node, ObjectToWrite.FormatDeviceFilename())
            End If
        End Sub

#End Region

    End Class
End Namespace
