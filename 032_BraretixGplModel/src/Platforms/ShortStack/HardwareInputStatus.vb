' Holds the name and format attributes of one Status element, read once in the constructor and
' never changed. A missing attribute falls back to String.Empty, as passed to
' XmlTools.GetAttributeValue.
Imports Braretix.Shared.Xml

Namespace Platforms.ShortStack
    Public Class HardwareInputStatus

        Private m_Name As String
        Private m_Format As String

        Public ReadOnly Property Name As String
            Get
                Return m_Name
            End Get
        End Property
        Public ReadOnly Property Format As String
            Get
                Return m_Format
            End Get
        End Property

        Sub New(node As Xml.XmlNode)
            m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
            m_Format = XmlTools.GetAttributeValue("format", node, String.Empty)
        End Sub

    End Class

End Namespace
