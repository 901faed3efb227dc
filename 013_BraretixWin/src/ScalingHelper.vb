''' <summary>
''' Scales integer coordinates and sizes by a per-axis factor fixed at construction, rounding each
''' product to the nearest integer. X and Width use the factor's Width, while Y and Height use its
''' Height. ScalingReverseFactor holds the reciprocals for converting scaled values back.
''' </summary>
Public Class ScalingHelper

    Public ReadOnly Property ScalingFactor As SizeF
        Get
            Return m_ScalingFactor
        End Get
    End Property

    ''' <summary>
    ''' Each axis is inverted separately and a factor of exactly 1 is kept as is; a factor of 1.25
    ''' gives 0.8.
    ''' </summary>
    Public ReadOnly Property ScalingReverseFactor As SizeF
        Get
            Dim reverseFactorX = ScalingFactor.Width
            Dim reverseFactorY = ScalingFactor.Height

            If reverseFactorX <> 1 Then
                reverseFactorX = 1 / reverseFactorX
            End If

            If reverseFactorY <> 1 Then
                reverseFactorY = 1 / reverseFactorY
            End If

            Return New SizeF(reverseFactorX, reverseFactorY)
        End Get
    End Property

    Public Sub New(scalingFactor As SizeF)
        m_ScalingFactor = scalingFactor
    End Sub


    ''' <summary>
    ''' Math.Round rounds halves to even: 10 at a factor of 1.25 is 12.5, which becomes 12, while 14
    ''' at 1.25 is 17.5, which becomes 18.
    ''' </summary>
    Public Function ScaleX(value As Int32) As Int32
        Return CInt(Math.Round(value * ScalingFactor.Width))
    End Function

    Public Function ScaleY(value As Int32) As Int32
        Return CInt(Math.Round(value * ScalingFactor.Height))
    End Function

    Public Function ScaleWidth(value As Int32) As Int32
        Return CInt(Math.Round(value * ScalingFactor.Width))
    End Function

    Public Function ScaleHeight(value As Int32) As Int32
        Return CInt(Math.Round(value * ScalingFactor.Height))
    End Function

    Public Function ScalePoint(value As Point) As Point
        Return New Point(ScaleX(value.X), ScaleY(value.Y))
    End Function

    Public Function ScaleSize(value As Size) As Size
        Return New Size(ScaleWidth(value.Width), ScaleHeight(value.Height))
    End Function

   
    Private m_ScalingFactor As SizeF
End Class
