' Builds a template component that turns each child Status element of its node into a
' HardwareInputStatus, kept in document order, and hands them out by zero-based position.
Imports Braretix.Shared.Xml

Namespace Platforms.ShortStack
    Public Class HardwareInputCommonComponent
        Inherits Platforms.Common.DeviceTemplates.DeviceTemplateComponent

        Private m_Status As New List(Of HardwareInputStatus)

        Public Sub New(node As Xml.XmlNode, template As Platforms.Common.DeviceTemplates.DeviceTemplate)
            MyBase.New(node, template)

            Dim statusNodes As Xml.XmlNodeList = node.SelectNodes("child::Status")
            For Each statusNode As Xml.XmlNode In statusNodes
                Dim s As New HardwareInputStatus(statusNode)
                m_Status.Add(s)
            Next

        End Sub

        Public Function GetHardwareInputStatus(index As Integer) As HardwareInputStatus
            ' Any index outside 0 to Count - 1 returns Nothing instead of throwing. When the node
            ' had no Status children, that covers every index.
            If index < 0 OrElse index >= m_Status.Count Then
                Return Nothing
            End If

            Return m_Status(index)
        End Function
    End Class
End Namespace
