' Pairs a ProjectResolutionContext with a scope from the shared execution-scope base, and
' re-exposes the base chain links (first, last, previous, next) typed as this class so that
' callers reach neighbouring contexts without casting.
Imports Braretix.Shared.Runtime

Public Class ProjectResolutionContextInjectionScope
    Inherits ConcurrentExecutionScope

    Public ReadOnly Property Context As ProjectResolutionContext

    ''' <summary>
    ''' Each chain accessor uses DirectCast, so a linked scope of another type throws
    ''' InvalidCastException, while an absent link comes back as Nothing.
    ''' </summary>
    Public Overloads ReadOnly Property FirstScope As ProjectResolutionContextInjectionScope
        Get
            Return DirectCast(MyBase.FirstScope, ProjectResolutionContextInjectionScope)
        End Get
    End Property

    Public Overloads ReadOnly Property LastScope As ProjectResolutionContextInjectionScope
        Get
            Return DirectCast(MyBase.LastScope, ProjectResolutionContextInjectionScope)
        End Get
    End Property

    Public Overloads ReadOnly Property PreviousScope As ProjectResolutionContextInjectionScope
        Get
            Return DirectCast(MyBase.PreviousScope, ProjectResolutionContextInjectionScope)
        End Get
    End Property

    Public Overloads ReadOnly Property [NextScope] As ProjectResolutionContextInjectionScope
        Get
            Return DirectCast(MyBase.NextScope, ProjectResolutionContextInjectionScope)
        End Get
    End Property

    Public Sub New(ByVal context As ProjectResolutionContext)
        ' Every instance hands the base the same shared monitor instance.
        MyBase.New(ProjectResolutionContextInjectionMonitor.Instance)
        Me.Context = context
    End Sub

End Class
