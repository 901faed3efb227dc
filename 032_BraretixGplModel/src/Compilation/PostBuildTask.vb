' Build task variant that carries a settable run mode; it defaults to Always, unlike PostSendTask,
' whose default is OnSuccess.
Namespace Compilation
    Public MustInherit Class PostBuildTask
        Inherits BuildTask

        Private m_RunMode As PostTaskRunMode = PostTaskRunMode.Always
        Public Property RunMode() As PostTaskRunMode
            Get
                Return m_RunMode
            End Get
            Set(ByVal value As PostTaskRunMode)
                m_RunMode = value
            End Set
        End Property

        Protected Sub New(ByVal platform As Platforms.Platform)
            MyBase.New(platform)
        End Sub
    End Class
End Namespace
