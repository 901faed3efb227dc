' Lazily created shared monitor through which a reader finds the reading context of the scope open
' on the current thread, so that ChainReader can attach a nested reader under the reader already
' running.
Namespace ObjectRead
  ''' <summary>
  ''' Single instance manager for all object reading contexts. 
  ''' </summary>
  ''' <remarks></remarks>
  Public NotInheritable Class ObjectReadingContextInjectionMonitor
    Inherits Runtime.ConcurrentExecutionScopeMonitor

#Region "Singleton"

    Private Shared _Instance As ObjectReadingContextInjectionMonitor
    Private Shared _InstanceLock As New Object

    Public Shared ReadOnly Property Instance As ObjectReadingContextInjectionMonitor
      Get
        ' The lock keeps concurrent first calls from creating two instances.
        SyncLock _InstanceLock
          If _Instance Is Nothing Then
            _Instance = New ObjectReadingContextInjectionMonitor()
          End If

          Return _Instance
        End SyncLock
      End Get
    End Property

#End Region

#Region "Constructor - hidden"

    Private Sub New()
    End Sub

#End Region

#Region "Interface"

    Public Shared Function TryGetObjectReadingContext(ByRef context As ObjectReadingContext) As Boolean
      Dim scope As ObjectReadingContextInjectionScope = Nothing

      ' With no scope, context stays untouched and the caller starts a new reader tree.
      If Not Instance.TryGetCurrentThreadScope(scope) Then
        Return False
      Else
        context = scope.LastScope.Context
        Return True
      End If
    End Function

#End Region

  End Class

End Namespace
