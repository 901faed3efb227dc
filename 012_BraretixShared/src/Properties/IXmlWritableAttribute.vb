' Writes an attribute either through an XmlWriter or into an XmlNode.
Imports System.Xml

Namespace Properties

	Public Interface IXmlWritableAttribute

		Sub WriteToXml(ByVal writer As XmlWriter)

		Sub WriteToXml(ByVal node As XmlNode)

	End Interface
End Namespace
