' Singleton scope monitor through which deserialization code finds a
' DeserializationStreamingContext injected by an enclosing scope. The Instance getter creates the
' single monitor lazily under a lock. TryGetDeserializationStreamingContext asks that monitor for
' the current scope and returns False when there is no scope or its context is Nothing; in those
' cases the ByRef argument is left untouched.
Namespace Serialization
  Public NotInheritable Class DeserializationStreamingContextInjectionMonitor
    Inherits Runtime.ConcurrentExecutionScopeMonitor

    Private Shared _Instance As DeserializationStreamingContextInjectionMonitor
    Private Shared _InstanceLock As New Object

    Public Shared ReadOnly Property Instance As DeserializationStreamingContextInjectionMonitor
      Get
        SyncLock _InstanceLock
          If (_Instance Is Nothing) Then
            _Instance = New DeserializationStreamingContextInjectionMonitor
          End If
          Return _Instance
        End SyncLock
      End Get
    End Property

    Private Sub New()
    End Sub


    Public Shared Function TryGetDeserializationStreamingContext(ByRef context As DeserializationStreamingContext) As Boolean
      Dim scope As DeserializationStreamingContextInjectionScope = Nothing
      If (Instance.TryGetCurrentThreadScope(scope) = False) Then
        Return False
      End If
      If (scope.Context Is Nothing) Then
        Return False
      Else
        context = scope.Context
        Return True
      End If
    End Function

  End Class
End Namespace
