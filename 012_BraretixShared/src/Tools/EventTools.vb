' Invokes each handler in a delegate's invocation list as an EventHandler(Of TArgs), catching
' exceptions per handler so one failure does not stop the rest, then rethrows all caught
' exceptions together.
Namespace Tools
    Public Class EventTools
        Public Shared Sub RaiseGuaranteedInvocationEvent(Of TArgs)(ByVal [event] As [Delegate], ByVal sender As Object, ByVal e As TArgs)
            If [event] Is Nothing Then
                Exit Sub
            End If

            Dim exceptions As New List(Of Exception)
            Dim delegates() As [Delegate] = [event].GetInvocationList()

            For Each d In delegates
                Dim handler As EventHandler(Of TArgs) = DirectCast(d, EventHandler(Of TArgs))

                Try
                    handler.Invoke(sender, e)
                Catch ex As Exception
                    exceptions.Add(ex)
                End Try
            Next

            ' A nonzero count converts to True, so this throws only once every handler has had its
            ' turn.
            If exceptions.Count Then
                Throw New AggregateException("Event handlers invocation failure", exceptions)
            End If
        End Sub
    End Class
End Namespace
