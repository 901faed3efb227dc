' Keeps a list of links. Adding skips duplicates, removing an absent link does nothing, and
' disposal disposes every contained link.
Namespace Shapes.Ports
    Public Class LinkCollection
        Inherits List(Of Link)
        Implements IDisposable

        Private m_DisposedValue As Boolean = False

        ''' <summary>
        ''' Links are disposed and the list emptied only on the first call with disposing True. The
        ''' flag is set even when disposing is False, so every later call does nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not m_DisposedValue Then
                If disposing Then
                    For Each l In Me
                        l.Dispose()
                    Next
                    Clear()
                End If
            End If
            m_DisposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Sub AddLink(ByVal value As Link)
            If Not Contains(value) Then Add(value)
        End Sub

        Public Sub RemoveLink(ByVal value As Link)
            If Contains(value) Then Remove(value)
        End Sub
    End Class
End Namespace
