' Builds the File menu under ToolIds.PrincipleMenu. Save, Import, CopyFromTo, Clear and Remove are
' Drived.PopupMenuTool entries, and the other three members are Drived.ButtonTool. ImportMenu and
' CopyMenu both list ToolIds.File as their parent in their enum-level attributes, and their
' captions match the Import and Copy entries here.
Imports Braretix.Scheduler.Resources
Imports Braretix.Scheduler.UI.Enums.Attributes


Namespace UI.Enums
    <Tool("", "File Menu", 1, ToolIds.File, New ToolIds() {ToolIds.PrincipleMenu}, GetType(FileMenu), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum FileMenu
        <Tool(FileMenu.ConnectToDevice, "Select Device", 0, ToolIds.None, New ToolIds() {ToolIds.File}, GetType(Drived.ButtonTool), "", New Boolean() {False}, NameOf(SmallImages.Device), ToolbarButtons.None, Shortcut.None)>
        ConnectToDevice = 0
        <Tool(FileMenu.Save, "Save", 1, ToolIds.None, New ToolIds() {ToolIds.File}, GetType(Drived.PopupMenuTool), "", New Boolean() {False}, NameOf(SmallImages.Save), ToolbarButtons.None, Shortcut.None)>
        Save = 1
        <Tool(FileMenu.Import, "Import", 2, ToolIds.None, New ToolIds() {ToolIds.File}, GetType(Drived.PopupMenuTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
        Import = 2
        <Tool(FileMenu.CopyFromTo, "Copy", 3, ToolIds.None, New ToolIds() {ToolIds.File}, GetType(Drived.PopupMenuTool), "", New Boolean() {False}, NameOf(SmallImages.Copy), ToolbarButtons.None, Shortcut.None)>
        CopyFromTo = 3
        <Tool(FileMenu.Clear, "Clear", 4, ToolIds.None, New ToolIds() {ToolIds.File}, GetType(Drived.PopupMenuTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)>
        Clear = 4
        <Tool(FileMenu.Remove, "Remove", 5, ToolIds.None, New ToolIds() {ToolIds.File}, GetType(Drived.PopupMenuTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)>
        Remove = 5
        ''' <summary>
        ''' The image is the literal string "Connect_To_Server" rather than a NameOf(SmallImages...)
        ''' expression. Renaming that resource is therefore not caught by the compiler.
        ''' </summary>
        <Tool(FileMenu.ConnectToServer, "Connect To Server", 6, ToolIds.None, New ToolIds() {ToolIds.File}, GetType(Drived.ButtonTool), "", New Boolean() {True}, "Connect_To_Server", ToolbarButtons.None, Shortcut.None)>
        ConnectToServer = 6
        ''' <summary>
        ''' [Exit] is bracketed because Exit is a Visual Basic keyword. Exit, Connect To Server,
        ''' Clear and Remove set their Boolean flag to True.
        ''' </summary>
        <Tool(FileMenu.[Exit], "Exit", 7, ToolIds.None, New ToolIds() {ToolIds.File}, GetType(Drived.ButtonTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)>
        [Exit] = 7
    End Enum
End Namespace
