' An XmlDocument that carries an XmlTypeNameResolver alongside its content.
Imports System.Xml

Namespace Properties
    Public Class NameResolutionXmlDocument
        Inherits XmlDocument

        Private m_NameResolver As New XmlTypeNameResolver

        Public Property NameResolver() As XmlTypeNameResolver
            Get
                Return m_NameResolver
            End Get
            Set(value As XmlTypeNameResolver)
                m_NameResolver = value
                ' Assigning Nothing installs a new default resolver, so the property never returns
                ' Nothing.
                If m_NameResolver Is Nothing Then
                    m_NameResolver = New XmlTypeNameResolver
                End If
            End Set
        End Property

    End Class
End Namespace
