' Event data for a layout template change: it carries the owner together with the previous and the
' new DefaultLayoutTemplate, all fixed at construction and exposed read-only.
Imports Braretix.Gpl.Layout.Default.Views.Template

Namespace Views
Public Class LayoutTemplateChangedArgs
    Inherits EventArgs

#Region "Fields (bNOV)"

    Private m_NewTemplate As DefaultLayoutTemplate
    Private m_OldTemplate As DefaultLayoutTemplate
    Private m_Owner As Object

#End Region

#Region "Properties (bNOV)"

    Public ReadOnly Property OldTemplate() As Views.Template.DefaultLayoutTemplate
        Get
            Return Me.m_OldTemplate
        End Get
    End Property

    Public ReadOnly Property NewTemplate() As Views.Template.DefaultLayoutTemplate
        Get
            Return Me.m_NewTemplate
        End Get
    End Property

    Public ReadOnly Property Owner() As Object
        Get
            Return m_Owner
        End Get
    End Property

#End Region

#Region "Construction (bNOV)"

    ''' <summary>
    ''' Values are stored as given, with no checks. Handlers must therefore allow for Nothing in any
    ''' of them.
    ''' </summary>
    Public Sub New(ByVal owner As Object, ByVal oldTemplate As DefaultLayoutTemplate, ByVal newTemplate As DefaultLayoutTemplate)
        m_Owner = owner
        m_OldTemplate = oldTemplate
        m_NewTemplate = newTemplate
    End Sub

#End Region

End Class
End Namespace
