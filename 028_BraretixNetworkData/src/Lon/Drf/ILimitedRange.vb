Namespace Lon.Drf

    ''' <summary>
    ''' A numeric type node with the limits of its type and limits set by the user.
    ''' </summary>
    Public Interface ILimitedRange

        ReadOnly Property TypeLimits() As Limit

        ReadOnly Property CustomLimits() As Limit

        ReadOnly Property AbsoluteMinimum() As Double

        ReadOnly Property AbsoluteMaximum() As Double

    End Interface

    ''' <summary>
    ''' A type node whose value is scaled from its raw value.
    ''' </summary>
    Public Interface IScalable

        ReadOnly Property Scale() As ScaleInfo

    End Interface

End Namespace
