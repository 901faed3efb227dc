' Shows the scheduler's main window and an AppointmentEditor on Windows Forms and checks their
' layout and text. The first test initializes the scheduler runtime before building Main and
' disposes SchedulerApplication.Instance afterwards, since its special event item is built on that
' instance.
Imports System.Windows.Forms
Imports Braretix.Scheduler
Imports Braretix.Scheduler.UI.Items
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinListView

''' <summary>The Scheduler's (011) own controls on the Windows Forms stand-ins: selector, time editors, special event list.</summary>
Public Class SchedulerWindowTests

    <Fact>
    Public Sub TheMainWindowShowsItsSelectorAndWritesTheSpecialEventRows()
        ' Called with no arguments, so SchedulerApplication.Instance exists for the special event
        ' item below.
        SchedulerApplicationRuntimeManager.InitializeDll(New String() {}, True)
        Using form As New Main()
            form.Show()
            Application.DoEvents()
            Dim selector = form.Controls.Find("ComboBoxCurrentControl", True).Single()
            Dim bounds = form.RectangleToClient(selector.RectangleToScreen(selector.ClientRectangle))
            ' The selector's right edge must lie within the client width, meaning it is not pushed
            ' off the window's right side.
            Assert.InRange(bounds.Right, bounds.Width, form.ClientSize.Width)

            ' A special event in the list writes its description and date status into the row by column key.
            Dim list = CType(form.Controls.Find("UltraListView1", True).Single(), UltraListView)
            Dim item As New SpecialDayEventItem(SchedulerApplication.Instance, "1", "Date", "", "Holiday")
            list.Items.Add(item)
            ' Day is set after the item is in the list; the Description subitem must then match
            ' ToString.
            item.Day = UI.Enums.StaticDayMenu.TenthDay
            Assert.Equal(item.ToString(), item.SubItems("Description").Text)
            form.Close()
        End Using
        SchedulerApplication.Instance?.Dispose()
    End Sub

    <Fact>
    Public Sub TheTimeEditorsShowTheirTimeIn24Hours()
        Using form As New Form(), editor As New AppointmentEditor()
            form.Controls.Add(editor)
            form.Show()
            ' True selects 24-hour format, so a time eight hours past midnight shows as 08:00.
            editor.SetTimeFormat(True)
            Dim start = CType(editor.Controls.Find("DateTimeEditorStartTime", True).Single(), UltraDateTimeEditor)
            start.Value = Date.Today.AddHours(8)
            Assert.Equal("08:00", start.Text)
        End Using
    End Sub

End Class
