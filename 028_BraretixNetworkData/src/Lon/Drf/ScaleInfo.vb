' Holds three integer factors and converts between stored integers and scaled values. The forward
' direction adds C, multiplies by A, optionally rounds, then multiplies by 10^B; the reverse
' direction divides by A·10^B and subtracts C. Instances have no setters, so nodes can share one.
Namespace Lon.Drf
    Public Class ScaleInfo
        Private m_ScaleA As Integer
        Private m_ScaleB As Integer
        Private m_ScaleC As Integer

        Public ReadOnly Property ScaleA() As Integer
            Get
                Return m_ScaleA
            End Get
        End Property

        Public ReadOnly Property ScaleB() As Integer
            Get
                Return m_ScaleB
            End Get
        End Property

        Public ReadOnly Property ScaleC() As Integer
            Get
                Return m_ScaleC
            End Get
        End Property

        Public Sub New(ByVal scaleA As Integer, ByVal scaleB As Integer, ByVal scaleC As Integer)
            m_ScaleA = scaleA
            m_ScaleB = scaleB
            m_ScaleC = scaleC
        End Sub

        Public Shared Function ApplyScaleToValue(ByVal value As Double, ByVal scale As ScaleInfo, ByVal truncate As Boolean) As Double
            Dim returnedValue = value
            ' Example with A = 2, B = 0, C = 10: raw 5 gives (5 + 10) * 2 = 30, and
            ' ApplyReverseScaleToValue gives 30 / (2 * 1) - 10 = 5.
            returnedValue += scale.ScaleC
            returnedValue *= scale.ScaleA
            If truncate Then
                ' Rounding sends halves to even (2.5 gives 2) and happens before the power of ten
                ' is applied.
                returnedValue = CLng(Math.Round(returnedValue)) And &HFFFFFFFF
            End If
            returnedValue *= Math.Pow(10, scale.ScaleB)


            Return returnedValue
        End Function

        Public Shared Function ApplyReverseScaleToValue(ByVal value As Double, ByVal scale As ScaleInfo) As Double
            Return -scale.ScaleC + value / (scale.ScaleA * Math.Pow(10, scale.ScaleB))
        End Function

    End Class

End Namespace
