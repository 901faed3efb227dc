' Fixed color choices numbered 0 to 11 in declared order; Orange, being zero, is the default
' value.
Namespace Graphics.TrendLog
Public Enum SelectedColor
    Orange = 0
    GreenSeries1 = 1
    Lime = 2
    BlueSeries2 = 3
    GreenSeries2 = 4
    RedSeries2 = 5
    BlueSeries3 = 6
    GreenSeries3 = 7
    RedSeries3 = 8
    BlueSeries4 = 9
    GreenSeries4 = 10
    RedSeries4 = 11
End Enum

End Namespace
