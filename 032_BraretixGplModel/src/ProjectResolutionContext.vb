' Carries the project resolution mode and lets code read the mode set for the current thread.
' ProjectResolutionContextInjectionMonitor looks up the calling thread's scope through its shared
' Instance and takes the Context of that scope's LastScope. When the thread has no scope, it falls
' back to the shared Default context, which uses ExplictResolution.
' GetCurrentContextResolutionMode chains these calls to return only the mode.
Imports Braretix.Shared.Runtime

Public Class ProjectResolutionContext

    Private _ResolutionMode As ProjectResolutionMode
    ''' <summary>
    ''' Shared by every caller that has no scope; its mode cannot change, because it is set only in
    ''' the constructor.
    ''' </summary>
    Public Shared ReadOnly Property [Default] As ProjectResolutionContext = New ProjectResolutionContext(ProjectResolutionMode.ExplictResolution)

    Public ReadOnly Property ResolutionMode As ProjectResolutionMode
        Get
            Return Me._ResolutionMode
        End Get
    End Property

    Public Sub New(resolutionMode As ProjectResolutionMode)
        Me._ResolutionMode = resolutionMode
    End Sub

End Class

Public Class ProjectResolutionContextInjectionMonitor
    Inherits ConcurrentExecutionScopeMonitor
    Public Shared ReadOnly Property Instance As ProjectResolutionContextInjectionMonitor = New ProjectResolutionContextInjectionMonitor()

    ''' <summary>
    ''' When the thread has no scope, context is set to Nothing and the result is False.
    ''' </summary>
    Public Shared Function TryGetResolutionContext(ByRef context As ProjectResolutionContext) As Boolean
        Dim scope As ProjectResolutionContextInjectionScope = Nothing
        If Not ProjectResolutionContextInjectionMonitor.Instance.TryGetCurrentThreadScope(scope) Then
            context = Nothing
            Return False
        End If
        context = scope.LastScope.Context
        Return True
    End Function

    Public Shared Function GetResolutionContext() As ProjectResolutionContext
        Dim result As ProjectResolutionContext = Nothing
        If ProjectResolutionContextInjectionMonitor.TryGetResolutionContext(result) Then
            Return result
        Else
            Return ProjectResolutionContext.Default
        End If
    End Function

    Public Shared Function GetCurrentContextResolutionMode() As ProjectResolutionMode
        Return ProjectResolutionContextInjectionMonitor.GetResolutionContext().ResolutionMode
    End Function

End Class
