Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinToolbars

''' <summary>The Scheduler's main window (part 011) as its start opens it after the server dialog.</summary>
Public Class SchedulerStartTests

    <Fact>
    Public Sub MainWindowBuildsItsMenusFromTheToolEnums()
        ' As the program's Main does before it starts the application.
        Braretix.Scheduler.SchedulerApplicationRuntimeManager.InitializeDll(New String() {}, True)
        Using form As New Braretix.Scheduler.Main()
            form.Show()
            Application.DoEvents()
            Dim manager As UltraToolbarsManager = Braretix.Scheduler.SchedulerApplication.Instance.ToolBarsManager
            ' The Control Type menu's state buttons: every member of its enum must make a tool.
            Assert.True(manager.Tools.Exists("ScheduleType"))
            Assert.True(manager.Tools.Exists("CalendarType"))
            ' The menu bar gets its own instances of the File, Edit, View and Help menus.
            Dim menuBar = manager.Toolbars.Cast(Of UltraToolbar)().Single(Function(t) t.IsMainMenuBar)
            Assert.True(menuBar.Tools.Count >= 4)
            form.Close()
        End Using
        ' The application outlives its window; the next window test starts a new one.
        Braretix.Scheduler.SchedulerApplication.Instance?.Dispose()
    End Sub

    <Fact>
    Public Sub UnderEnglishUnitedStatesTheTimesShowHoursMinutesAndTheDesignator()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Braretix.Scheduler.SchedulerApplicationRuntimeManager.InitializeDll(New String() {}, True)
            Using form As New Braretix.Scheduler.Main()
                form.Show()
                Application.DoEvents()
                ' Its long time pattern is "h:mm:ss tt": the seconds go with their separator.
                Assert.Equal("h:mm tt", Braretix.Scheduler.SchedulerApplication.Instance.TimeFormat)
                form.Close()
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            Braretix.Scheduler.SchedulerApplication.Instance?.Dispose()
        End Try
    End Sub

End Class
