Namespace Graphics.TrendLog
''' <summary>
''' Operation enumerator for Graph
''' </summary>
Public Enum BackgroundOperation

    ''' <summary>
    ''' The View Operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.PreviousView, "Previous View", System.Windows.Forms.Shortcut.CtrlM)>
    PreviousView

    ''' <summary>
    ''' The View Operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.NextView, "Next View", System.Windows.Forms.Shortcut.CtrlN)>
    NextView

    ''' <summary>
    ''' The Import Config operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ImportConfig, "Import Configuration...", False, True)>
    ImportConfig

    ''' <summary>
    ''' The Export Config operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ExportConfig, "Export Configuration...")>
    ExportConfig

    ''' <summary>
    ''' The Initial View Operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.InitialView, "Initial View", System.Windows.Forms.Shortcut.CtrlW)>
    InitialView

    ''' <summary>
    ''' The Change BackColor to White operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ChangeColorToWhite, "Change BackColor to White", False, True)>
    ChangeColorToWhite

    ''' <summary>
    ''' The Change BackColor to Black operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ChangeColorToBlack, "Change BackColor to Black")>
    ChangeColorToBlack

    ''' <summary>
    ''' The Change BackColor operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ChangeColor, "Change BackColor...")>
    ChangeColor

    ''' <summary>
    ''' The Change Mouse Color operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ChangeMouseColor, "Change Mouse Color...")>
    ChangeMouseColor

    ''' <summary>
    ''' The Change LineColor operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ChangeLineColor, "Change Line Color...")>
    ChangeLineColor

    ''' <summary>
    ''' The Change Invalid Point Display Mode operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ChangeInvalidPointDisplayMode, "Change Invalid Point Display Mode...")>
    ChangeInvalidPointDisplayMode

    ''' <summary>
    ''' The ChangeMaximumCount operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ChangeMaximumCount, "Change Maximum Count...")>
    ChangeMaximumCount

    ''' <summary>
    ''' The Pause operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.Pause, "Pause", True, True, System.Windows.Forms.Shortcut.CtrlP)>
    Pause

    ''' <summary>
    ''' The Auto Range operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.AutoRange, "Auto Range", True)>
    AutoRange

    ''' <summary>
    ''' The Auto Align Axis Operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.AutoAlignAxis, "Axis Auto Aigned", False, True, System.Windows.Forms.Shortcut.CtrlA)>
    AutoAlignAxis

    ''' <summary>
    ''' The Show Legend operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ShowLegend, "Show Legend", True, System.Windows.Forms.Shortcut.CtrlL)>
    ShowLegend

    ''' <summary>
    ''' The Show Series Point operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ShowSeriesPoint, "Show Series Points", True, System.Windows.Forms.Shortcut.CtrlS)>
    ShowSeriesPoint

    ''' <summary>
    ''' The Show Scrollbar Only When Mouse Enters
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ShowScrollbarOnlyWhenMouseEnter, "Show Scrollbar Only When Mouse Enters", True)>
    ShowScrollbarOnlyWhenMouseEnter

    ''' <summary>
    ''' The Show Multiple Horizontal Axes
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ShowMultipleHorizontalAxes, "Show Multiple Horizontal Axes", True)>
    ShowMultipleHorizontalAxes

    ''' <summary>
    ''' The Show Multiple Vertical Axes
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ShowMultipleVerticalAxes, "Show Multiple Vertical Axes", True)>
    ShowMultipleVerticalAxes

    ''' <summary>
    ''' The Zoom In (Vertical) operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ZoomInVertical, "Zoom In (Vertical)", True, True, System.Windows.Forms.Shortcut.CtrlT)>
    ZoomInVertical

    ''' <summary>
    ''' The Zoom Out (Vertical) operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ZoomOutVertical, "Zoom Out (Vertical)", True, True, System.Windows.Forms.Shortcut.CtrlU)>
    ZoomOutVertical

    ''' <summary>
    ''' The Zoom In (Horizontal) operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ZoomInHorizontal, "Zoom In (Horizontal)", True, True, System.Windows.Forms.Shortcut.CtrlG)>
    ZoomInHorizontal

    ''' <summary>
    ''' The Zoom Out (Horizontal) operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ZoomOutHorizontal, "Zoom Out (Horizontal)", True, True, System.Windows.Forms.Shortcut.CtrlJ)>
    ZoomOutHorizontal

    ''' <summary>
    ''' The Clear data operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ClearData, "Clear All The Series Data", False, True)>
    ClearData

    ''' <summary>
    ''' The Export data operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ExportData, "Export Data", False, True)>
    ExportData

    ''' <summary>
    ''' The Reload data operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ReloadData, "Reload")>
    ReloadData

    ''' <summary>
    ''' The Auto Size Time operation (the PID trend window's settings menu)
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.AutoSizeTime, "Auto Size Time", True, True)>
    AutoSizeTime

    ''' <summary>
    ''' The Auto Scroll X operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.AutoScrollX, "Auto Scroll X", True)>
    AutoScrollX

    ''' <summary>
    ''' The Show Maximum Value operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ShowMaximumValue, "Show Maximum Value", True)>
    ShowMaximumValue

    ''' <summary>
    ''' The Show Minimum Value operation
    ''' </summary>
    <EnumItemAttribute(BackgroundOperation.ShowMinimumValue, "Show Minimum Value", True)>
    ShowMinimumValue
End Enum

End Namespace
