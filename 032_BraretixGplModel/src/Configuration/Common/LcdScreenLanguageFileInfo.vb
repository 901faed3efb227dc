' Immutable description of one language file: key, name, display name and content text, all fixed
' at construction and stored as given without checks. ToString returns Name, so anything that
' shows the object through its string form shows that name.
Namespace Configuration.Common
    Public Class LcdScreenLanguageFileInfo
        Public ReadOnly Property Key As String
            Get
                Return m_Key
            End Get
        End Property

        Private ReadOnly m_Key As String

        Public ReadOnly Property Name As String
            Get
                Return m_Name
            End Get
        End Property

        Private ReadOnly m_Name As String

        Public ReadOnly Property DisplayName As String
            Get
                Return m_DisplayName
            End Get
        End Property

        Private ReadOnly m_DisplayName As String

        Public ReadOnly Property Content As String
            Get
                Return m_Content
            End Get
        End Property

        Private ReadOnly m_Content As String

        Public Sub New(key As String, name As String, displayName As String, content As String)
            m_Key = key
            m_Name = name
            m_DisplayName = displayName
            m_Content = content
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class
End Namespace
