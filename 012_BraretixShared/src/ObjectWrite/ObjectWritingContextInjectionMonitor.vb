' Singleton scope monitor that lets a starting writer find the context of a write already in
' progress on its thread. If there is none, the writer becomes the root of a new writer tree.
Imports Braretix.Shared.Runtime

Namespace ObjectWrite
    Public NotInheritable Class ObjectWritingContextInjectionMonitor
        Inherits ConcurrentExecutionScopeMonitor
        Private Shared _Instance As ObjectWritingContextInjectionMonitor
        Private Shared _InstanceLock As New Object

        Public Shared ReadOnly Property Instance As ObjectWritingContextInjectionMonitor
            Get
                ' The instance is created lazily under a lock, so concurrent first calls share one
                ' instance.
                SyncLock _InstanceLock
                    If _Instance Is Nothing Then
                        _Instance = New ObjectWritingContextInjectionMonitor
                    End If

                    Return _Instance
                End SyncLock
            End Get
        End Property

        Private Sub New()
            MyBase.New()
        End Sub

        Public Shared Function TryGetObjectWritingContext(ByRef context As ObjectWritingContext) As Boolean
            Dim scope As ObjectWritingContextInjectionScope = Nothing

            If Not Instance.TryGetCurrentThreadScope(scope) Then
                Return False
            Else
                ' The context comes from the scope's LastScope. When the thread has no scope,
                ' False is returned and context keeps the value passed in.
                context = scope.LastScope.Context
                Return True
            End If
        End Function
    End Class
End Namespace
