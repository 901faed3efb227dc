Namespace Graphics.TrendLog
Public Enum SeriesLineWeight

    <EnumItemAttribute(SeriesLineWeight.Dot75Point, "1")>
    Dot75Point = 1

    <EnumItemAttribute(SeriesLineWeight.OneDot50Point, "2")>
    OneDot50Point = 2

    <EnumItemAttribute(SeriesLineWeight.TwoDot25Point, "3")>
    TwoDot25Point = 3

    <EnumItemAttribute(SeriesLineWeight.ThreePoint, "4")>
    ThreePoint = 4

    <EnumItemAttribute(SeriesLineWeight.ThreeDot75Point, "5")>
    ThreeDot75Point = 5

    <EnumItemAttribute(SeriesLineWeight.FourDot50Point, "6")>
    FourDot50Point = 6

    <EnumItemAttribute(SeriesLineWeight.FiveDot25Point, "7")>
    FiveDot25Point = 7

    <EnumItemAttribute(SeriesLineWeight.SixPoint, "8")>
    SixPoint = 8

    <EnumItemAttribute(SeriesLineWeight.SixDot75Point, "9")>
    SixDot75Point = 9

    <EnumItemAttribute(SeriesLineWeight.SevenDot50Point, "10")>
    SevenDot50Point = 10

    ''' <summary>
    ''' Value 11 has no point size in its name; its label "&gt;10..." follows the ten numbered
    ''' steps.
    ''' </summary>
    <EnumItemAttribute(SeriesLineWeight.MorePoint, ">10...")>
    MorePoint = 11

End Enum

End Namespace
