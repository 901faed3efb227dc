' User control combining a day view, a tab control and a calendar-entry properties panel. On load
' it selects today, sets hourly slots labelled with their start times and an 8-point descriptor
' font, and applies colours. It then optionally invokes a registered BackgroundColor
' customization. ResetControls moves the properties panel between the padding panel and a tab page
' by control type, and tab changes are re-raised to this control's own listeners.
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Win.UltraWinTabControl
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.Tool
Imports NLog
Imports Braretix.Scheduler.Utils

Namespace UI.Controls
Public Class TableEventEditor

    Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Model)

    Public Event SelectedTabChanged(sender As Object, e As SelectedTabChangedEventArgs)

    Private Sub HolidayEditor_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        InitializeControls()
        ' The customization runs only when one is registered for this runtime type, and after
        ' InitializeControls, so any colour it sets replaces those assigned there.
        If Braretix.[Shared].Runtime.CustomizablePropertyManager.Exists(Me.GetType, "BackgroundColor") Then
            Braretix.[Shared].Runtime.CustomizablePropertyManager.InvokeMethod("BackgroundColor", Me)
        End If
    End Sub

    Private Sub InitializeControls()
        Try
            UltraDayView1.CalendarInfo.SelectedDateRanges.Add(Date.Today, Date.Today)
            Me.BackColor = Color.BackColor
            PanelPaddingBacground.BackColor = Color.SplitContainerBackColor

            UltraDayView1.TimeSlotDescriptorAppearance.FontData.SizeInPoints = 8
            UltraDayView1.TimeSlotDescriptorLabelStyle = Infragistics.Win.UltraWinSchedule.TimeSlotDescriptorLabelStyle.ShowStart
            UltraDayView1.TimeSlotInterval = Infragistics.Win.UltraWinSchedule.TimeSlotInterval.SixtyMinutes
            UltraDayView1.DayTextFormat = """ """


        Catch ex As Exception
            Logger.Error("An error occurred while initializing controls:", ex)
        End Try
    End Sub

    Public Sub ResetControls(value As ControlType)
        If value = ControlType.CalendarType Then
            CalendarEntryProperties1.Parent = PanelPaddingBacground
            CalendarEntryProperties1.PriorityVisible = False
            UltraTabControl1.Visible = False
        Else
            CalendarEntryProperties1.Parent = UltraTabPageControl2
            UltraTabControl1.Visible = True
            CalendarEntryProperties1.PriorityVisible = True
        End If

    End Sub

    Private Sub UltraTabControl1_SelectedTabChanged(sender As Object, e As SelectedTabChangedEventArgs) Handles UltraTabControl1.SelectedTabChanged
        ' The sender is replaced with this control, so subscribers see the editor rather than the
        ' inner tab control.
        RaiseEvent SelectedTabChanged(Me, e)
    End Sub

End Class
End Namespace
