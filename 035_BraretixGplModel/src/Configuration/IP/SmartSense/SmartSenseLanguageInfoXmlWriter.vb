' Writes SmartSenseLanguageInfo objects, including subclasses, to XML. It uses the base component
' writer's output and then adds a "file" attribute holding the device file name from
' FormatDeviceFilename.
Imports Braretix.Shared.Properties
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' SmartSense-specific XML writer for SmartSenseLanguageInfo objects.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SmartSenseLanguageInfoXmlWriter
        Inherits ComponentXmlWriter

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overloads Property ObjectToWrite() As SmartSenseLanguageInfo
            Get
                Return DirectCast(MyBase.ObjectToWrite, SmartSenseLanguageInfo)
            End Get
            Set(ByVal value As SmartSenseLanguageInfo)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
            Return GetType(SmartSenseLanguageInfo).IsAssignableFrom(objectType)
        End Function

#End Region

#Region " ComponentXmlReader Implementation "

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)
            ' There is no check of IsComputingConfigurationCrcData here, unlike the custom image
            ' writer. The file attribute is therefore written in every context. SetAttributeValue
            ' targets the node passed in by the base writer.
            XmlTools.SetAttributeValue("file", node, ObjectToWrite.FormatDeviceFilename())
        End Sub

#End Region

    End Class
End Namespace
