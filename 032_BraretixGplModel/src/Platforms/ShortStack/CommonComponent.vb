' Device template component that, after the base constructor reads the XML node, keeps the node's
' nbPerGroup attribute as a raw string. The attribute is read through the template's manager with
' String.Empty as the fallback, so callers must parse and check the text themselves.
Imports System.Xml
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Platforms.ShortStack
    Public Class CommonComponent
        Inherits DeviceTemplateComponent


        Private m_NumberOfEmelentsPerGroup As String
        Public ReadOnly Property NumberOfEmelentsPerGroup As String
            Get
                Return m_NumberOfEmelentsPerGroup
            End Get
        End Property


        Sub New(ByVal node As XmlNode, ByVal template As DeviceTemplate)
            MyBase.New(node, template)
            m_NumberOfEmelentsPerGroup = template.TemplateManager.GetAttributeValue("nbPerGroup", node, String.Empty)
        End Sub

    End Class

End Namespace
