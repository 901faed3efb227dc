' Holds one extension's name and numeric type, read through the template manager so brace keywords
' in attributes are resolved; a missing type gives -1.
Namespace Platforms.Common.DeviceTemplates
Public Class DeviceInformationExtension
    Public ReadOnly Property Name As String
    Public ReadOnly Property Type As Integer

    Public Sub New(ByVal node As System.Xml.XmlNode, ByVal template As DeviceTemplate)
        Me.Name = template.TemplateManager.GetAttributeValue("name", node, String.Empty)
        Me.Type = template.TemplateManager.GetAttributeValue("type", node, -1)
    End Sub
End Class
End Namespace
