Imports System.Windows.Forms
Imports Braretix.Scheduler

''' <summary>Editing in the Scheduler's (011) main window: the value editor of a numeric event, the default value box of an integer schedule.</summary>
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

    <Fact>
    Public Sub ANumberTypedAsTheDefaultOfAnIntegerScheduleIsStoredAsTyped()
        WithIntegerScheduleDefaultBox("",
            Sub(box, schedule)
                ' 16777217 has no Single of its own.
                box.Text = "16777217"
                Assert.Equal(Of Object)(16777217, schedule.DefaultValue)
            End Sub)
    End Sub

    <Fact>
    Public Sub EnterOnAFractionInTheDefaultOfAnIntegerScheduleLeavesTheBoxWorking()
        WithIntegerScheduleDefaultBox("2.5",
            Sub(box, schedule)
                ' Enter in the box, as the user presses it.
                Dim pressEnter = Sub() GetType(ComboBox).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, New Object() {New KeyEventArgs(Keys.Enter)})
                pressEnter()
                ' The next value typed and entered is taken.
                box.Text = "7"
                pressEnter()
                Assert.Equal(Of Object)(7, schedule.DefaultValue)
            End Sub)
    End Sub

    ''' <summary>Runs the test on a box with this text in the main window, bound as the default value box of a new integer schedule.</summary>
    Private Shared Sub WithIntegerScheduleDefaultBox(text As String, test As Action(Of ComboBox, Model.Data.Bacnet.BacnetSchedule))
        SchedulerApplicationRuntimeManager.InitializeDll(New String() {}, True)
        Using form As New Main(), box As New ComboBox() With {.Text = text}
            form.Controls.Add(box)
            form.Show()
            Application.DoEvents()
            Dim schedule As New Model.Data.Bacnet.BacnetSchedule(Model.Enums.ScheduleType.SignedInteger, 3, 0)
            Using manager As New UI.Managers.ValueManager(SchedulerApplication.Instance, box, True) With {.Schedule = schedule}
                test(box, schedule)
            End Using
            form.Close()
        End Using
        SchedulerApplication.Instance?.Dispose()
    End Sub

End Class
