' Gives each thread access to a binding resolution cache through scope objects and one shared
' monitor. Creating a BindingResolutionCacheInjectionScope passes in the single monitor instance.
' Code elsewhere calls TryGetResolutionCache to get the cache of the FirstScope in the chain
' belonging to the calling thread. If that thread has no current scope, it gets False. The typed
' scope properties wrap the base chain links so callers do not have to cast.
Imports Braretix.Shared.Runtime

Namespace Configuration.IP2

    Public NotInheritable Class BindingResolutionCacheInjectionMonitor
        Inherits ConcurrentExecutionScopeMonitor

#Region "Singleton Implementation"

        Private Shared _Instance As BindingResolutionCacheInjectionMonitor
        Private Shared _InstanceLock As Object = New Object()

        ''' <summary>
        ''' Created lazily on first access. Every call takes the lock, so two threads racing on
        ''' first use still share one instance.
        ''' </summary>
        Public Shared ReadOnly Property Instance As BindingResolutionCacheInjectionMonitor
            Get
                SyncLock _InstanceLock
                    If _Instance Is Nothing Then
                        _Instance = New BindingResolutionCacheInjectionMonitor()
                    End If
                    Return _Instance
                End SyncLock
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Private, so the Instance property is the only way to get a monitor.
        ''' </summary>
        Private Sub New()
            MyBase.New()

        End Sub

        Public Shared Function TryGetResolutionCache(ByRef resolutionCache As BindingResolutionCache) As Boolean

            Dim scope As BindingResolutionCacheInjectionScope = Nothing

            ' On False, resolutionCache is left as the caller passed it.
            If Not Instance.TryGetCurrentThreadScope(scope) Then
                Return False
            End If

            ' Uses the cache of the first scope in the chain, not the current one. So when scopes
            ' are nested, the first scope's cache wins.
            resolutionCache = scope.FirstScope.ResolutionCache
            Return True
        End Function

    End Class

    Public Class BindingResolutionCacheInjectionScope
        Inherits ConcurrentExecutionScope

        ''' <summary>
        ''' Gets the binding resolution cache in this scope
        ''' </summary>
        Public ReadOnly Property ResolutionCache As BindingResolutionCache

        Public Sub New(ByVal resolutionCache As BindingResolutionCache)
            ' Every scope of this type is tied to the one monitor that TryGetResolutionCache
            ' queries.
            MyBase.New(BindingResolutionCacheInjectionMonitor.Instance)
            Me.ResolutionCache = resolutionCache
        End Sub

        Public Shadows ReadOnly Property FirstScope As BindingResolutionCacheInjectionScope
            Get
                ' DirectCast throws if the linked scope is not a
                ' BindingResolutionCacheInjectionScope; a Nothing link comes back as Nothing.
                Return DirectCast(MyBase.FirstScope, BindingResolutionCacheInjectionScope)
            End Get
        End Property

        Public Shadows ReadOnly Property LastScope As BindingResolutionCacheInjectionScope
            Get
                Return DirectCast(MyBase.LastScope, BindingResolutionCacheInjectionScope)
            End Get
        End Property

        Public Shadows ReadOnly Property PreviousScope As BindingResolutionCacheInjectionScope
            Get
                Return DirectCast(MyBase.PreviousScope, BindingResolutionCacheInjectionScope)
            End Get
        End Property

        Public Shadows ReadOnly Property NextScope As BindingResolutionCacheInjectionScope
            Get
                Return DirectCast(MyBase.NextScope, BindingResolutionCacheInjectionScope)
            End Get
        End Property

    End Class

End Namespace
