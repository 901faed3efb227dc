' Base for steps run around a device send: subclasses implement Run over the compilation output
' and project, and the platform is fixed at construction.
Imports Braretix.Gpl.Model.Platforms

Namespace Compilation
    Public MustInherit Class SendTask
        Private m_Platform As Platform

        Public MustOverride Sub Run(ByVal output As CompilationOutput, ByVal project As Project)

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
