' Lets code running inside a scope reach a shared
' GfxServiceDeviceConfigurationReferenceInfoResolutionCache without passing it through parameters.
' Creating a GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionScope with a cache
' ties that scope to the singleton monitor. TryGetResolutionCache then asks the monitor for the
' calling thread's scope and returns the cache held by that scope's FirstScope. The cache itself
' is a list of reference infos, each pairing an id with a list of reference paths.
Imports Braretix.Shared.Runtime

Namespace Platforms.IP2.Rest
  Public Class GfxServiceDeviceConfigurationReferenceInfo
    Public ReadOnly Property Id As String

    Public ReadOnly Property ReferencePaths As New List(Of String)

    Public Sub New(id As String)
      _Id = id
    End Sub
  End Class

  Public Class GfxServiceDeviceConfigurationReferenceInfoResolutionCache
    Public ReadOnly Property GfxConfigurations As New List(Of GfxServiceDeviceConfigurationReferenceInfo)
  End Class

  Public NotInheritable Class GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionMonitor
    Inherits ConcurrentExecutionScopeMonitor

#Region "Singleton pattern implementation"
    Private Shared _Instance As GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionMonitor
    Private Shared _InstanceLock As New Object()

    ''' <summary>
    ''' Created lazily on first access; the lock makes concurrent first calls share one instance,
    ''' and each injection scope passes that instance to its base constructor.
    ''' </summary>
    Public Shared ReadOnly Property Instance As GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionMonitor
      Get
        SyncLock _InstanceLock
          If _Instance Is Nothing Then
            _Instance = New GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionMonitor()
          End If
          Return _Instance
        End SyncLock
      End Get
    End Property

    ''' <summary>
    ''' Constructor is made private to prevent direct instanciation (singleton pattern)
    ''' </summary>
    Private Sub New()
    End Sub
#End Region

    ''' <summary>
    ''' Finds the calling thread's scope through the base monitor and returns the cache of that
    ''' scope's FirstScope, not the cache of the scope itself. On False, resolutionCache is left
    ''' untouched.
    ''' </summary>
    Public Shared Function TryGetResolutionCache(ByRef resolutionCache As GfxServiceDeviceConfigurationReferenceInfoResolutionCache) As Boolean
      Dim scope As GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionScope = Nothing
      If Not Instance.TryGetCurrentThreadScope(scope) Then
        Return False
      End If

      resolutionCache = scope.FirstScope.ResolutionCache
      Return True
    End Function
  End Class

  Public Class GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionScope
    Inherits ConcurrentExecutionScope

    Public Sub New(resolutionCache As GfxServiceDeviceConfigurationReferenceInfoResolutionCache)
      ' Binds the scope to the singleton monitor, which is where TryGetResolutionCache later looks
      ' for it.
      MyBase.New(GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionMonitor.Instance)

      _ResolutionCache = resolutionCache
    End Sub

    Public ReadOnly Property ResolutionCache As GfxServiceDeviceConfigurationReferenceInfoResolutionCache

    ''' <summary>
    ''' These Shadows properties only cast the base class's scope links to this type, so callers can
    ''' reach ResolutionCache without casting.
    ''' </summary>
    Public Shadows ReadOnly Property FirstScope As GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionScope
      Get
        Return CType(MyBase.FirstScope, GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionScope)
      End Get
    End Property

    Public Shadows ReadOnly Property LastScope As GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionScope
      Get
        Return CType(MyBase.LastScope, GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionScope)
      End Get
    End Property

    Public Shadows ReadOnly Property PreviousScope As GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionScope
      Get
        Return CType(MyBase.PreviousScope, GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionScope)
      End Get
    End Property

    Public Shadows ReadOnly Property NextScope As GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionScope
      Get
        Return CType(MyBase.NextScope, GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionScope)
      End Get
    End Property
  End Class
End Namespace
