' Base for template components that carry an lmo attribute. The constructor reads it through the
' owning template's TemplateManager, with String.Empty as fallback, and exposes it unchanged as
' LmoName.
Imports Braretix.Shared.Xml

Namespace Platforms.ShortStack

    Public Class LonworksCustomizableComponent
        Inherits Braretix.Gpl.Model.Platforms.Common.DeviceTemplates.DeviceTemplateComponent

        Private m_LmoName As String
        Public ReadOnly Property LmoName As String
            Get
                Return m_LmoName
            End Get
        End Property

        Public Sub New(node As Xml.XmlNode, template As Platforms.Common.DeviceTemplates.DeviceTemplate)
            MyBase.New(node, template)

            m_LmoName = template.TemplateManager.GetAttributeValue("lmo", node, String.Empty)
        End Sub

    End Class
End Namespace
