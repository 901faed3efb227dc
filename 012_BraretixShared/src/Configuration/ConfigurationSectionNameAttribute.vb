' Class attribute that holds a section name path string, stored unchanged by the constructor and
' read back through SectionNamePath.
Namespace Configuration
    <AttributeUsage(AttributeTargets.Class)>
    Public Class ConfigurationSectionNameAttribute
        Inherits Attribute

        Private m_SectionNamePath As String
        Public ReadOnly Property SectionNamePath As String
            Get
                Return m_SectionNamePath
            End Get
        End Property

        Public Sub New(sectionNamePath As String)
            m_SectionNamePath = sectionNamePath
        End Sub
    End Class
End Namespace
