' Carries one DeserializationStreamingContext for the given monitor, which passes to the base
' constructor; a Nothing context makes the monitor's lookup report False.
Namespace Serialization
  Public Class DeserializationStreamingContextInjectionScope
    Inherits Runtime.ConcurrentExecutionScope

    Private m_Context As DeserializationStreamingContext
    Public ReadOnly Property Context As DeserializationStreamingContext
      Get
        Return m_Context
      End Get
    End Property


    Public Sub New(monitor As DeserializationStreamingContextInjectionMonitor, context As DeserializationStreamingContext)
      MyBase.New(monitor)
      m_Context = context
    End Sub

  End Class
End Namespace
