Option Strict On
Option Explicit On

Namespace Lon.Xif

    ''' <summary>
    ''' Defined the direction of a message tag.
    ''' </summary>
    Public Enum MessageTagDirection
        Input = 0
        ''' <summary>
        ''' Output is 1, the constant held by MessageTagConfiguration.Direction.
        ''' </summary>
        Output
    End Enum

End Namespace
