' Declares the Help menu under ToolIds.PrincipleMenu with three button entries. Only HelpItem has
' toolbar flags and a shortcut (F1).
Imports Braretix.Scheduler.Resources
Imports Braretix.Scheduler.UI.Enums.Attributes


Namespace UI.Enums
    <Tool("", "Help", 28, ToolIds.Help, New ToolIds() {ToolIds.PrincipleMenu}, GetType(HelpMenu), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum HelpMenu
        <Tool(HelpMenu.HelpItem, "Help", 0, ToolIds.None, New ToolIds() {ToolIds.Help}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.Help), ToolbarButtons.FirstInGroup Or ToolbarButtons.ToolBar, Shortcut.F1)>
        HelpItem = 0
        ''' <summary>
        ''' Contents names its image with a literal string rather than NameOf, so the compiler does
        ''' not check it against SmallImages.
        ''' </summary>
        <Tool(HelpMenu.ContentItem, "Contents", 1, ToolIds.None, New ToolIds() {ToolIds.Help}, GetType(Drived.ButtonTool), "", New Boolean() {False}, "Contents", ToolbarButtons.None, Shortcut.None)>
        ContentItem = 1
        <Tool(HelpMenu.About, "About", 2, ToolIds.None, New ToolIds() {ToolIds.Help}, GetType(Drived.ButtonTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)>
        About = 2
    End Enum
End Namespace
