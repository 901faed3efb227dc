' Send task that OutputSender runs after the device send; its RunMode, OnSuccess by default,
' decides whether it still runs when the send failed.
Namespace Compilation
    Public MustInherit Class PostSendTask
        Inherits SendTask

        Private m_RunMode As PostTaskRunMode = PostTaskRunMode.OnSuccess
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
