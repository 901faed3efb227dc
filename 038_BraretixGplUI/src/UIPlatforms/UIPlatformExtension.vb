' Base for platform-specific UI extensions: it keeps the UIPlatform it was built for and offers
' overridable hooks to create, unregister and update platform tools, which do nothing here unless
' a derived class overrides them.
Imports Braretix.Gpl.Model

Namespace UIPlatforms

    Public Class UIPlatformExtension

        Public Sub New(ByVal platform As UIPlatform)
            m_Platform = platform
        End Sub

        Public ReadOnly Property Platform() As UIPlatform
            Get
                Return m_Platform
            End Get
        End Property

        Public Overridable Sub CreatePlatformTools()
        End Sub

        Public Overridable Sub UnregisterAllPlatformTools()
        End Sub

        Public Overridable Sub UpdatePlatformTool(ByVal toolInfo As MenuToolInfo)
        End Sub


#Region "Data"

        Private m_Platform As UIPlatform

        ' Answer to object action query
        Private m_ObjectActions As New Dictionary(Of Type, ObjectActionInfo)

#End Region

    End Class
End Namespace
