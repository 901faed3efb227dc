' Ties a scope object to a RecursionMonitor for its lifetime: constructing it registers the scope
' with the monitor and disposing it unregisters it, so a Using block keeps it registered for
' exactly that block.
Namespace Runtime
Partial Public Class RecursionScope
Implements IDisposable

#Region " Properties "

   Private m_Monitor As RecursionMonitor
   Public ReadOnly Property Monitor As RecursionMonitor
      Get
         Return m_Monitor
      End Get
   End Property

#End Region

#Region " Constructors "

   Public Sub New(ByVal monitor As RecursionMonitor)
      MyBase.New()

      m_Monitor = monitor
      m_Monitor.RegisterScope(Me)
   End Sub

#End Region

#Region " IDisposable Interface "

   Public Sub Dispose() Implements IDisposable.Dispose
      If (m_Monitor IsNot Nothing) Then
         m_Monitor.UnregisterScope(Me)
         ' Clearing the reference makes any later Dispose call do nothing, so the scope is
         ' unregistered only once.
         m_Monitor = Nothing
      End If
   End Sub

#End Region

End Class
End Namespace
