' Describes the application's menu tree as data. Each enum is one popup menu, and each member is
' one entry in it. The attribute on an enum gives that popup's own ToolIds and a parent list. The
' attribute on a member gives its caption text, a number, the tool class to build, a
' ToolbarButtons flag set and a keyboard shortcut. Popups link to each other through ToolIds: File
' is declared with ToolIds.File, SaveMenu and RemoveMenu name ToolIds.File as their parent,
' MonthViewMenu hangs under Edit, and StaticDayMenu hangs under MonthViewMenu. Nothing here runs
' by itself; the declarations only take effect where the Tool attributes are read back through
' reflection.
Imports Braretix.Scheduler.Drived
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace UI.Enums
#Region "----- Popup Tools for Menus -----"

    ''' <summary>
    ''' This is the root of the tree. Its own id is ToolIds.PrincipleMenu and its only parent is
    ''' ToolIds.None. Its type argument is the enum itself, as on every enum-level attribute in this
    ''' file, and each member below names ToolIds.PrincipleMenu as its parent.
    ''' </summary>
    <[Tool]("", "PrincipleMenu", 0, ToolIds.PrincipleMenu, New ToolIds() {ToolIds.None}, GetType(PrincipleMenu), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum PrincipleMenu
        ''' <summary>
        ''' Top-level entries use PopupMenuTool and ToolbarButtons.MainMenu. The ampersand in each
        ''' caption marks the access-key letter, as in the usual Windows menu convention. The third
        ''' argument here is 1 while File's own enum value is 0, so for these entries that number
        ''' does not follow the member value.
        ''' </summary>
        <[Tool](PrincipleMenu.File, "&File", 1, ToolIds.File, New ToolIds() {ToolIds.PrincipleMenu}, GetType(PopupMenuTool), "", New Boolean() {False}, "", ToolbarButtons.MainMenu, Shortcut.None)> File
        <[Tool](PrincipleMenu.Edit, "&Edit", 4, ToolIds.Edit, New ToolIds() {ToolIds.PrincipleMenu}, GetType(PopupMenuTool), "", New Boolean() {False}, "", ToolbarButtons.MainMenu, Shortcut.None)> Edit
        <[Tool](PrincipleMenu.View, "&View", 24, ToolIds.View, New ToolIds() {ToolIds.PrincipleMenu}, GetType(PopupMenuTool), "", New Boolean() {False}, "", ToolbarButtons.MainMenu, Shortcut.None)> View
        ''' <summary>
        ''' Options is declared with ToolIds.Options and the number 26. OptionsMenu's attribute
        ''' below repeats both, which is how this popup entry and the enum that fills it line up.
        ''' Changing one without the other breaks that match.
        ''' </summary>
        <[Tool](PrincipleMenu.Options, "&Options", 26, ToolIds.Options, New ToolIds() {ToolIds.PrincipleMenu}, GetType(PopupMenuTool), "", New Boolean() {False}, "", ToolbarButtons.MainMenu, Shortcut.None)> Options
        <[Tool](PrincipleMenu.Help, "&Help", 28, ToolIds.Help, New ToolIds() {ToolIds.PrincipleMenu}, GetType(PopupMenuTool), "", New Boolean() {False}, "", ToolbarButtons.MainMenu, Shortcut.None)> Help
    End Enum

    ''' <summary>
    ''' [Tool] in brackets is Visual Basic's escaped-identifier form. It names the same attribute as
    ''' the plain Tool used from SaveMenu onward.
    ''' </summary>
    <[Tool]("", "Options", 26, ToolIds.Options, New ToolIds() {ToolIds.PrincipleMenu}, GetType(OptionsMenu), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum OptionsMenu
        ''' <summary>
        ''' Leaf commands are ButtonTool entries whose own id is ToolIds.None, so nothing can name
        ''' them as a parent. Their parent array holds the id of the popup they sit in.
        ''' </summary>
        <[Tool](OptionsMenu.WeekendSetting, "Weekend Setting", 0, ToolIds.None, New ToolIds() {ToolIds.Options}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> WeekendSetting
    End Enum

    ''' <summary>
    ''' The Save popup hangs under ToolIds.File and carries ToolbarButtons.None itself. In contrast,
    ''' every one of its seven commands carries ToolbarButtons.ToolBar.
    ''' </summary>
    <Tool("", "Save", 2, ToolIds.Save, New ToolIds() {ToolIds.File}, GetType(SaveMenu), "", New Boolean() {True}, "Save", ToolbarButtons.None, Shortcut.None)>
    Public Enum SaveMenu
        ''' <summary>
        ''' ToolbarButtons values are combined with Or, so the type is used as a flag set.
        ''' FirstInGroup is set only here and on SaveToDatabase. If that flag starts a new group,
        ''' the seven toolbar buttons split into runs of two and five.
        ''' </summary>
        <Tool(SaveMenu.SaveChangedDataToDatabaseDevice, "Save Changes To Database And Device", 0, ToolIds.None, New ToolIds() {ToolIds.Save}, GetType(ButtonTool), "", New Boolean() {False}, "SaveData", ToolbarButtons.ToolBar Or ToolbarButtons.FirstInGroup, Shortcut.None)> SaveChangedDataToDatabaseDevice
        <Tool(SaveMenu.ReSaveDataToDatabaseDevice, "Re-save All Data To Database And Device", 1, ToolIds.None, New ToolIds() {ToolIds.Save}, GetType(ButtonTool), "", New Boolean() {False}, "ForcingSave", ToolbarButtons.ToolBar, Shortcut.None)> ReSaveDataToDatabaseDevice
        ''' <summary>
        ''' This is the only entry in the file with a keyboard shortcut: Shortcut.CtrlS, which is
        ''' Ctrl+S. It is also the only Save command whose boolean array holds True.
        ''' </summary>
        <Tool(SaveMenu.SaveToDatabase, "Save To Database", 2, ToolIds.None, New ToolIds() {ToolIds.Save}, GetType(ButtonTool), "", New Boolean() {True}, "SaveToDatabase", ToolbarButtons.ToolBar Or ToolbarButtons.FirstInGroup, Shortcut.CtrlS)> SaveToDatabase
        <Tool(SaveMenu.SaveToDevice, "Send To Device", 3, ToolIds.None, New ToolIds() {ToolIds.Save}, GetType(ButtonTool), "", New Boolean() {False}, "SaveToDevice", ToolbarButtons.ToolBar, Shortcut.None)> SaveToDevice
        <Tool(SaveMenu.SaveToFile, "Save To File...", 4, ToolIds.None, New ToolIds() {ToolIds.Save}, GetType(ButtonTool), "", New Boolean() {False}, "SaveToFile", ToolbarButtons.ToolBar, Shortcut.None)> SaveToFile
        ''' <summary>
        ''' SaveToSchedules and SaveToCalendars pass the same string, SaveToSchedule, in the slot
        ''' before the toolbar flags. The other five Save commands each use a distinct string there.
        ''' </summary>
        <Tool(SaveMenu.SaveToSchedules, "Copy To Schedules...", 5, ToolIds.None, New ToolIds() {ToolIds.Save}, GetType(ButtonTool), "", New Boolean() {False}, "SaveToSchedule", ToolbarButtons.ToolBar, Shortcut.None)> SaveToSchedules
        <Tool(SaveMenu.SaveToCalendars, "Copy To Calendars...", 6, ToolIds.None, New ToolIds() {ToolIds.Save}, GetType(ButtonTool), "", New Boolean() {False}, "SaveToSchedule", ToolbarButtons.ToolBar, Shortcut.None)> SaveToCalendars
    End Enum

    ''' <summary>
    ''' Remove sits under File next to Save. Both of its commands use ToolbarButtons.None, unlike
    ''' the Save commands.
    ''' </summary>
    <Tool("", "Remove", 19, ToolIds.Remove, New ToolIds() {ToolIds.File}, GetType(RemoveMenu), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum RemoveMenu
        <Tool(RemoveMenu.RemoveCurrentItemFromDevice, "Current Item", 0, ToolIds.None, New ToolIds() {ToolIds.Remove}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> RemoveCurrentItemFromDevice
        <Tool(RemoveMenu.RemoveAllDataFromDevice, "All Schedules and Calendars from Device", 1, ToolIds.None, New ToolIds() {ToolIds.Remove}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> RemoveAllDataFromDevice
    End Enum

    ''' <summary>
    ''' Like PrincipleMenu, RenameMenu lists only ToolIds.None as its parent, so no popup in this
    ''' tree names it as a submenu.
    ''' </summary>
    <Tool("", "Rename Menu", 27, ToolIds.Rename, New ToolIds() {ToolIds.None}, GetType(RenameMenu), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum RenameMenu
        <Tool(RenameMenu.RenameItem, "Rename...", 0, ToolIds.None, New ToolIds() {ToolIds.Rename}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> RenameItem
    End Enum

    ''' <summary>
    ''' The Days popup hangs under ToolIds.MonthViewMenu, whose own enum follows this one. Its
    ''' members are the only ones here with explicit values.
    ''' </summary>
    <Tool("", "Days", 10, ToolIds.StaticDay, New ToolIds() {ToolIds.MonthViewMenu}, GetType(StaticDayMenu), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum StaticDayMenu
        ''' <summary>
        ''' FirstDay = 1 makes each member's value equal its day number and its caption. For
        ''' example, TenthDay is 10 and is captioned "10". The third argument repeats that same
        ''' value.
        ''' </summary>
        <Tool(StaticDayMenu.FirstDay, "1", 1, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> FirstDay = 1
        <Tool(StaticDayMenu.SecondDay, "2", 2, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> SecondDay
        <Tool(StaticDayMenu.ThirdDay, "3", 3, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> ThirdDay
        <Tool(StaticDayMenu.FourthDay, "4", 4, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> FourthDay
        <Tool(StaticDayMenu.FivethDay, "5", 5, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> FivethDay
        <Tool(StaticDayMenu.SixthDay, "6", 6, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> SixthDay
        <Tool(StaticDayMenu.SeventhDay, "7", 7, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> SeventhDay
        <Tool(StaticDayMenu.EighthDay, "8", 8, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> EighthDay
        <Tool(StaticDayMenu.NinethDay, "9", 9, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> NinethDay
        <Tool(StaticDayMenu.TenthDay, "10", 10, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> TenthDay
        <Tool(StaticDayMenu.EleventhDay, "11", 11, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> EleventhDay
        <Tool(StaticDayMenu.TwelfthDay, "12", 12, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> TwelfthDay
        <Tool(StaticDayMenu.ThirteenthDay, "13", 13, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> ThirteenthDay
        <Tool(StaticDayMenu.FourteenthDay, "14", 14, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> FourteenthDay
        <Tool(StaticDayMenu.FiveteenthDay, "15", 15, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> FiveteenthDay
        <Tool(StaticDayMenu.SixteenthDay, "16", 16, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> SixteenthDay
        <Tool(StaticDayMenu.SeventeenthDay, "17", 17, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> SeventeenthDay
        <Tool(StaticDayMenu.EighteenthDay, "18", 18, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> EighteenthDay
        <Tool(StaticDayMenu.NineteenthDay, "19", 19, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> NineteenthDay
        <Tool(StaticDayMenu.TwentiethDay, "20", 20, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> TwentiethDay
        <Tool(StaticDayMenu.TwentyFirstDay, "21", 21, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> TwentyFirstDay
        <Tool(StaticDayMenu.TwentySecondDay, "22", 22, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> TwentySecondDay
        <Tool(StaticDayMenu.TwentyThirdDay, "23", 23, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> TwentyThirdDay
        <Tool(StaticDayMenu.TwentyFourthDay, "24", 24, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> TwentyFourthDay
        <Tool(StaticDayMenu.TwentyFivethDay, "25", 25, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> TwentyFivethDay
        <Tool(StaticDayMenu.TwentySixthDay, "26", 26, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> TwentySixthDay
        <Tool(StaticDayMenu.TwentySeventhDay, "27", 27, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> TwentySeventhDay
        <Tool(StaticDayMenu.TwentyEighthDay, "28", 28, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> TwentyEighthDay
        <Tool(StaticDayMenu.TwentyNinethDay, "29", 29, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> TwentyNinethDay
        <Tool(StaticDayMenu.ThirtiethDay, "30", 30, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> ThirtiethDay
        <Tool(StaticDayMenu.ThirtyFirstDay, "31", 31, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> ThirtyFirstDay
        ''' <summary>
        ''' After ThirtyFirstDay = 31, the next three members take the implicit values 32, 33 and
        ''' 34. Inserting a member anywhere above shifts them, and their written-out third arguments
        ''' would then no longer match.
        ''' </summary>
        <Tool(StaticDayMenu.LastDay, "Last Day", 32, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> LastDay
        <Tool(StaticDayMenu.OddDays, "Odd Days", 33, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> OddDays
        <Tool(StaticDayMenu.EvenDays, "Even Days", 34, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> EvenDays
        ''' <summary>
        ''' Any is set to 255 explicitly, and its third argument repeats 255, so it stays apart from
        ''' the run 1 to 34. It is the only member in the file that passes a twelfth argument with
        ''' no thirteenth.
        ''' </summary>
        <Tool(StaticDayMenu.Any, "Any", 255, ToolIds.None, New ToolIds() {ToolIds.StaticDay}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None, True)> Any = 255
    End Enum

    ''' <summary>
    ''' The Special Days popup hangs under Edit and is itself the parent named by StaticDayMenu. Its
    ''' members take implicit values 0 to 8, each matching its third argument.
    ''' </summary>
    <Tool("", "Special Days", 6, ToolIds.MonthViewMenu, New ToolIds() {ToolIds.Edit}, GetType(MonthViewMenu), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)>
    Public Enum MonthViewMenu
        <Tool(MonthViewMenu.NewSpecialEvent, "New Event", 0, ToolIds.None, New ToolIds() {ToolIds.MonthViewMenu}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> NewSpecialEvent
        ''' <summary>
        ''' ThisDay, ThisWeek and WeekDayOfMonth are the only members that pass the two extra
        ''' arguments False and True. Together with ThisDateRange, they are the members of this enum
        ''' whose boolean array holds True.
        ''' </summary>
        <Tool(MonthViewMenu.ThisDay, "This Day", 1, ToolIds.None, New ToolIds() {ToolIds.MonthViewMenu}, GetType(ButtonTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None, False, True)> ThisDay
        <Tool(MonthViewMenu.DayOfMonth, "Day Of Every Month", 2, ToolIds.None, New ToolIds() {ToolIds.MonthViewMenu}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> DayOfMonth
        <Tool(MonthViewMenu.ThisDateRange, "This Date Range", 3, ToolIds.None, New ToolIds() {ToolIds.MonthViewMenu}, GetType(ButtonTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None)> ThisDateRange
        <Tool(MonthViewMenu.ThisWeek, "This Week", 4, ToolIds.None, New ToolIds() {ToolIds.MonthViewMenu}, GetType(ButtonTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None, False, True)> ThisWeek
        <Tool(MonthViewMenu.WeekOfMonth, "Week Of Month", 5, ToolIds.None, New ToolIds() {ToolIds.MonthViewMenu}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> WeekOfMonth
        <Tool(MonthViewMenu.Week, "Week", 6, ToolIds.None, New ToolIds() {ToolIds.MonthViewMenu}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> Week
        <Tool(MonthViewMenu.WeekDayOfMonth, "This Week Day Of Month", 7, ToolIds.None, New ToolIds() {ToolIds.MonthViewMenu}, GetType(ButtonTool), "", New Boolean() {True}, "", ToolbarButtons.None, Shortcut.None, False, True)> WeekDayOfMonth
        <Tool(MonthViewMenu.WeekDay, "Week Day", 8, ToolIds.None, New ToolIds() {ToolIds.MonthViewMenu}, GetType(ButtonTool), "", New Boolean() {False}, "", ToolbarButtons.None, Shortcut.None)> WeekDay
    End Enum

#End Region
End Namespace
