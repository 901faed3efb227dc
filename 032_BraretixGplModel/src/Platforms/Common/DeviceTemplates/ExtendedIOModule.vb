' Holds one I/O module's name, suffix and numeric offset, read straight from its XML node
' attributes; Integer.Parse throws if the offset is not an integer.
Imports Braretix.Shared.Xml

Namespace Platforms.Common.DeviceTemplates
Public Class ExtendedIOModule

    Public ReadOnly Property Name As String
    Public ReadOnly Property Suffix As String
    Public ReadOnly Property Offset As Integer

    Public Sub New(node As System.Xml.XmlNode)
        Name = XmlTools.GetAttributeValue("name", node, String.Empty)
        Suffix = XmlTools.GetAttributeValue("suffix", node, String.Empty)
        Offset = Integer.Parse(XmlTools.GetAttributeValue("offset", node, "0"))
    End Sub
End Class
End Namespace
