' Describes the list view's menu and toolbar entries under ToolIds.ListViewMenu, which sits
' beneath ToolIds.Edit. Each member is declared on one line together with its attribute. The first
' four members borrow EditMenu keys, while the priority, exchange, Events and Properties entries
' key on their own ListViewMenu values.
Imports Braretix.Scheduler.Resources
Imports Braretix.Scheduler.UI.Enums.Attributes


Namespace UI.Enums
    <Tool("", "ListViewMenu", 8, ToolIds.ListViewMenu, New ToolIds() {ToolIds.Edit}, GetType(ListViewMenu), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum ListViewMenu
        ''' <summary>
        ''' NewListViewEvent has value 0, and its key EditMenu.NewItem is also 0. CopyItem (1),
        ''' PasteItem (2) and DeleteItem (3) pass EditMenu.Copy (4), Paste (5) and Delete (6), so
        ''' key and value differ for those three.
        ''' </summary>
        <Tool(EditMenu.NewItem, "New Event", 0, ToolIds.None, New ToolIds() {ToolIds.ListViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> NewListViewEvent = 0
        <Tool(EditMenu.Copy, "Copy", 1, ToolIds.None, New ToolIds() {ToolIds.ListViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {True}, NameOf(SmallImages.Copy), ToolbarButtons.None, Shortcut.None)> CopyItem = 1
        <Tool(EditMenu.Paste, "Paste", 2, ToolIds.None, New ToolIds() {ToolIds.ListViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.Paste), ToolbarButtons.None, Shortcut.None)> PasteItem = 2
        <Tool(EditMenu.Delete, "Delete", 3, ToolIds.None, New ToolIds() {ToolIds.ListViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {True}, NameOf(SmallImages.Delete), ToolbarButtons.None, Shortcut.None)> DeleteItem = 3
        ''' <summary>
        ''' Bare names such as UpItem resolve to this enum's own members. UpItem and Events each
        ''' carry FirstInGroup along with ToolBar, and the Events image is the literal "_Event"
        ''' rather than a NameOf reference.
        ''' </summary>
        <Tool(UpItem, "Up: Higher Priority", 4, ToolIds.None, New ToolIds() {ToolIds.ListViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {True}, NameOf(SmallImages.PriorityUp), ToolbarButtons.FirstInGroup Or ToolbarButtons.ToolBar, Shortcut.None)> UpItem = 4
        <Tool(DownItem, "Down: Lower Priority", 5, ToolIds.None, New ToolIds() {ToolIds.ListViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.PriorityDown), ToolbarButtons.ToolBar, Shortcut.None)> DownItem = 5
        <Tool(SwitchItems, "Exchange Items", 6, ToolIds.None, New ToolIds() {ToolIds.ListViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.Exchange), ToolbarButtons.ToolBar, Shortcut.None)> SwitchItems = 6
        <Tool(Events, "Events", 7, ToolIds.None, New ToolIds() {ToolIds.ListViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {True}, "_Event", ToolbarButtons.FirstInGroup Or ToolbarButtons.ToolBar, Shortcut.None)> Events = 7
        <Tool(Properties, "Properties", 8, ToolIds.None, New ToolIds() {ToolIds.ListViewMenu}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.Properties), ToolbarButtons.ToolBar, Shortcut.None)> Properties = 8
    End Enum
End Namespace
