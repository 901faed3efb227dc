Namespace Graphics.TrendLog
''' <summary>
''' The representation mode of TrendLog
''' </summary>
Public Enum TrendLogViewMode

    ''' <summary>
    ''' Represent points in the live buffer
    ''' </summary>
    LivePoints

    ''' <summary>
    ''' Represent points from the datalogger
    ''' Historical points
    ''' </summary>
    PointsHistory

End Enum

End Namespace
