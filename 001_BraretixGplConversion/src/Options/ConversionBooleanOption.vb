' Extends the shared boolean option with a Usage string, read from the "usage" attribute of the
' same XML node that the base class is built from.
Imports System.Xml

Namespace Options
Public Class ConversionBooleanOption
    Inherits Braretix.Shared.Rules.BooleanOption

    Public Sub New(ByVal owner As Object, ByVal xmlNode As XmlNode)
        MyBase.New(owner, xmlNode)

        Usage = Braretix.Shared.Xml.XmlTools.GetAttributeValue("usage", xmlNode)

    End Sub

    Private m_Usage As String = String.Empty

    Public Property Usage As String
        Get
            Return m_Usage
        End Get
        Protected Set(value As String)
            ' The setter is protected, so after construction only this class or a subclass can
            ' change Usage.
            m_Usage = value
        End Set
    End Property

End Class
End Namespace
