' Names the trend log's actions and views as consecutive values from zero, Legend through
' LiveTrendLog, so inserting or reordering members shifts every later value.
Namespace Graphics.TrendLog
Public Enum ActionIcon

    Legend

    Range

    Pause

    Color

    LinePattern

    UsePointPattern

    PointPattern

    Scrollbar

    Style

    Clear

    Export

    InitialView

    NextView

    PreviousView

    Configuration

    Setting

    LineWeight

    Rename

    Setpoint

    ZoomInVertical

    ZoomOutVertical

    ZoomInHorizontal

    ZoomOutHorizontal

    ImportConfig

    ExportConfig

    PidLogo

    TrenLogLogo

    Align

    Hide

    LiveTrendLog


End Enum

End Namespace
