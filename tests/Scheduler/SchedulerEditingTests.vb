Imports System.Windows.Forms
Imports Braretix.Scheduler

''' <summary>Editing in the Scheduler's (011) main window: the value editor of a numeric event.</summary>
Public Class SchedulerEditingTests

    <Fact>
    Public Sub DeleteOnTheSelectedPartOfAnEventValueRemovesOnlyThatPart()
        SchedulerApplicationRuntimeManager.InitializeDll(New String() {}, True)
        Using form As New Main(), box As New TextBox() With {.Text = "21.5"}
            form.Controls.Add(box)
            form.Show()
            Application.DoEvents()
            Dim manager = SchedulerApplication.Instance.ScheduleManager.WeekViewManager
            Dim agent As New UI.Managers.EventAgentNumeric(Of Single)(manager, "Single", manager.DayView, -100, 100, 0, UI.Enums.EditorType.Single)
            ' "1." selected in the value, then Delete.
            box.Select(1, 2)
            Dim key As New KeyEventArgs(Keys.Delete)
            agent.KeyDownEvent(box, key)
            Assert.Equal("25", box.Text)
            ' The key stops there: the box does not also delete the digit after the caret.
            Assert.True(key.SuppressKeyPress)
            form.Close()
        End Using
        SchedulerApplication.Instance?.Dispose()
    End Sub

End Class
