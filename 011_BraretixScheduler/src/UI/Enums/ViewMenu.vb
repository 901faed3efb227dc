' Describes the View menu as data: the enum's own Tool entry has id ToolIds.View (24) under
' ToolIds.PrincipleMenu, and each member lists ToolIds.View.
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace UI.Enums
  <Tool("", "View Menu", 24, ToolIds.View, New ToolIds() {ToolIds.PrincipleMenu}, GetType(ViewMenu), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
  Public Enum ViewMenu

    ''' <summary>
    ''' Only this member has its own id, ToolIds.CurrentView (25), matching its third argument; the
    ''' others use ToolIds.None with positions 1 to 4.
    ''' </summary>
    <Tool(ViewMenu.CurrentView, "Current View", 25, ToolIds.CurrentView, New ToolIds() {ToolIds.View}, GetType(Drived.PopupMenuTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)>
    CurrentView = 0
    ''' <summary>
    ''' The only entry here with a keyboard shortcut, CtrlM.
    ''' </summary>
    <Tool(ViewMenu.MainMenu, "Main Menu", 1, ToolIds.None, New ToolIds() {ToolIds.View}, GetType(Drived.StateButtonTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.CtrlM)>
    MainMenu
    <Tool(ViewMenu.ToolBar, "Tool Bar", 2, ToolIds.None, New ToolIds() {ToolIds.View}, GetType(Drived.StateButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    ToolBar
    <Tool(ViewMenu.StatusBar, "Status Bar", 3, ToolIds.None, New ToolIds() {ToolIds.View}, GetType(Drived.StateButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    StatusBar
    ''' <summary>
    ''' The only entry with toolbar flags (33) and an image name.
    ''' </summary>
    <Tool(ViewMenu.MessageHistory, "Message History", 4, ToolIds.None, New ToolIds() {ToolIds.View}, GetType(Drived.ButtonTool), "", New Boolean() {True}, "History", ToolbarButtons.FirstInGroup Or ToolbarButtons.ToolBar, Shortcut.None)>
    MessageHistory

  End Enum

End Namespace
