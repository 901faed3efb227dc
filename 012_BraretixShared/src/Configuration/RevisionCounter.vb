' Holds a UInteger revision number that starts at 0 unless given, and can be set, reset to 0, or
' raised by one through Increase. At UInteger.MaxValue, Increase either wraps to 0 or throws,
' depending on AllowAutomaticReset.
Namespace Configuration
    Public Class RevisionCounter
        Private m_Current As UInteger

        Public ReadOnly Property Current As UInteger
            Get
                Return m_Current
            End Get
        End Property

        ''' <summary>
        ''' Used as a flag by Increase, where any nonzero value turns on wrap-around.
        ''' </summary>
        Public Property AllowAutomaticReset As UInteger

        Public Sub New()
            Me.New(initialValue:=Nothing)
        End Sub

        Public Sub New(initialValue As UInteger)
            [Set](initialValue)
        End Sub

        Public Sub [Set](value As UInteger)
            m_Current = value
        End Sub

        Public Sub Reset()
            [Set](Nothing)
        End Sub

        Public Function Increase() As UInteger
            Dim result As UInteger = Nothing

            If AllowAutomaticReset Then
                If m_Current < UInteger.MaxValue Then
                    result = CUInt(m_Current + 1)
                Else
                    result = Nothing
                End If
            Else
                ' At MaxValue the widened sum no longer fits and CUInt throws, so the counter
                ' keeps its value and InvalidOperationException reaches the caller.
                Try
                    result = CUInt(m_Current + 1)
                Catch ex As Exception
                    Throw New InvalidOperationException("Maximum revision number reached", ex)
                End Try
            End If

            m_Current = result

            Return result
        End Function
    End Class
End Namespace
