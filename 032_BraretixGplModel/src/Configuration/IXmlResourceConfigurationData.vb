' Configuration data whose content is held as an XML string.
Namespace Configuration
Public Interface IXmlResourceConfigurationData
    Inherits IResourceConfigurationData

    Property XmlData As String

End Interface

End Namespace
