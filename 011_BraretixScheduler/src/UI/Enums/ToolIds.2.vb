' Numbers every tool id; None is -1, so implicit values start at 0, and the trailing comments
' record checkpoints.
Namespace UI.Enums
  Public Enum ToolIds
    None = -1

    PrincipleMenu

    File ' = 1
    Save
    Import

    Edit

    CopyFromTo

    'UI Click Events
    MonthViewMenu
    DayViewMenu
    ListViewMenu
    ''' <summary>
    ''' The value here is 9, the same number given in TimeViewMenu's Tool attribute; inserting a
    ''' member above shifts it.
    ''' </summary>
    TimeViewMenu

    'Static Context Menu
    StaticDay ' = 10
    StaticWeekDay
    StaticWeek
    StaticMonth
    StaticYear
    StaticYears

    'Options
    EditorType  ' = 16
    EditorMode
    Clear
    Remove
    Read
    Write
    ControlType
    EffectiveDateRangeMenu

    'Context Menu
    View    '= 24

    CurrentView
    Options
    Rename
    Help
    DayViewTimeScaling

  End Enum

End Namespace
