' Exposes a device configuration context to code that runs inside a scope of this type, with no
' need to pass it along. Constructing a DeviceConfigurationContextInjectionScope hands the single
' monitor instance to the base scope class. TryGetConfigurationContext asks that monitor for the
' calling thread's scope and reads the Context of the last scope in its chain. The navigation
' properties shadow the base ones only to cast them to this scope type.
Imports Braretix.Shared.Runtime

Namespace Configuration

  Public NotInheritable Class DeviceConfigurationContextInjectionMonitor
    Inherits ConcurrentExecutionScopeMonitor

#Region "Singleton"

    Private Shared _Instance As DeviceConfigurationContextInjectionMonitor
    Private Shared _InstanceLock As New Object()

    Public Shared ReadOnly Property Instance As DeviceConfigurationContextInjectionMonitor
      Get

        ' The lock makes the lazy creation happen once even when several threads first read
        ' Instance together, so every scope and every lookup share one monitor.
        SyncLock _InstanceLock
          If _Instance Is Nothing Then
            _Instance = New DeviceConfigurationContextInjectionMonitor()
          End If

          Return _Instance
        End SyncLock

      End Get
    End Property

    Private Sub New()
      'Nothing to do
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' On False the ByRef context is left untouched, so callers must test the result before using
    ''' it.
    ''' </summary>
    Public Shared Function TryGetConfigurationContext(ByRef context As DeviceConfigurationContext) As Boolean

      Dim lScope As DeviceConfigurationContextInjectionScope = Nothing

      If Instance.TryGetCurrentThreadScope(lScope) Then
        context = lScope.LastScope.Context
        Return True
      End If

      Return False
    End Function

#End Region

  End Class

  Public Class DeviceConfigurationContextInjectionScope
    Inherits ConcurrentExecutionScope

#Region "Properties"

    Public ReadOnly Property Context As DeviceConfigurationContext

    Public Shadows ReadOnly Property FirstScope As DeviceConfigurationContextInjectionScope
      Get
        ' DirectCast throws, rather than returning Nothing, if the base scope is of another type.
        Return DirectCast(MyBase.FirstScope, DeviceConfigurationContextInjectionScope)
      End Get

    End Property

    Public Shadows ReadOnly Property LastScope As DeviceConfigurationContextInjectionScope
      Get
        Return DirectCast(MyBase.LastScope, DeviceConfigurationContextInjectionScope)
      End Get
    End Property

    Public Shadows ReadOnly Property PreviousScope As DeviceConfigurationContextInjectionScope
      Get
        Return DirectCast(MyBase.PreviousScope, DeviceConfigurationContextInjectionScope)
      End Get
    End Property

    Public Shadows ReadOnly Property NextScope As DeviceConfigurationContextInjectionScope
      Get
        Return DirectCast(MyBase.NextScope, DeviceConfigurationContextInjectionScope)
      End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(context As DeviceConfigurationContext)
      ' Passing the shared instance ties each scope to the same monitor that
      ' TryGetConfigurationContext queries.
      MyBase.New(DeviceConfigurationContextInjectionMonitor.Instance)
      Me.Context = context
    End Sub

#End Region

  End Class
End Namespace
