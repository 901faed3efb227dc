Namespace Graphics.TrendLog
''' <summary>
''' Operation enumerator for Axis
''' </summary>
Public Enum AxisOperation

    ''' <summary>
    ''' The Change Name operation
    ''' </summary>
    <EnumItemAttribute(AxisOperation.ChangeName, "Change Name...")>
    ChangeName

    ''' <summary>
    ''' The Change Color operation
    ''' </summary>
    <EnumItemAttribute(AxisOperation.ChangeColor, "Change Color...", False, True)>
    ChangeColor

    ''' <summary>
    ''' The Change ValueRange operation
    ''' </summary>
    <EnumItemAttribute(AxisOperation.ChangeValueRange, "Change Value Range...")>
    ChangeValueRange

    ''' <summary>
    ''' The Change All Axis to Line Weight operation
    ''' </summary>
    <EnumItemAttribute(AxisOperation.ChangeAllAxisToLineWeight, "Change All Axis to Line Weight")>
    ChangeAllAxisToLineWeight

    ''' <summary>
    ''' The Increase Thickness operation
    ''' </summary>
    <EnumItemAttribute(AxisOperation.IncreaseThickness, "Increase Thickness")>
    IncreaseThickness

    ''' <summary>
    ''' The ReduceThickness operation
    ''' </summary>
    <EnumItemAttribute(AxisOperation.ReduceThickness, "Reduce Thickness")>
    ReduceThickness

    ''' <summary>
    ''' The Zoom In operation
    ''' </summary>
    <EnumItemAttribute(AxisOperation.ZoomIn, "Zoom In", False, True)>
    ZoomIn

    ''' <summary>
    ''' The Zoom Out operation
    ''' </summary>
    <EnumItemAttribute(AxisOperation.ZoomOut, "Zoom Out")>
    ZoomOut

    ''' <summary>
    ''' The Align operation
    ''' </summary>
    <EnumItemAttribute(AxisOperation.Align, "Align by Value")>
    Align
End Enum

End Namespace
