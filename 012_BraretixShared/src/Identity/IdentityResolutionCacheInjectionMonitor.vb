' Single monitor for identity cache scopes. TryGetResolutionCache asks the base monitor for the
' scope on the current thread. It returns False when none is active. It hands back the cache of
' the first scope in the chain, so nested scopes share the outer scope's cache.
Imports Braretix.[Shared].Runtime

Namespace Identity
Public NotInheritable Class IdentityResolutionCacheInjectionMonitor
    Inherits ConcurrentExecutionScopeMonitor

#Region "Private members"
    Private Shared _Instance As IdentityResolutionCacheInjectionMonitor
    Private Shared _InstanceLock As New Object
#End Region

#Region "Public properties"
    Public Shared ReadOnly Property Instance As IdentityResolutionCacheInjectionMonitor
        Get
            SyncLock _InstanceLock
                ' Created lazily under the lock so concurrent first calls still get one instance.
                If _Instance Is Nothing Then _Instance = New IdentityResolutionCacheInjectionMonitor
                Return _Instance
            End SyncLock
        End Get
    End Property
#End Region

#Region "Ctor"
    Private Sub New()
        MyBase.New
    End Sub
#End Region

#Region "Public methods"
    Public Shared Function TryGetResolutionCache(ByRef resolutionCache As IdentityResolutionCache) As Boolean
        Dim cacheScope As IdentityResolutionCacheInjectionScope = Nothing
        If Not Instance.TryGetCurrentThreadScope(cacheScope) Then Return False

        ' The first scope's cache is used, not the innermost, so inner scopes do not start fresh
        ' caches.
        resolutionCache = cacheScope.FirstScope.ResolutionCache
        Return True
    End Function
#End Region
End Class
End Namespace
