' Declares a two-entry menu as ToolIds.EffectiveDateRangeMenu. Its parent list holds only
' ToolIds.None, unlike menus such as FileMenu that hang beneath ToolIds.PrincipleMenu.
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace UI.Enums
    <Tool("", "Effective Date Range", 23, ToolIds.EffectiveDateRangeMenu, New ToolIds() {ToolIds.None}, GetType(EffectiveDateRangeMenu), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum EffectiveDateRangeMenu
        ''' <summary>
        ''' Both members are plain button tools with no image, toolbar flag or shortcut, and each
        ''' one uses its own enum member as its key.
        ''' </summary>
        <Tool(EffectiveDateRangeMenu.ThisEffectiveDateRange, "This Date Range", 0, ToolIds.None, New ToolIds() {ToolIds.EffectiveDateRangeMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        ThisEffectiveDateRange = 0
        <Tool(EffectiveDateRangeMenu.EffectiveDateRangeOfMonth, "Date Range of Month", 1, ToolIds.None, New ToolIds() {ToolIds.EffectiveDateRangeMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        EffectiveDateRangeOfMonth = 1
    End Enum
End Namespace
