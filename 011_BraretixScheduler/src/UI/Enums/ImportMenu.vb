' Defines the Import submenu, registered as ToolIds.Import beneath ToolIds.File. Its five button
' entries all carry the ToolBar flag, and ImportFromDatabase is the only one that also carries
' FirstInGroup.
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.Resources


Namespace UI.Enums
    ''' <summary>
    ''' The enum-level image is the literal "Import", which the compiler does not check, while every
    ''' member names its image through NameOf(SmallImages...).
    ''' </summary>
    <Tool("", "Import", 3, ToolIds.Import, New ToolIds() {ToolIds.File}, GetType(ImportMenu), "", New Boolean() {False}, "Import", ToolbarButtons.None, Shortcut.None)>
    Public Enum ImportMenu
        <Tool(ImportMenu.ImportFromDatabase, "Import From Database", 0, ToolIds.None, New ToolIds() {ToolIds.Import}, GetType(Drived.ButtonTool), "", New Boolean() {True}, NameOf(SmallImages.ImportFromDatabase), ToolbarButtons.FirstInGroup Or ToolbarButtons.ToolBar, Shortcut.None)>
        ImportFromDatabase = 0
        <Tool(ImportMenu.ImportFromDevice, "Import From Device", 1, ToolIds.None, New ToolIds() {ToolIds.Import}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.ImportFromDevice), ToolbarButtons.ToolBar, Shortcut.None)>
        ImportFromDevice = 1
        <Tool(ImportMenu.ImportFromFile, "Import From File...", 2, ToolIds.None, New ToolIds() {ToolIds.Import}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.ImportFromFile), ToolbarButtons.ToolBar, Shortcut.None)>
        ImportFromFile = 2
        ''' <summary>
        ''' ImportFromSchedule (3) and ImportFromCalendar (4) are the keys that CopyMenu passes for
        ''' its two Copy From entries, and both enums give those entries the same captions.
        ''' </summary>
        <Tool(ImportMenu.ImportFromSchedule, "Copy From Schedule...", 3, ToolIds.None, New ToolIds() {ToolIds.Import}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.ImportFromSchedule), ToolbarButtons.ToolBar, Shortcut.None)>
        ImportFromSchedule = 3
        <Tool(ImportMenu.ImportFromCalendar, "Copy From Calendar...", 4, ToolIds.None, New ToolIds() {ToolIds.Import}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.ImportFromSchedule), ToolbarButtons.ToolBar, Shortcut.None)>
        ImportFromCalendar = 4
    End Enum
End Namespace
