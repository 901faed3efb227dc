<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MainControl
	Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim UltraListViewGroup1 As Infragistics.Win.UltraWinListView.UltraListViewGroup = New Infragistics.Win.UltraWinListView.UltraListViewGroup()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraListViewGroup2 As Infragistics.Win.UltraWinListView.UltraListViewGroup = New Infragistics.Win.UltraWinListView.UltraListViewGroup()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraListViewGroup3 As Infragistics.Win.UltraWinListView.UltraListViewGroup = New Infragistics.Win.UltraWinListView.UltraListViewGroup()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraListViewSubItemColumn1 As Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn = New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("Type")
        Dim UltraListViewSubItemColumn2 As Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn = New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("Description")
        Dim UltraListViewSubItemColumn3 As Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn = New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("Name")
        Dim UltraListViewSubItemColumn4 As Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn = New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("Stat")
        Me.PanelPaddingProperties = New System.Windows.Forms.Panel()
        Me.PanelBorderProperties = New Infragistics.Win.Misc.UltraPanel()
        Me.TableEventEditor1 = New Braretix.Scheduler.UI.Controls.TableEventEditor()
        Me.CalendarLook = New Infragistics.Win.UltraWinSchedule.UltraCalendarLook(Me.components)
        Me.UltraCalendarInfo1 = New Infragistics.Win.UltraWinSchedule.UltraCalendarInfo(Me.components)
        Me.PanelBackground = New Infragistics.Win.Misc.UltraPanel()
        Me.PanelPaddingSummary = New System.Windows.Forms.Panel()
        Me.PanelBorderSummary = New Infragistics.Win.Misc.UltraPanel()
        Me.PanelPaddingDateRange = New System.Windows.Forms.Panel()
        Me.PanelBorderDateRange = New Infragistics.Win.Misc.UltraPanel()
        Me.PanelPaddingInternalEffectivePeriod = New System.Windows.Forms.Panel()
        Me.ScheduleDefaultValueGroupBox = New Infragistics.Win.Misc.UltraGroupBox()
        Me.PanelBorderEffectiveDefaultValue = New Infragistics.Win.Misc.UltraPanel()
        Me.EffectivePeriodGroupBox = New Infragistics.Win.Misc.UltraGroupBox()
        Me.EffectiveDateRangeProperties = New Braretix.Scheduler.UI.Controls.CalendarEntryProperties()
        Me.PanelPaddingDateRangeMonth = New System.Windows.Forms.Panel()
        Me.PanelBorderDateRangeMonth = New Infragistics.Win.Misc.UltraPanel()
        Me.PanelBackColorDateRangeMonth = New System.Windows.Forms.Panel()
        Me.UltraMonthViewMulti3 = New Infragistics.Win.UltraWinSchedule.UltraMonthViewMulti()
        Me.UltraCalendarInfo2 = New Infragistics.Win.UltraWinSchedule.UltraCalendarInfo(Me.components)
        Me.PanelPaddingDayMain = New System.Windows.Forms.Panel()
        Me.PanelBorderDayMain = New Infragistics.Win.Misc.UltraPanel()
        Me.SplitContainerDay = New System.Windows.Forms.SplitContainer()
        Me.PanelPaddingDayView = New System.Windows.Forms.Panel()
        Me.PanelBorderDayView = New Infragistics.Win.Misc.UltraPanel()
        Me.UltraDayView1 = New Infragistics.Win.UltraWinSchedule.UltraDayView()
        Me.PanelPaddingTimeValue = New System.Windows.Forms.Panel()
        Me.AppointmentEditor2 = New Braretix.Scheduler.AppointmentEditor()
        Me.PanelPaddingMonthMain = New System.Windows.Forms.Panel()
        Me.PanelBorderMonthMain = New Infragistics.Win.Misc.UltraPanel()
        Me.SplitContainerMonthRight = New System.Windows.Forms.SplitContainer()
        Me.PanelPaddingSpecialView = New System.Windows.Forms.Panel()
        Me.PanelBorderSpecialView = New Infragistics.Win.Misc.UltraPanel()
        Me.SplitContainerMonthLeft = New System.Windows.Forms.SplitContainer()
        Me.PanelPaddingMonth = New System.Windows.Forms.Panel()
        Me.PanelBorderMonth = New Infragistics.Win.Misc.UltraPanel()
        Me.PanelPadingBackMonth = New System.Windows.Forms.Panel()
        Me.UltraMonthViewMulti1 = New Infragistics.Win.UltraWinSchedule.UltraMonthViewMulti()
        Me.PanelPaddingListView = New System.Windows.Forms.Panel()
        Me.PanelBorderListView = New Infragistics.Win.Misc.UltraPanel()
        Me.UltraListView1 = New Infragistics.Win.UltraWinListView.UltraListView()
        Me.PanelPaddingButtons = New System.Windows.Forms.Panel()
        Me.PanelBorderButtons = New Infragistics.Win.Misc.UltraPanel()
        Me.StateButtonSummary = New Braretix.Win.Controls.Office2007StateButton()
        Me.StateButtonDateRange = New Braretix.Win.Controls.Office2007StateButton()
        Me.ComboBoxCurrentControl = New System.Windows.Forms.ComboBox()
        Me.StateButtonMonth = New Braretix.Win.Controls.Office2007StateButton()
        Me.StateButtonDay = New Braretix.Win.Controls.Office2007StateButton()
        Me.PanelPaddingProperties.SuspendLayout()
        Me.PanelBorderProperties.ClientArea.SuspendLayout()
        Me.PanelBorderProperties.SuspendLayout()
        Me.PanelBackground.ClientArea.SuspendLayout()
        Me.PanelBackground.SuspendLayout()
        Me.PanelPaddingSummary.SuspendLayout()
        Me.PanelBorderSummary.SuspendLayout()
        Me.PanelPaddingDateRange.SuspendLayout()
        Me.PanelBorderDateRange.ClientArea.SuspendLayout()
        Me.PanelBorderDateRange.SuspendLayout()
        Me.PanelPaddingInternalEffectivePeriod.SuspendLayout()
        CType(Me.ScheduleDefaultValueGroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ScheduleDefaultValueGroupBox.SuspendLayout()
        Me.PanelBorderEffectiveDefaultValue.SuspendLayout()
        CType(Me.EffectivePeriodGroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EffectivePeriodGroupBox.SuspendLayout()
        Me.PanelPaddingDateRangeMonth.SuspendLayout()
        Me.PanelBorderDateRangeMonth.ClientArea.SuspendLayout()
        Me.PanelBorderDateRangeMonth.SuspendLayout()
        Me.PanelBackColorDateRangeMonth.SuspendLayout()
        CType(Me.UltraMonthViewMulti3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPaddingDayMain.SuspendLayout()
        Me.PanelBorderDayMain.ClientArea.SuspendLayout()
        Me.PanelBorderDayMain.SuspendLayout()
        Me.SplitContainerDay.Panel1.SuspendLayout()
        Me.SplitContainerDay.Panel2.SuspendLayout()
        Me.SplitContainerDay.SuspendLayout()
        Me.PanelPaddingDayView.SuspendLayout()
        Me.PanelBorderDayView.ClientArea.SuspendLayout()
        Me.PanelBorderDayView.SuspendLayout()
        CType(Me.UltraDayView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPaddingTimeValue.SuspendLayout()
        Me.PanelPaddingMonthMain.SuspendLayout()
        Me.PanelBorderMonthMain.ClientArea.SuspendLayout()
        Me.PanelBorderMonthMain.SuspendLayout()
        Me.SplitContainerMonthRight.Panel1.SuspendLayout()
        Me.SplitContainerMonthRight.Panel2.SuspendLayout()
        Me.SplitContainerMonthRight.SuspendLayout()
        Me.PanelPaddingSpecialView.SuspendLayout()
        Me.PanelBorderSpecialView.ClientArea.SuspendLayout()
        Me.PanelBorderSpecialView.SuspendLayout()
        Me.SplitContainerMonthLeft.Panel1.SuspendLayout()
        Me.SplitContainerMonthLeft.Panel2.SuspendLayout()
        Me.SplitContainerMonthLeft.SuspendLayout()
        Me.PanelPaddingMonth.SuspendLayout()
        Me.PanelBorderMonth.ClientArea.SuspendLayout()
        Me.PanelBorderMonth.SuspendLayout()
        Me.PanelPadingBackMonth.SuspendLayout()
        CType(Me.UltraMonthViewMulti1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPaddingListView.SuspendLayout()
        Me.PanelBorderListView.ClientArea.SuspendLayout()
        Me.PanelBorderListView.SuspendLayout()
        CType(Me.UltraListView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPaddingButtons.SuspendLayout()
        Me.PanelBorderButtons.ClientArea.SuspendLayout()
        Me.PanelBorderButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelPaddingProperties
        '
        Me.PanelPaddingProperties.Controls.Add(Me.PanelBorderProperties)
        Me.PanelPaddingProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPaddingProperties.Location = New System.Drawing.Point(0, 0)
        Me.PanelPaddingProperties.Name = "PanelPaddingProperties"
        Me.PanelPaddingProperties.Size = New System.Drawing.Size(198, 179)
        Me.PanelPaddingProperties.TabIndex = 10
        '
        'PanelBorderProperties
        '
        '
        'PanelBorderProperties.ClientArea
        '
        Me.PanelBorderProperties.ClientArea.Controls.Add(Me.TableEventEditor1)
        Me.PanelBorderProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderProperties.Location = New System.Drawing.Point(0, 0)
        Me.PanelBorderProperties.Name = "PanelBorderProperties"
        Me.PanelBorderProperties.Size = New System.Drawing.Size(198, 179)
        Me.PanelBorderProperties.TabIndex = 0
        '
        'TableEventEditor1
        '
        Me.TableEventEditor1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.TableEventEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableEventEditor1.Location = New System.Drawing.Point(0, 0)
        Me.TableEventEditor1.Name = "TableEventEditor1"
        Me.TableEventEditor1.Size = New System.Drawing.Size(198, 179)
        Me.TableEventEditor1.TabIndex = 0
        '
        'CalendarLook
        '
        Me.CalendarLook.ViewStyle = CType(4, Infragistics.Win.UltraWinSchedule.ViewStyle)
        '
        'UltraCalendarInfo1
        '
        Me.UltraCalendarInfo1.MaxSelectedDays = 1200
        '
        'PanelBackground
        '
        '
        'PanelBackground.ClientArea
        '
        Me.PanelBackground.ClientArea.Controls.Add(Me.PanelPaddingSummary)
        Me.PanelBackground.ClientArea.Controls.Add(Me.PanelPaddingDateRange)
        Me.PanelBackground.ClientArea.Controls.Add(Me.PanelPaddingDayMain)
        Me.PanelBackground.ClientArea.Controls.Add(Me.PanelPaddingMonthMain)
        Me.PanelBackground.ClientArea.Controls.Add(Me.PanelPaddingButtons)
        Me.PanelBackground.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBackground.Location = New System.Drawing.Point(0, 0)
        Me.PanelBackground.Name = "PanelBackground"
        Me.PanelBackground.Size = New System.Drawing.Size(964, 631)
        Me.PanelBackground.TabIndex = 11
        '
        'PanelPaddingSummary
        '
        Me.PanelPaddingSummary.Controls.Add(Me.PanelBorderSummary)
        Me.PanelPaddingSummary.Location = New System.Drawing.Point(37, 480)
        Me.PanelPaddingSummary.Name = "PanelPaddingSummary"
        Me.PanelPaddingSummary.Size = New System.Drawing.Size(78, 30)
        Me.PanelPaddingSummary.TabIndex = 16
        '
        'PanelBorderSummary
        '
        Me.PanelBorderSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderSummary.Location = New System.Drawing.Point(0, 0)
        Me.PanelBorderSummary.Name = "PanelBorderSummary"
        Me.PanelBorderSummary.Size = New System.Drawing.Size(78, 30)
        Me.PanelBorderSummary.TabIndex = 0
        '
        'PanelPaddingDateRange
        '
        Me.PanelPaddingDateRange.Controls.Add(Me.PanelBorderDateRange)
        Me.PanelPaddingDateRange.Location = New System.Drawing.Point(413, 42)
        Me.PanelPaddingDateRange.Name = "PanelPaddingDateRange"
        Me.PanelPaddingDateRange.Padding = New System.Windows.Forms.Padding(3)
        Me.PanelPaddingDateRange.Size = New System.Drawing.Size(516, 515)
        Me.PanelPaddingDateRange.TabIndex = 15
        '
        'PanelBorderDateRange
        '
        '
        'PanelBorderDateRange.ClientArea
        '
        Me.PanelBorderDateRange.ClientArea.Controls.Add(Me.PanelPaddingInternalEffectivePeriod)
        Me.PanelBorderDateRange.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderDateRange.Location = New System.Drawing.Point(3, 3)
        Me.PanelBorderDateRange.Name = "PanelBorderDateRange"
        Me.PanelBorderDateRange.Size = New System.Drawing.Size(510, 509)
        Me.PanelBorderDateRange.TabIndex = 0
        '
        'PanelPaddingInternalEffectivePeriod
        '
        Me.PanelPaddingInternalEffectivePeriod.Controls.Add(Me.ScheduleDefaultValueGroupBox)
        Me.PanelPaddingInternalEffectivePeriod.Controls.Add(Me.EffectivePeriodGroupBox)
        Me.PanelPaddingInternalEffectivePeriod.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPaddingInternalEffectivePeriod.Location = New System.Drawing.Point(0, 0)
        Me.PanelPaddingInternalEffectivePeriod.Name = "PanelPaddingInternalEffectivePeriod"
        Me.PanelPaddingInternalEffectivePeriod.Padding = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.PanelPaddingInternalEffectivePeriod.Size = New System.Drawing.Size(510, 509)
        Me.PanelPaddingInternalEffectivePeriod.TabIndex = 18
        '
        'ScheduleDefaultValueGroupBox
        '
        Me.ScheduleDefaultValueGroupBox.BorderStyle = CType(12, Infragistics.Win.Misc.GroupBoxBorderStyle)
        Me.ScheduleDefaultValueGroupBox.ContentPadding.Bottom = 3
        Me.ScheduleDefaultValueGroupBox.ContentPadding.Top = 3
        Me.ScheduleDefaultValueGroupBox.Controls.Add(Me.PanelBorderEffectiveDefaultValue)
        Me.ScheduleDefaultValueGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.ScheduleDefaultValueGroupBox.Location = New System.Drawing.Point(3, 298)
        Me.ScheduleDefaultValueGroupBox.Name = "ScheduleDefaultValueGroupBox"
        Me.ScheduleDefaultValueGroupBox.Size = New System.Drawing.Size(504, 76)
        Me.ScheduleDefaultValueGroupBox.TabIndex = 17
        Me.ScheduleDefaultValueGroupBox.Text = "Schedule Default Value"
        Me.ScheduleDefaultValueGroupBox.Visible = False
        '
        'PanelBorderEffectiveDefaultValue
        '
        Me.PanelBorderEffectiveDefaultValue.BorderStyle = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.PanelBorderEffectiveDefaultValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderEffectiveDefaultValue.Location = New System.Drawing.Point(2, 19)
        Me.PanelBorderEffectiveDefaultValue.Name = "PanelBorderEffectiveDefaultValue"
        Me.PanelBorderEffectiveDefaultValue.Size = New System.Drawing.Size(500, 52)
        Me.PanelBorderEffectiveDefaultValue.TabIndex = 0
        '
        'EffectivePeriodGroupBox
        '
        Me.EffectivePeriodGroupBox.BorderStyle = CType(12, Infragistics.Win.Misc.GroupBoxBorderStyle)
        Me.EffectivePeriodGroupBox.ContentPadding.Bottom = 3
        Me.EffectivePeriodGroupBox.ContentPadding.Top = 6
        Me.EffectivePeriodGroupBox.Controls.Add(Me.EffectiveDateRangeProperties)
        Me.EffectivePeriodGroupBox.Controls.Add(Me.PanelPaddingDateRangeMonth)
        Me.EffectivePeriodGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.EffectivePeriodGroupBox.Location = New System.Drawing.Point(3, 1)
        Me.EffectivePeriodGroupBox.Name = "EffectivePeriodGroupBox"
        Me.EffectivePeriodGroupBox.Size = New System.Drawing.Size(504, 297)
        Me.EffectivePeriodGroupBox.TabIndex = 16
        Me.EffectivePeriodGroupBox.Text = "Effective Period"
        '
        'EffectiveDateRangeProperties
        '
        Me.EffectiveDateRangeProperties.BackColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(139, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.EffectiveDateRangeProperties.BorderOn = True
        Me.EffectiveDateRangeProperties.DefaultValueVisible = True
        Me.EffectiveDateRangeProperties.Dock = System.Windows.Forms.DockStyle.Top
        Me.EffectiveDateRangeProperties.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight
        Me.EffectiveDateRangeProperties.Location = New System.Drawing.Point(2, 159)
        Me.EffectiveDateRangeProperties.Name = "EffectiveDateRangeProperties"
        Me.EffectiveDateRangeProperties.NameVisible = False
        Me.EffectiveDateRangeProperties.Padding = New System.Windows.Forms.Padding(1)
        Me.EffectiveDateRangeProperties.PriorityVisible = False
        Me.EffectiveDateRangeProperties.Size = New System.Drawing.Size(500, 135)
        Me.EffectiveDateRangeProperties.TabIndex = 0
        '
        'PanelPaddingDateRangeMonth
        '
        Me.PanelPaddingDateRangeMonth.Controls.Add(Me.PanelBorderDateRangeMonth)
        Me.PanelPaddingDateRangeMonth.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelPaddingDateRangeMonth.Location = New System.Drawing.Point(2, 22)
        Me.PanelPaddingDateRangeMonth.Name = "PanelPaddingDateRangeMonth"
        Me.PanelPaddingDateRangeMonth.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.PanelPaddingDateRangeMonth.Size = New System.Drawing.Size(500, 137)
        Me.PanelPaddingDateRangeMonth.TabIndex = 14
        '
        'PanelBorderDateRangeMonth
        '
        Me.PanelBorderDateRangeMonth.BorderStyle = Infragistics.Win.UIElementBorderStyle.Dotted
        '
        'PanelBorderDateRangeMonth.ClientArea
        '
        Me.PanelBorderDateRangeMonth.ClientArea.Controls.Add(Me.PanelBackColorDateRangeMonth)
        Me.PanelBorderDateRangeMonth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderDateRangeMonth.Location = New System.Drawing.Point(4, 0)
        Me.PanelBorderDateRangeMonth.Name = "PanelBorderDateRangeMonth"
        Me.PanelBorderDateRangeMonth.Size = New System.Drawing.Size(492, 137)
        Me.PanelBorderDateRangeMonth.TabIndex = 0
        '
        'PanelBackColorDateRangeMonth
        '
        Me.PanelBackColorDateRangeMonth.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.PanelBackColorDateRangeMonth.Controls.Add(Me.UltraMonthViewMulti3)
        Me.PanelBackColorDateRangeMonth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBackColorDateRangeMonth.Location = New System.Drawing.Point(0, 0)
        Me.PanelBackColorDateRangeMonth.Name = "PanelBackColorDateRangeMonth"
        Me.PanelBackColorDateRangeMonth.Padding = New System.Windows.Forms.Padding(3)
        Me.PanelBackColorDateRangeMonth.Size = New System.Drawing.Size(490, 135)
        Me.PanelBackColorDateRangeMonth.TabIndex = 0
        '
        'UltraMonthViewMulti3
        '
        Me.UltraMonthViewMulti3.BackColor = System.Drawing.SystemColors.Window
        Me.UltraMonthViewMulti3.CalendarInfo = Me.UltraCalendarInfo2
        Me.UltraMonthViewMulti3.CalendarLook = Me.CalendarLook
        Me.UltraMonthViewMulti3.Dock = System.Windows.Forms.DockStyle.Top
        Me.UltraMonthViewMulti3.Location = New System.Drawing.Point(3, 3)
        Me.UltraMonthViewMulti3.MonthDimensions = New System.Drawing.Size(3, 1)
        Me.UltraMonthViewMulti3.Name = "UltraMonthViewMulti3"
        Me.UltraMonthViewMulti3.Size = New System.Drawing.Size(426, 124)
        Me.UltraMonthViewMulti3.TabIndex = 10
        Me.UltraMonthViewMulti3.TrailingDaysVisible = False
        '
        'UltraCalendarInfo2
        '
        '
        'UltraCalendarInfo2.DataBindingsForAppointments
        '
        Me.UltraCalendarInfo2.DataBindingsForAppointments.BindingContextControl = Me
        '
        'UltraCalendarInfo2.DataBindingsForOwners
        '
        Me.UltraCalendarInfo2.DataBindingsForOwners.BindingContextControl = Me
        '
        'PanelPaddingDayMain
        '
        Me.PanelPaddingDayMain.Controls.Add(Me.PanelBorderDayMain)
        Me.PanelPaddingDayMain.Location = New System.Drawing.Point(14, 39)
        Me.PanelPaddingDayMain.Name = "PanelPaddingDayMain"
        Me.PanelPaddingDayMain.Size = New System.Drawing.Size(374, 232)
        Me.PanelPaddingDayMain.TabIndex = 13
        '
        'PanelBorderDayMain
        '
        '
        'PanelBorderDayMain.ClientArea
        '
        Me.PanelBorderDayMain.ClientArea.Controls.Add(Me.SplitContainerDay)
        Me.PanelBorderDayMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderDayMain.Location = New System.Drawing.Point(0, 0)
        Me.PanelBorderDayMain.Name = "PanelBorderDayMain"
        Me.PanelBorderDayMain.Size = New System.Drawing.Size(374, 232)
        Me.PanelBorderDayMain.TabIndex = 0
        '
        'SplitContainerDay
        '
        Me.SplitContainerDay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerDay.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainerDay.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerDay.Name = "SplitContainerDay"
        '
        'SplitContainerDay.Panel1
        '
        Me.SplitContainerDay.Panel1.Controls.Add(Me.PanelPaddingDayView)
        '
        'SplitContainerDay.Panel2
        '
        Me.SplitContainerDay.Panel2.Controls.Add(Me.PanelPaddingTimeValue)
        Me.SplitContainerDay.Size = New System.Drawing.Size(374, 232)
        Me.SplitContainerDay.SplitterDistance = 172
        Me.SplitContainerDay.TabIndex = 0
        '
        'PanelPaddingDayView
        '
        Me.PanelPaddingDayView.Controls.Add(Me.PanelBorderDayView)
        Me.PanelPaddingDayView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPaddingDayView.Location = New System.Drawing.Point(0, 0)
        Me.PanelPaddingDayView.Name = "PanelPaddingDayView"
        Me.PanelPaddingDayView.Padding = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.PanelPaddingDayView.Size = New System.Drawing.Size(172, 232)
        Me.PanelPaddingDayView.TabIndex = 7
        '
        'PanelBorderDayView
        '
        Me.PanelBorderDayView.BorderStyle = Infragistics.Win.UIElementBorderStyle.Dotted
        '
        'PanelBorderDayView.ClientArea
        '
        Me.PanelBorderDayView.ClientArea.Controls.Add(Me.UltraDayView1)
        Me.PanelBorderDayView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderDayView.Location = New System.Drawing.Point(3, 3)
        Me.PanelBorderDayView.Name = "PanelBorderDayView"
        Me.PanelBorderDayView.Size = New System.Drawing.Size(169, 226)
        Me.PanelBorderDayView.TabIndex = 0
        '
        'UltraDayView1
        '
        Me.UltraDayView1.CalendarInfo = Me.UltraCalendarInfo1
        Me.UltraDayView1.CalendarLook = Me.CalendarLook
        Me.UltraDayView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraDayView1.Location = New System.Drawing.Point(0, 0)
        Me.UltraDayView1.Name = "UltraDayView1"
        Me.UltraDayView1.Size = New System.Drawing.Size(167, 224)
        Me.UltraDayView1.TabIndex = 0
        Me.UltraDayView1.Text = "DcDayView1"
        '
        'PanelPaddingTimeValue
        '
        Me.PanelPaddingTimeValue.Controls.Add(Me.AppointmentEditor2)
        Me.PanelPaddingTimeValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPaddingTimeValue.Location = New System.Drawing.Point(0, 0)
        Me.PanelPaddingTimeValue.Name = "PanelPaddingTimeValue"
        Me.PanelPaddingTimeValue.Padding = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.PanelPaddingTimeValue.Size = New System.Drawing.Size(198, 232)
        Me.PanelPaddingTimeValue.TabIndex = 1
        '
        'AppointmentEditor2
        '
        Me.AppointmentEditor2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.AppointmentEditor2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AppointmentEditor2.EnableDefaultValue = False
        Me.AppointmentEditor2.EnableTimeValue = True
        Me.AppointmentEditor2.Location = New System.Drawing.Point(0, 3)
        Me.AppointmentEditor2.Name = "AppointmentEditor2"
        Me.AppointmentEditor2.Size = New System.Drawing.Size(195, 226)
        Me.AppointmentEditor2.TabIndex = 0
        '
        'PanelPaddingMonthMain
        '
        Me.PanelPaddingMonthMain.Controls.Add(Me.PanelBorderMonthMain)
        Me.PanelPaddingMonthMain.Location = New System.Drawing.Point(14, 277)
        Me.PanelPaddingMonthMain.Name = "PanelPaddingMonthMain"
        Me.PanelPaddingMonthMain.Size = New System.Drawing.Size(374, 179)
        Me.PanelPaddingMonthMain.TabIndex = 12
        '
        'PanelBorderMonthMain
        '
        '
        'PanelBorderMonthMain.ClientArea
        '
        Me.PanelBorderMonthMain.ClientArea.Controls.Add(Me.SplitContainerMonthRight)
        Me.PanelBorderMonthMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderMonthMain.Location = New System.Drawing.Point(0, 0)
        Me.PanelBorderMonthMain.Name = "PanelBorderMonthMain"
        Me.PanelBorderMonthMain.Size = New System.Drawing.Size(374, 179)
        Me.PanelBorderMonthMain.TabIndex = 0
        '
        'SplitContainerMonthRight
        '
        Me.SplitContainerMonthRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerMonthRight.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainerMonthRight.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerMonthRight.Name = "SplitContainerMonthRight"
        '
        'SplitContainerMonthRight.Panel1
        '
        Me.SplitContainerMonthRight.Panel1.Controls.Add(Me.PanelPaddingSpecialView)
        '
        'SplitContainerMonthRight.Panel2
        '
        Me.SplitContainerMonthRight.Panel2.Controls.Add(Me.PanelPaddingProperties)
        Me.SplitContainerMonthRight.Size = New System.Drawing.Size(374, 179)
        Me.SplitContainerMonthRight.SplitterDistance = 172
        Me.SplitContainerMonthRight.TabIndex = 11
        '
        'PanelPaddingSpecialView
        '
        Me.PanelPaddingSpecialView.Controls.Add(Me.PanelBorderSpecialView)
        Me.PanelPaddingSpecialView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPaddingSpecialView.Location = New System.Drawing.Point(0, 0)
        Me.PanelPaddingSpecialView.Name = "PanelPaddingSpecialView"
        Me.PanelPaddingSpecialView.Size = New System.Drawing.Size(172, 179)
        Me.PanelPaddingSpecialView.TabIndex = 10
        '
        'PanelBorderSpecialView
        '
        '
        'PanelBorderSpecialView.ClientArea
        '
        Me.PanelBorderSpecialView.ClientArea.Controls.Add(Me.SplitContainerMonthLeft)
        Me.PanelBorderSpecialView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderSpecialView.Location = New System.Drawing.Point(0, 0)
        Me.PanelBorderSpecialView.Name = "PanelBorderSpecialView"
        Me.PanelBorderSpecialView.Size = New System.Drawing.Size(172, 179)
        Me.PanelBorderSpecialView.TabIndex = 0
        '
        'SplitContainerMonthLeft
        '
        Me.SplitContainerMonthLeft.BackColor = System.Drawing.Color.LightSteelBlue
        Me.SplitContainerMonthLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerMonthLeft.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainerMonthLeft.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerMonthLeft.Name = "SplitContainerMonthLeft"
        '
        'SplitContainerMonthLeft.Panel1
        '
        Me.SplitContainerMonthLeft.Panel1.Controls.Add(Me.PanelPaddingMonth)
        Me.SplitContainerMonthLeft.Panel1MinSize = 152
        '
        'SplitContainerMonthLeft.Panel2
        '
        Me.SplitContainerMonthLeft.Panel2.Controls.Add(Me.PanelPaddingListView)
        Me.SplitContainerMonthLeft.Size = New System.Drawing.Size(172, 179)
        Me.SplitContainerMonthLeft.SplitterDistance = 152
        Me.SplitContainerMonthLeft.TabIndex = 0
        '
        'PanelPaddingMonth
        '
        Me.PanelPaddingMonth.Controls.Add(Me.PanelBorderMonth)
        Me.PanelPaddingMonth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPaddingMonth.Location = New System.Drawing.Point(0, 0)
        Me.PanelPaddingMonth.Name = "PanelPaddingMonth"
        Me.PanelPaddingMonth.Padding = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.PanelPaddingMonth.Size = New System.Drawing.Size(152, 179)
        Me.PanelPaddingMonth.TabIndex = 12
        '
        'PanelBorderMonth
        '
        Me.PanelBorderMonth.BorderStyle = Infragistics.Win.UIElementBorderStyle.Dotted
        '
        'PanelBorderMonth.ClientArea
        '
        Me.PanelBorderMonth.ClientArea.Controls.Add(Me.PanelPadingBackMonth)
        Me.PanelBorderMonth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderMonth.Location = New System.Drawing.Point(3, 3)
        Me.PanelBorderMonth.Name = "PanelBorderMonth"
        Me.PanelBorderMonth.Size = New System.Drawing.Size(149, 173)
        Me.PanelBorderMonth.TabIndex = 0
        '
        'PanelPadingBackMonth
        '
        Me.PanelPadingBackMonth.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.PanelPadingBackMonth.Controls.Add(Me.UltraMonthViewMulti1)
        Me.PanelPadingBackMonth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPadingBackMonth.Location = New System.Drawing.Point(0, 0)
        Me.PanelPadingBackMonth.Name = "PanelPadingBackMonth"
        Me.PanelPadingBackMonth.Padding = New System.Windows.Forms.Padding(3)
        Me.PanelPadingBackMonth.Size = New System.Drawing.Size(147, 171)
        Me.PanelPadingBackMonth.TabIndex = 0
        '
        'UltraMonthViewMulti1
        '
        Me.UltraMonthViewMulti1.BackColor = System.Drawing.SystemColors.Window
        Me.UltraMonthViewMulti1.CalendarLook = Me.CalendarLook
        Me.UltraMonthViewMulti1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraMonthViewMulti1.Location = New System.Drawing.Point(3, 3)
        Me.UltraMonthViewMulti1.Name = "UltraMonthViewMulti1"
        Me.UltraMonthViewMulti1.Size = New System.Drawing.Size(142, 124)
        Me.UltraMonthViewMulti1.TabIndex = 10
        Me.UltraMonthViewMulti1.TrailingDaysVisible = False
        '
        'PanelPaddingListView
        '
        Me.PanelPaddingListView.Controls.Add(Me.PanelBorderListView)
        Me.PanelPaddingListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPaddingListView.Location = New System.Drawing.Point(0, 0)
        Me.PanelPaddingListView.Name = "PanelPaddingListView"
        Me.PanelPaddingListView.Padding = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.PanelPaddingListView.Size = New System.Drawing.Size(25, 179)
        Me.PanelPaddingListView.TabIndex = 7
        '
        'PanelBorderListView
        '
        Me.PanelBorderListView.BorderStyle = Infragistics.Win.UIElementBorderStyle.Dotted
        '
        'PanelBorderListView.ClientArea
        '
        Me.PanelBorderListView.ClientArea.Controls.Add(Me.UltraListView1)
        Me.PanelBorderListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderListView.Location = New System.Drawing.Point(0, 3)
        Me.PanelBorderListView.Name = "PanelBorderListView"
        Me.PanelBorderListView.Size = New System.Drawing.Size(25, 173)
        Me.PanelBorderListView.TabIndex = 0
        '
        'UltraListView1
        '
        Me.UltraListView1.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraListView1.GroupHeadersVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance1.FontData.BoldAsString = "True"
        UltraListViewGroup1.Appearance = Appearance1
        UltraListViewGroup1.Key = "Date"
        UltraListViewGroup1.Text = "Date"
        Appearance2.FontData.BoldAsString = "True"
        UltraListViewGroup2.Appearance = Appearance2
        UltraListViewGroup2.Key = "DateRange"
        UltraListViewGroup2.Text = "Date Range"
        Appearance3.FontData.BoldAsString = "True"
        UltraListViewGroup3.Appearance = Appearance3
        UltraListViewGroup3.Key = "WeekAndDay"
        UltraListViewGroup3.Text = "Week And Day"
        Me.UltraListView1.Groups.AddRange(New Infragistics.Win.UltraWinListView.UltraListViewGroup() {UltraListViewGroup1, UltraListViewGroup2, UltraListViewGroup3})
        Me.UltraListView1.ItemSettings.HideSelection = False
        Me.UltraListView1.Location = New System.Drawing.Point(0, 0)
        Me.UltraListView1.MainColumn.AllowMoving = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraListView1.MainColumn.AllowSizing = Infragistics.Win.DefaultableBoolean.[True]
        Me.UltraListView1.MainColumn.AllowSorting = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraListView1.MainColumn.DataType = GetType(Integer)
        Me.UltraListView1.MainColumn.Key = "Number"
        Me.UltraListView1.MainColumn.Text = "Priority"
        Me.UltraListView1.MainColumn.VisiblePositionInDetailsView = 0
        Me.UltraListView1.MainColumn.Width = 70
        Me.UltraListView1.Name = "UltraListView1"
        Me.UltraListView1.ShowGroups = False
        Me.UltraListView1.Size = New System.Drawing.Size(23, 171)
        UltraListViewSubItemColumn1.AllowMoving = Infragistics.Win.DefaultableBoolean.[False]
        UltraListViewSubItemColumn1.AllowSorting = Infragistics.Win.DefaultableBoolean.[False]
        UltraListViewSubItemColumn1.Key = "Type"
        UltraListViewSubItemColumn1.ShowSortIndicators = Infragistics.Win.DefaultableBoolean.[True]
        UltraListViewSubItemColumn1.Text = "Type"
        UltraListViewSubItemColumn1.VisibleInDetailsView = Infragistics.Win.DefaultableBoolean.[True]
        UltraListViewSubItemColumn1.VisibleInTilesView = Infragistics.Win.DefaultableBoolean.[True]
        UltraListViewSubItemColumn1.VisibleInToolTip = Infragistics.Win.DefaultableBoolean.[True]
        UltraListViewSubItemColumn1.VisiblePositionInDetailsView = 2
        UltraListViewSubItemColumn1.Width = 120
        UltraListViewSubItemColumn2.AllowMoving = Infragistics.Win.DefaultableBoolean.[False]
        UltraListViewSubItemColumn2.AllowSizing = Infragistics.Win.DefaultableBoolean.[True]
        UltraListViewSubItemColumn2.AllowSorting = Infragistics.Win.DefaultableBoolean.[False]
        UltraListViewSubItemColumn2.DataType = GetType(String)
        UltraListViewSubItemColumn2.Key = "Description"
        UltraListViewSubItemColumn2.ShowSortIndicators = Infragistics.Win.DefaultableBoolean.[True]
        UltraListViewSubItemColumn2.Text = "Description"
        UltraListViewSubItemColumn2.VisibleInDetailsView = Infragistics.Win.DefaultableBoolean.[True]
        UltraListViewSubItemColumn2.VisibleInTilesView = Infragistics.Win.DefaultableBoolean.[True]
        UltraListViewSubItemColumn2.VisibleInToolTip = Infragistics.Win.DefaultableBoolean.[True]
        UltraListViewSubItemColumn2.VisiblePositionInDetailsView = 4
        UltraListViewSubItemColumn2.Width = 460
        UltraListViewSubItemColumn3.AllowMoving = Infragistics.Win.DefaultableBoolean.[False]
        UltraListViewSubItemColumn3.AllowSizing = Infragistics.Win.DefaultableBoolean.[True]
        UltraListViewSubItemColumn3.AllowSorting = Infragistics.Win.DefaultableBoolean.[False]
        UltraListViewSubItemColumn3.DataType = GetType(String)
        UltraListViewSubItemColumn3.Key = "Name"
        UltraListViewSubItemColumn3.Text = "Name"
        UltraListViewSubItemColumn3.VisiblePositionInDetailsView = 1
        UltraListViewSubItemColumn3.Width = 120
        UltraListViewSubItemColumn4.AllowMoving = Infragistics.Win.DefaultableBoolean.[True]
        UltraListViewSubItemColumn4.AllowSizing = Infragistics.Win.DefaultableBoolean.[True]
        UltraListViewSubItemColumn4.AllowSorting = Infragistics.Win.DefaultableBoolean.[False]
        UltraListViewSubItemColumn4.Key = "Stat"
        UltraListViewSubItemColumn4.Text = "Date Status"
        UltraListViewSubItemColumn4.VisiblePositionInDetailsView = 3
        UltraListViewSubItemColumn4.Width = 320
        Me.UltraListView1.SubItemColumns.AddRange(New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn() {UltraListViewSubItemColumn1, UltraListViewSubItemColumn2, UltraListViewSubItemColumn3, UltraListViewSubItemColumn4})
        Me.UltraListView1.TabIndex = 9
        Me.UltraListView1.Text = "UltraListView2"
        Me.UltraListView1.View = CType(0, Infragistics.Win.UltraWinListView.UltraListViewStyle)
        Me.UltraListView1.ViewSettingsDetails.AutoFitColumns = CType(1, Infragistics.Win.UltraWinListView.AutoFitColumns)
        Me.UltraListView1.ViewSettingsDetails.ColumnAutoSizeMode = CType(8, Infragistics.Win.UltraWinListView.ColumnAutoSizeMode)
        Me.UltraListView1.ViewSettingsDetails.ColumnHeaderStyle = CType(4, Infragistics.Win.HeaderStyle)
        Me.UltraListView1.ViewSettingsDetails.FullRowSelect = True
        '
        'PanelPaddingButtons
        '
        Me.PanelPaddingButtons.Controls.Add(Me.PanelBorderButtons)
        Me.PanelPaddingButtons.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelPaddingButtons.Location = New System.Drawing.Point(0, 0)
        Me.PanelPaddingButtons.Name = "PanelPaddingButtons"
        Me.PanelPaddingButtons.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.PanelPaddingButtons.Size = New System.Drawing.Size(964, 30)
        Me.PanelPaddingButtons.TabIndex = 14
        '
        'PanelBorderButtons
        '
        Me.PanelBorderButtons.BorderStyle = Infragistics.Win.UIElementBorderStyle.Dotted
        '
        'PanelBorderButtons.ClientArea
        '
        Me.PanelBorderButtons.ClientArea.Controls.Add(Me.StateButtonSummary)
        Me.PanelBorderButtons.ClientArea.Controls.Add(Me.StateButtonDateRange)
        Me.PanelBorderButtons.ClientArea.Controls.Add(Me.ComboBoxCurrentControl)
        Me.PanelBorderButtons.ClientArea.Controls.Add(Me.StateButtonMonth)
        Me.PanelBorderButtons.ClientArea.Controls.Add(Me.StateButtonDay)
        Me.PanelBorderButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderButtons.Location = New System.Drawing.Point(3, 0)
        Me.PanelBorderButtons.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelBorderButtons.Name = "PanelBorderButtons"
        Me.PanelBorderButtons.Size = New System.Drawing.Size(958, 30)
        Me.PanelBorderButtons.TabIndex = 2
        Me.PanelBorderButtons.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'StateButtonSummary
        '
        Me.StateButtonSummary.ActionName = "Visible"
        Me.StateButtonSummary.BackColor = System.Drawing.Color.White
        Me.StateButtonSummary.BackImage = Nothing
        Me.StateButtonSummary.BaseColor = System.Drawing.Color.LightCyan
        Me.StateButtonSummary.BorderColor = System.Drawing.Color.RoyalBlue
        Me.StateButtonSummary.ButtonColor = System.Drawing.Color.CornflowerBlue
        Me.StateButtonSummary.CornerRadius = 0
        Me.StateButtonSummary.Dock = System.Windows.Forms.DockStyle.Left
        Me.StateButtonSummary.GlowColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StateButtonSummary.GroupName = "A"
        Me.StateButtonSummary.HighlightColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.StateButtonSummary.HoverHighlightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StateButtonSummary.Image = Nothing
        Me.StateButtonSummary.Location = New System.Drawing.Point(372, 0)
        Me.StateButtonSummary.Margin = New System.Windows.Forms.Padding(0)
        Me.StateButtonSummary.Name = "StateButtonSummary"
        Me.StateButtonSummary.PressedHighlightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StateButtonSummary.Size = New System.Drawing.Size(124, 28)
        Me.StateButtonSummary.TabIndex = 1
        Me.StateButtonSummary.Text = "Summary"
        Me.StateButtonSummary.Visible = False
        '
        'StateButtonDateRange
        '
        Me.StateButtonDateRange.ActionName = "Visible"
        Me.StateButtonDateRange.BackColor = System.Drawing.Color.White
        Me.StateButtonDateRange.BackImage = Nothing
        Me.StateButtonDateRange.BaseColor = System.Drawing.Color.LightCyan
        Me.StateButtonDateRange.BorderColor = System.Drawing.Color.RoyalBlue
        Me.StateButtonDateRange.ButtonColor = System.Drawing.Color.CornflowerBlue
        Me.StateButtonDateRange.CornerRadius = 0
        Me.StateButtonDateRange.Dock = System.Windows.Forms.DockStyle.Left
        Me.StateButtonDateRange.GlowColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StateButtonDateRange.GroupName = "A"
        Me.StateButtonDateRange.HighlightColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.StateButtonDateRange.HoverHighlightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StateButtonDateRange.Image = Nothing
        Me.StateButtonDateRange.Location = New System.Drawing.Point(248, 0)
        Me.StateButtonDateRange.Margin = New System.Windows.Forms.Padding(0)
        Me.StateButtonDateRange.Name = "StateButtonDateRange"
        Me.StateButtonDateRange.PressedHighlightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StateButtonDateRange.Size = New System.Drawing.Size(124, 28)
        Me.StateButtonDateRange.TabIndex = 1
        Me.StateButtonDateRange.Text = "Effective Period"
        '
        'ComboBoxCurrentControl
        '
        Me.ComboBoxCurrentControl.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxCurrentControl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCurrentControl.FormattingEnabled = True
        Me.ComboBoxCurrentControl.Location = New System.Drawing.Point(744, 4)
        Me.ComboBoxCurrentControl.MaxDropDownItems = 10
        Me.ComboBoxCurrentControl.Name = "ComboBoxCurrentControl"
        Me.ComboBoxCurrentControl.Size = New System.Drawing.Size(199, 21)
        Me.ComboBoxCurrentControl.TabIndex = 2
        '
        'StateButtonMonth
        '
        Me.StateButtonMonth.ActionName = "Visible"
        Me.StateButtonMonth.BackColor = System.Drawing.Color.White
        Me.StateButtonMonth.BackImage = Nothing
        Me.StateButtonMonth.BaseColor = System.Drawing.Color.LightCyan
        Me.StateButtonMonth.BorderColor = System.Drawing.Color.RoyalBlue
        Me.StateButtonMonth.ButtonColor = System.Drawing.Color.CornflowerBlue
        Me.StateButtonMonth.Checked = True
        Me.StateButtonMonth.CornerRadius = 0
        Me.StateButtonMonth.Dock = System.Windows.Forms.DockStyle.Left
        Me.StateButtonMonth.GlowColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StateButtonMonth.GroupName = "A"
        Me.StateButtonMonth.HighlightColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.StateButtonMonth.HoverHighlightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StateButtonMonth.Image = Nothing
        Me.StateButtonMonth.Location = New System.Drawing.Point(124, 0)
        Me.StateButtonMonth.Margin = New System.Windows.Forms.Padding(0)
        Me.StateButtonMonth.Name = "StateButtonMonth"
        Me.StateButtonMonth.PressedHighlightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StateButtonMonth.Size = New System.Drawing.Size(124, 28)
        Me.StateButtonMonth.TabIndex = 1
        Me.StateButtonMonth.Text = "Special Events"
        '
        'StateButtonDay
        '
        Me.StateButtonDay.ActionName = Nothing
        Me.StateButtonDay.BackColor = System.Drawing.Color.White
        Me.StateButtonDay.BackImage = Nothing
        Me.StateButtonDay.BaseColor = System.Drawing.Color.LightCyan
        Me.StateButtonDay.BorderColor = System.Drawing.Color.RoyalBlue
        Me.StateButtonDay.ButtonColor = System.Drawing.Color.CornflowerBlue
        Me.StateButtonDay.CornerRadius = 0
        Me.StateButtonDay.Dock = System.Windows.Forms.DockStyle.Left
        Me.StateButtonDay.GlowColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StateButtonDay.GroupName = "A"
        Me.StateButtonDay.HighlightColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.StateButtonDay.HoverHighlightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StateButtonDay.Image = Nothing
        Me.StateButtonDay.Location = New System.Drawing.Point(0, 0)
        Me.StateButtonDay.Margin = New System.Windows.Forms.Padding(0)
        Me.StateButtonDay.Name = "StateButtonDay"
        Me.StateButtonDay.PressedHighlightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.StateButtonDay.Size = New System.Drawing.Size(124, 28)
        Me.StateButtonDay.TabIndex = 1
        Me.StateButtonDay.Text = "Weekly Schedule"
        '
        'MainControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelBackground)
        Me.Name = "MainControl"
        Me.Size = New System.Drawing.Size(964, 631)
        Me.PanelPaddingProperties.ResumeLayout(False)
        Me.PanelBorderProperties.ClientArea.ResumeLayout(False)
        Me.PanelBorderProperties.ResumeLayout(False)
        Me.PanelBackground.ClientArea.ResumeLayout(False)
        Me.PanelBackground.ResumeLayout(False)
        Me.PanelPaddingSummary.ResumeLayout(False)
        Me.PanelBorderSummary.ResumeLayout(False)
        Me.PanelPaddingDateRange.ResumeLayout(False)
        Me.PanelBorderDateRange.ClientArea.ResumeLayout(False)
        Me.PanelBorderDateRange.ResumeLayout(False)
        Me.PanelPaddingInternalEffectivePeriod.ResumeLayout(False)
        CType(Me.ScheduleDefaultValueGroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScheduleDefaultValueGroupBox.ResumeLayout(False)
        Me.PanelBorderEffectiveDefaultValue.ResumeLayout(False)
        CType(Me.EffectivePeriodGroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EffectivePeriodGroupBox.ResumeLayout(False)
        Me.PanelPaddingDateRangeMonth.ResumeLayout(False)
        Me.PanelBorderDateRangeMonth.ClientArea.ResumeLayout(False)
        Me.PanelBorderDateRangeMonth.ResumeLayout(False)
        Me.PanelBackColorDateRangeMonth.ResumeLayout(False)
        CType(Me.UltraMonthViewMulti3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPaddingDayMain.ResumeLayout(False)
        Me.PanelBorderDayMain.ClientArea.ResumeLayout(False)
        Me.PanelBorderDayMain.ResumeLayout(False)
        Me.SplitContainerDay.Panel1.ResumeLayout(False)
        Me.SplitContainerDay.Panel2.ResumeLayout(False)
        Me.SplitContainerDay.ResumeLayout(False)
        Me.PanelPaddingDayView.ResumeLayout(False)
        Me.PanelBorderDayView.ClientArea.ResumeLayout(False)
        Me.PanelBorderDayView.ResumeLayout(False)
        CType(Me.UltraDayView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPaddingTimeValue.ResumeLayout(False)
        Me.PanelPaddingMonthMain.ResumeLayout(False)
        Me.PanelBorderMonthMain.ClientArea.ResumeLayout(False)
        Me.PanelBorderMonthMain.ResumeLayout(False)
        Me.SplitContainerMonthRight.Panel1.ResumeLayout(False)
        Me.SplitContainerMonthRight.Panel2.ResumeLayout(False)
        Me.SplitContainerMonthRight.ResumeLayout(False)
        Me.PanelPaddingSpecialView.ResumeLayout(False)
        Me.PanelBorderSpecialView.ClientArea.ResumeLayout(False)
        Me.PanelBorderSpecialView.ResumeLayout(False)
        Me.SplitContainerMonthLeft.Panel1.ResumeLayout(False)
        Me.SplitContainerMonthLeft.Panel2.ResumeLayout(False)
        Me.SplitContainerMonthLeft.ResumeLayout(False)
        Me.PanelPaddingMonth.ResumeLayout(False)
        Me.PanelBorderMonth.ClientArea.ResumeLayout(False)
        Me.PanelBorderMonth.ResumeLayout(False)
        Me.PanelPadingBackMonth.ResumeLayout(False)
        CType(Me.UltraMonthViewMulti1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPaddingListView.ResumeLayout(False)
        Me.PanelBorderListView.ClientArea.ResumeLayout(False)
        Me.PanelBorderListView.ResumeLayout(False)
        CType(Me.UltraListView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPaddingButtons.ResumeLayout(False)
        Me.PanelBorderButtons.ClientArea.ResumeLayout(False)
        Me.PanelBorderButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelPaddingProperties As System.Windows.Forms.Panel
    Friend WithEvents PanelBorderProperties As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents CalendarLook As Infragistics.Win.UltraWinSchedule.UltraCalendarLook
    Friend WithEvents UltraCalendarInfo1 As Infragistics.Win.UltraWinSchedule.UltraCalendarInfo
    Friend WithEvents PanelBackground As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents SplitContainerMonthRight As System.Windows.Forms.SplitContainer
    Friend WithEvents PanelPaddingSpecialView As System.Windows.Forms.Panel
    Friend WithEvents PanelBorderSpecialView As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents SplitContainerMonthLeft As System.Windows.Forms.SplitContainer
    Friend WithEvents PanelPaddingMonth As System.Windows.Forms.Panel
    Friend WithEvents PanelBorderMonth As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents PanelPadingBackMonth As System.Windows.Forms.Panel
    Friend WithEvents UltraMonthViewMulti1 As Infragistics.Win.UltraWinSchedule.UltraMonthViewMulti
    Friend WithEvents PanelPaddingListView As System.Windows.Forms.Panel
    Friend WithEvents PanelBorderListView As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraListView1 As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents PanelPaddingMonthMain As System.Windows.Forms.Panel
    Friend WithEvents PanelBorderMonthMain As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents PanelPaddingDayMain As System.Windows.Forms.Panel
    Friend WithEvents PanelBorderDayMain As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents SplitContainerDay As System.Windows.Forms.SplitContainer
    Friend WithEvents PanelPaddingDayView As System.Windows.Forms.Panel
    Friend WithEvents PanelBorderDayView As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraDayView1 As Infragistics.Win.UltraWinSchedule.UltraDayView
    Friend WithEvents PanelPaddingButtons As System.Windows.Forms.Panel
    Friend WithEvents PanelBorderButtons As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents StateButtonDay As Braretix.Win.Controls.Office2007StateButton
    Friend WithEvents StateButtonDateRange As Braretix.Win.Controls.Office2007StateButton
    Friend WithEvents StateButtonMonth As Braretix.Win.Controls.Office2007StateButton
    Friend WithEvents StateButtonSummary As Braretix.Win.Controls.Office2007StateButton
    Friend WithEvents PanelPaddingSummary As System.Windows.Forms.Panel
    Friend WithEvents PanelBorderSummary As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents PanelPaddingDateRange As System.Windows.Forms.Panel
    Friend WithEvents PanelBorderDateRange As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents PanelPaddingDateRangeMonth As System.Windows.Forms.Panel
    Friend WithEvents PanelBorderDateRangeMonth As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraMonthViewMulti3 As Infragistics.Win.UltraWinSchedule.UltraMonthViewMulti
    Friend WithEvents TableEventEditor1 As Braretix.Scheduler.UI.Controls.TableEventEditor
    Friend WithEvents AppointmentEditor2 As Braretix.Scheduler.AppointmentEditor
    Friend WithEvents PanelBackColorDateRangeMonth As System.Windows.Forms.Panel
    Friend WithEvents ComboBoxCurrentControl As System.Windows.Forms.ComboBox
    Friend WithEvents PanelPaddingTimeValue As System.Windows.Forms.Panel
    Friend WithEvents UltraCalendarInfo2 As Infragistics.Win.UltraWinSchedule.UltraCalendarInfo
    Friend WithEvents EffectiveDateRangeProperties As Braretix.Scheduler.UI.Controls.CalendarEntryProperties
    Friend WithEvents EffectivePeriodGroupBox As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents ScheduleDefaultValueGroupBox As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents PanelPaddingInternalEffectivePeriod As System.Windows.Forms.Panel
    Friend WithEvents PanelBorderEffectiveDefaultValue As Infragistics.Win.Misc.UltraPanel
End Class
