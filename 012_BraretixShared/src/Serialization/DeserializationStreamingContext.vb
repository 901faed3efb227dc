Namespace Serialization
  ''' <summary>
  ''' Passed as the additional context of a StreamingContext while an object graph is
  ''' deserialized. Objects register callbacks that run once the whole graph is rebuilt.
  ''' </summary>
  Public Class DeserializationStreamingContext

    Private m_Callbacks As New List(Of Action(Of DeserializationStreamingContext))

    Public Sub New()
    End Sub

    Public Sub RegisterDeserializationProcessCompletedCallback(ByVal callback As Action(Of DeserializationStreamingContext))
      m_Callbacks.Add(callback)
    End Sub

    ''' <summary>
    ''' Runs the callbacks in registration order; callbacks registered while they run are run too.
    ''' Each callback runs once.
    ''' </summary>
    Public Sub NotifyDeserializationProcessCompleted()
      Dim index As Integer = 0
      While index < m_Callbacks.Count
        m_Callbacks(index).Invoke(Me)
        index += 1
      End While
      m_Callbacks.Clear()
    End Sub

  End Class
End Namespace
