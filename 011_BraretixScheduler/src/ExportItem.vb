Imports Braretix.Scheduler.UI.Managers

''' <summary>
''' The "Copy To" dialog: the other schedules or calendars as checkable entries (ExportItemManager).
''' </summary>
Public Class ExportItem

    Public Property Manager() As ExportItemManager
End Class
