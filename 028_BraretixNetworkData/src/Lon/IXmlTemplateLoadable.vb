Namespace Lon

    ''' <summary>
    ''' An object filled from its node of an XML device template.
    ''' </summary>
    Public Interface IXmlTemplateLoadable

        Sub InitializeFromDeviceTemplate(ByVal node As System.Xml.XmlNode)

    End Interface

End Namespace
