Imports System.Windows.Forms
Imports Braretix.Scheduler.UI.Enums

''' <summary>
''' The Scheduler (part 011) started with no device (its first connection dialog cancelled), and on the BCP stand-in's
''' Controller1: File menu with no device, the schedule picked again in the list, the device's clock and state.
''' </summary>
Public Class NoDeviceAndIdleTests

    <Fact>
    Public Sub RemoveIsNotOfferedAndTheStatusBarSaysNoDeviceWhenTheProgramStartsWithout()
        RunSchedulerOnBcpStandIn(
            Sub(port, form)
                Dim app = Braretix.Scheduler.SchedulerApplication.Instance
                Assert.False(app.ToolBarsManager.Tools(FileMenu.Remove.ToString()).SharedProps.Visible)
                Dim bar = CType(app.GetType().GetProperty("StatusBar", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(app), Infragistics.Win.UltraWinStatusBar.UltraStatusBar)
                Assert.Equal("No Device", bar.Panels("DeviceName").Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub ClearIsNotOfferedWithNoDevice()
        RunSchedulerOnControllerOne(
            Sub(app, controller)
                Dim clear = app.ToolBarsManager.Tools(ToolIds.Clear.ToString()).SharedProps
                Assert.False(clear.Enabled)
                app.ConnectToDevice(controller, False, False, False)
                Assert.True(clear.Enabled)
                ' File › Connect To Server leaves the device first; its dialog cancelled, no device follows
                app.ConnectToDevice(Nothing, False, False, False)
                Assert.False(clear.Enabled)
            End Sub, connect:=False)
    End Sub

    <Fact>
    Public Sub AnEventAddedIsKeptWhenItsScheduleIsPickedAgain()
        RunSchedulerOnControllerOne(
            Sub(app, controller)
                app.ComboBoxCurrentControl.SelectedIndex = 8
                ' An event as Ctrl+N adds it on a time slot of the week view: its first day, 08:00 to 09:00
                Dim week = app.ScheduleManager.WeekViewManager
                Dim first = week.GetFirstDayDate()
                week.DayView.CalendarInfo.Appointments.Add(New Braretix.Scheduler.UI.Items.DCAppointment(0, app.ScheduleManager.Schedule.EventAgentKey, first.AddHours(8), first.AddHours(9)))
                Assert.Single(week.GetAppointments())
                ' The list's item picked again: the combo box raises its selection change for the same item
                GetType(ComboBox).GetMethod("OnSelectedIndexChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(app.ComboBoxCurrentControl, New Object() {EventArgs.Empty})
                Assert.Single(week.GetAppointments())
            End Sub)
    End Sub

    <Fact>
    Public Sub TheDeviceClockIsReadAndTheDeviceStaysOnline()
        RunSchedulerOnControllerOne(
            Sub(app, controller)
                Dim platform = app.PlatForm
                ' A tick of the timer that reads the device's clock
                GetType(Braretix.Scheduler.PlatForms.PlatForm).GetMethod("m_DeviceTimeTimer_Elapsed", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(platform, New Object() {Nothing, Nothing})
                Assert.False(String.IsNullOrEmpty(platform.DeviceTime))
                Assert.True(platform.DeviceIsConfigOnline)
            End Sub)
    End Sub

End Class
