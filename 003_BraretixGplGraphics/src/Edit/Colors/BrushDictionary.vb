' Caches one brush per color so repeated requests reuse the same object. The color manager's
' lookup by arbitrary color fills this cache, and that manager's Dispose empties it, releasing
' every brush together.
Namespace Edit.Colors
    Public Class BrushDictionary
        Inherits System.Collections.Generic.Dictionary(Of System.Drawing.Color, System.Drawing.Brush)
        Implements IDisposable

        Private m_Disposed As Boolean

        Sub New()
            MyBase.New()

            Me.m_Disposed = False
        End Sub

        Private Property Disposed() As Boolean
            Get
                Return Me.m_Disposed
            End Get
            Set(ByVal Value As Boolean)
                Me.m_Disposed = Value
            End Set
        End Property

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub


        ''' <summary>
        ''' Disposes every cached brush and clears the map only on the first call with disposing
        ''' True. After that, the flag makes any further call do nothing.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me.Disposed Then
                If disposing Then
                    For Each item As System.Drawing.Brush In Me.Values
                        item.Dispose()
                    Next
                    Me.Clear()
                End If
            End If
            Me.Disposed = True
        End Sub

    End Class
End Namespace
