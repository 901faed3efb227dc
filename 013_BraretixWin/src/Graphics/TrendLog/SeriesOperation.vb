Namespace Graphics.TrendLog
''' <summary>
''' Operation enumerator for Series
''' </summary>
Public Enum SeriesOperation

    ''' <summary>
    ''' The Change Name operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.ChangeName, "Change Name...")>
    ChangeName

    ''' <summary>
    ''' The Change Color operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.ChangeColor, "Change Color...", False, True)>
    ChangeColor

    ''' <summary>
    ''' The Change Point Color operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.ChangePointColor, "Change Point Color...")>
    ChangePointColor

    ''' <summary>
    ''' The Change Point Pattern operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.ChangePointPattern, "Change Point Shape...")>
    ChangePointPattern

    ''' <summary>
    ''' The Change Line Pattern operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.ChangeLinePattern, "Change Dash Style...")>
    ChangeLinePattern

    ''' <summary>
    ''' The Change Line Style operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.ChangeLineStyle, "Change Line Style...")>
    ChangeLineStyle

    ''' <summary>
    ''' The Change All Series to Line Style operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.ChangeAllSeriesToLineStyle, "Change All the series to Line Style...")>
    ChangeAllSeriesToLineStyle

    ''' <summary>
    ''' The Change Maximum Point Count operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.ChangeMaximumCount, "Change Maximum Point Count...")>
    ChangeMaximumCount

    ''' <summary>
    ''' The Increase Thickness operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.IncreaseThickness, "Increase Thickness", False, True, System.Windows.Forms.Shortcut.CtrlI)>
    IncreaseThickness

    ''' <summary>
    ''' The Increase Thickness For All the series operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.IncreaseThicknessForAllSeries, "Increase Thickness For All The Series")>
    IncreaseThicknessForAllSeries

    ''' <summary>
    ''' The Change Line Weight operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.ChangeLineWeight, "Change Line Weight")>
    ChangeLineWeight

    ''' <summary>
    ''' The Change All the Series to Line Weight operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.ChangeAllSeriesToLineWeight, "Change All the Series to Line Weight")>
    ChangeAllSeriesToLineWeight

    ''' <summary>
    ''' The Reduce Thickness operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.ReduceThickness, "Reduce Thickness")>
    ReduceThickness

    ''' <summary>
    ''' The Reduce Thickness For All The Series operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.ReduceThicknessForAllSeries, "Reduce Thickness For All The Series", System.Windows.Forms.Shortcut.CtrlR)>
    ReduceThicknessForAllSeries


    ''' <summary>
    ''' The Clear operation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.Clear, "Clear", False, True)>
    Clear

    ''' <summary>
    ''' The Hide opearation
    ''' </summary>
    <EnumItemAttribute(SeriesOperation.Hide, "Hide", False, True)>
    Hide
End Enum

End Namespace
