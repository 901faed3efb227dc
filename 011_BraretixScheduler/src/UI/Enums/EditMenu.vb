' Defines the Edit menu under ToolIds.PrincipleMenu and supplies the keys that DayViewMenu and
' ListViewMenu reuse for their New, Copy, Paste and Delete entries. Each member's attribute also
' carries an image name, ToolbarButtons flags and a Shortcut value.
Imports Braretix.Scheduler.Resources
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace UI.Enums
    ''' <summary>
    ''' The image argument here is Nothing, whereas every other Tool attribute in these enums passes
    ''' a string. Code reading that argument has to accept Nothing as well as an empty string.
    ''' </summary>
    <Tool("", "Edit Menu", 4, ToolIds.Edit, New ToolIds() {ToolIds.PrincipleMenu}, GetType(EditMenu), "", New Boolean() {False}, Nothing, ToolbarButtons.None, Shortcut.None)>
    Public Enum EditMenu
        ''' <summary>
        ''' FirstInGroup Or ToolBar combines two ToolbarButtons flags. NewItem, RenameItem and Copy
        ''' carry both flags, Paste and Delete carry only ToolBar, and ChangeType and EditEnum carry
        ''' None.
        ''' </summary>
        <Tool(EditMenu.NewItem, "New Event", 0, ToolIds.None, New ToolIds() {ToolIds.Edit}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.CalendarAdd), ToolbarButtons.FirstInGroup Or ToolbarButtons.ToolBar, Shortcut.CtrlN)>
        NewItem = 0
        <Tool(EditMenu.RenameItem, "Rename...", 1, ToolIds.None, New ToolIds() {ToolIds.Edit}, GetType(Drived.ButtonTool), "", New Boolean() {True}, NameOf(SmallImages.Rename), ToolbarButtons.FirstInGroup Or ToolbarButtons.ToolBar, Shortcut.CtrlR)>
        RenameItem = 1
        <Tool(EditMenu.ChangeType, "Change Schedule Type...", 2, ToolIds.None, New ToolIds() {ToolIds.Edit}, GetType(Drived.ButtonTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)>
        ChangeType = 2
        <Tool(EditMenu.EditEnum, "Edit Enumeration...", 3, ToolIds.None, New ToolIds() {ToolIds.Edit}, GetType(Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        EditEnum = 3
        <Tool(EditMenu.Copy, "Copy", 4, ToolIds.None, New ToolIds() {ToolIds.Edit}, GetType(Drived.ButtonTool), "", New Boolean() {True}, NameOf(SmallImages.Copy), ToolbarButtons.FirstInGroup Or ToolbarButtons.ToolBar, Shortcut.CtrlC)>
        Copy = 4
        <Tool(EditMenu.Paste, "Paste", 5, ToolIds.None, New ToolIds() {ToolIds.Edit}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.Paste), ToolbarButtons.ToolBar, Shortcut.CtrlV)>
        Paste = 5
        <Tool(EditMenu.Delete, "Delete", 6, ToolIds.None, New ToolIds() {ToolIds.Edit}, GetType(Drived.ButtonTool), "", New Boolean() {True}, NameOf(SmallImages.Delete), ToolbarButtons.ToolBar, Shortcut.Del)>
        Delete = 6
    End Enum
End Namespace
