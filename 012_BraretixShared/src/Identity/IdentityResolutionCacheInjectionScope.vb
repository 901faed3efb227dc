' Scope that, while registered with the singleton monitor, makes its cache available to identity
' lookups. The constructor ties every scope to that monitor. The shadowed navigation properties
' retype the base scope links to this class, so callers can reach a linked scope's cache without
' casting. The cast assumes every scope in the chain is of this type.
Imports Braretix.[Shared].Runtime

Namespace Identity
Public Class IdentityResolutionCacheInjectionScope
    Inherits ConcurrentExecutionScope

#Region "Private members"
    Private _ResolutionCache As IdentityResolutionCache
#End Region

#Region "Public properties"
    Public ReadOnly Property ResolutionCache As IdentityResolutionCache
        Get
            Return _ResolutionCache
        End Get
    End Property

    ''' <summary>
    ''' This is the scope whose cache the monitor returns for all nested scopes.
    ''' </summary>
    Public Shadows ReadOnly Property FirstScope As IdentityResolutionCacheInjectionScope
        Get
            Return DirectCast(MyBase.FirstScope, IdentityResolutionCacheInjectionScope)
        End Get
    End Property

    Public Shadows ReadOnly Property LastScope As IdentityResolutionCacheInjectionScope
        Get
            Return DirectCast(MyBase.LastScope, IdentityResolutionCacheInjectionScope)
        End Get
    End Property

    Public Shadows ReadOnly Property PreviousScope As IdentityResolutionCacheInjectionScope
        Get
            Return DirectCast(MyBase.PreviousScope, IdentityResolutionCacheInjectionScope)
        End Get
    End Property

    Public Shadows ReadOnly Property NextScope As IdentityResolutionCacheInjectionScope
        Get
            Return DirectCast(MyBase.NextScope, IdentityResolutionCacheInjectionScope)
        End Get
    End Property
#End Region

#Region "Ctor"
    ''' <summary>
    ''' A Nothing cache is accepted; lookups then see an active scope but skip caching because the
    ''' helper checks for Nothing.
    ''' </summary>
    Public Sub New(resolutionCache As IdentityResolutionCache)
        MyBase.New(IdentityResolutionCacheInjectionMonitor.Instance)
        Me._ResolutionCache = resolutionCache
    End Sub
#End Region

End Class
End Namespace
