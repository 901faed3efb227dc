' Event data carrying one scene to handlers; the scene is set once in the constructor and then
' read-only.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Configuration.Common

    Public Class SmartVueSceneEventArgs
        Inherits EventArgs

        Private m_Scene As SmartVueScene


        Public ReadOnly Property Scene As SmartVueScene
            Get
                Return Me.m_Scene
            End Get
        End Property


        Public Sub New(ByVal scene As SmartVueScene)
            Me.m_Scene = scene
        End Sub
    End Class
End Namespace
