' Base for build steps bound to one platform, fixed at construction and read-only; subclasses
' implement Run over the project, compiler and master drawing document, and return a Boolean.
Imports Braretix.Gpl.Model.Platforms

Namespace Compilation
    Public MustInherit Class BuildTask
        Private m_Platform As Platform

        Public MustOverride Function Run(ByVal project As Project, _
                             ByVal compiler As IProjectCompiler, ByVal masterDocument As IDrawingDocument) As Boolean

        Public ReadOnly Property Platform() As Platform
            Get
                Return m_Platform
            End Get
        End Property

        Protected Sub New(ByVal platform As Platform)
            m_Platform = platform
        End Sub
    End Class
End Namespace
