' Builds its whole layout in code. A top-down FlowLayoutPanel fills the control and holds labelled
' rows for type, name, priority and calendar, then a date group box, a spacer and the
' default-value control. AddRow wraps each editor in a fixed-size panel with a docked label and
' returns that panel. The visibility properties use those panels to hide whole rows. The date
' group box holds both the date-range panel and the date-part panel. The public properties forward
' straight to these panels, so changes take effect at once.
Imports Braretix.Scheduler.Model.Enums

Namespace UI.Controls
''' <summary>
''' The fields of a calendar entry or special event: recurring type, name, priority, the date
''' parts (week day, day, week, month, year, date picker), the date range, the referenced
''' calendar and the schedule default value. CalendarEntryManager fills the combos and shows the
''' panels the recurring type needs.
''' </summary>
Public Class CalendarEntryProperties
    Inherits System.Windows.Forms.UserControl

#Region "Public properties"

    ''' <summary>
    ''' The setter changes both the main panel and the date-range panel, while PanelDate stays
    ''' top-down; the getter reads only the main panel.
    ''' </summary>
    <ComponentModel.Category("Braretix"), ComponentModel.Description("Define the flow direction"), ComponentModel.DisplayName("Flow Direction"), ComponentModel.DefaultValue(FlowDirection.TopDown)>
    Public Property FlowDirection As FlowDirection
        Get
            Return Me.PanelFlowLayoutBackGround.FlowDirection
        End Get
        Set(value As FlowDirection)
            Me.PanelFlowLayoutBackGround.FlowDirection = value
            Me.PanelDateRange.FlowDirection = value
        End Set
    End Property

    ''' <summary>
    ''' Hides or shows the whole row panel, so the label and the text box go together.
    ''' </summary>
    <ComponentModel.Category("Braretix"), ComponentModel.Description("Show the name"), ComponentModel.DefaultValue(True)>
    Public Property NameVisible As Boolean
        Get
            Return Me.PanelName.Visible
        End Get
        Set(value As Boolean)
            Me.PanelName.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Hides the row panel, so the Priority label and its combo are hidden together.
    ''' </summary>
    <ComponentModel.Category("Braretix"), ComponentModel.Description("Show the priority"), ComponentModel.DefaultValue(True)>
    Public Property PriorityVisible As Boolean
        Get
            Return Me.PanelPriority.Visible
        End Get
        Set(value As Boolean)
            Me.PanelPriority.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Starts hidden, because InitializeComponent creates the control with Visible = False.
    ''' </summary>
    <ComponentModel.Category("Braretix"), ComponentModel.Description("Show the schedule default value"), ComponentModel.DefaultValue(False)>
    Public Property DefaultValueVisible As Boolean
        Get
            Return Me.ScheduleDefaultValue1.Visible
        End Get
        Set(value As Boolean)
            Me.ScheduleDefaultValue1.Visible = value
        End Set
    End Property

    <ComponentModel.Category("Braretix"), ComponentModel.Description("Draw a border around the control"), ComponentModel.DefaultValue(False)>
    Public Property BorderOn As Boolean
        Get
            ' Any border style other than None counts as on; the setter uses only FixedSingle or
            ' None.
            Return Me.BorderStyle <> BorderStyle.None
        End Get
        Set(value As Boolean)
            Me.BorderStyle = If(value, BorderStyle.FixedSingle, BorderStyle.None)
        End Set
    End Property

    ''' <summary>
    ''' The recurring type selected when the manager starts.
    ''' </summary>
    <ComponentModel.Category("Braretix"), ComponentModel.Description("Initial recurring type"), ComponentModel.DefaultValue(RecurringType.DateRange)>
    Public Property RecurringType As RecurringType = RecurringType.DateRange

    ''' <summary>
    ''' Whether the recurring type can be chosen (the head panel is shown).
    ''' </summary>
    <ComponentModel.Category("Braretix"), ComponentModel.Description("The recurring type can be changed"), ComponentModel.DefaultValue(True)>
    Public Property TypeChangeable As Boolean = True

#End Region

    ''' <summary>
    ''' InitializeComponent must run here, because every public property reads the panels it
    ''' creates.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Every row panel is 185 by 24 pixels, with a 57-pixel label docked left.
    ''' </summary>
    Private Function AddRow(ByVal parent As Control, ByVal text As String, ByVal value As Control) As Panel
        Dim panel As New Panel With {.Size = New Size(185, 24)}
        Dim label As New Infragistics.Win.Misc.UltraLabel With {.Text = text, .Dock = DockStyle.Left, .Width = 57}
        ' The value control is added before the label, so the label is docked first and takes its
        ' 57 pixels. The value fills the remaining 128 of the 185 pixels.
        value.Dock = DockStyle.Fill
        panel.Controls.Add(value)
        panel.Controls.Add(label)
        parent.Controls.Add(panel)
        ' The panel, not the editor, is returned so callers can hide the whole row.
        Return panel
    End Function

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.PanelFlowLayoutBackGround = New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
        Me.ComboBoxRecurringType = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Me.TextBoxName = New TextBox
        Me.ComboPriority = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Me.ComboBoxCalendar = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Me.ComboBoxWeekDay = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Me.ComboBoxDay = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Me.ComboBoxWeek = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Me.ComboBoxMonth = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Me.ComboBoxYear = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Me.DateTimeEditor = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.GroupBoxDate = New Infragistics.Win.Misc.UltraGroupBox With {.Text = "Date", .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
        Me.PanelDate = New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoSize = True}
        Me.PanelDateRange = New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoSize = True}
        Me.StartRange = New DateRangeWithGroupBox With {.Title = "Start Date"}
        Me.EndRange = New DateRangeWithGroupBox With {.Title = "End Date"}
        Me.PanelSpace = New Panel With {.Size = New Size(185, 6)}
        Me.ScheduleDefaultValue1 = New ScheduleDefaultValue With {.Visible = False}

        Me.PanelHead = AddRow(Me.PanelFlowLayoutBackGround, "Type", Me.ComboBoxRecurringType)
        Me.PanelName = AddRow(Me.PanelFlowLayoutBackGround, "Name", Me.TextBoxName)
        Me.PanelPriority = AddRow(Me.PanelFlowLayoutBackGround, "Priority", Me.ComboPriority)
        Me.PanelReference = AddRow(Me.PanelFlowLayoutBackGround, "Calendar", Me.ComboBoxCalendar)
        Me.PanelWeekDay = AddRow(Me.PanelDate, "Week Day", Me.ComboBoxWeekDay)
        Me.PanelDay = AddRow(Me.PanelDate, "Day", Me.ComboBoxDay)
        Me.PanelWeek = AddRow(Me.PanelDate, "Week", Me.ComboBoxWeek)
        Me.PanelMonth = AddRow(Me.PanelDate, "Month", Me.ComboBoxMonth)
        Me.PanelYear = AddRow(Me.PanelDate, "Year", Me.ComboBoxYear)
        Me.PanelDateTimePicker = AddRow(Me.PanelDate, "Date", Me.DateTimeEditor)
        Me.PanelDateRange.Controls.Add(Me.StartRange)
        Me.PanelDateRange.Controls.Add(Me.EndRange)
        Me.GroupBoxDate.Controls.Add(Me.PanelDateRange)
        Me.GroupBoxDate.Controls.Add(Me.PanelDate)
        Me.PanelFlowLayoutBackGround.Controls.Add(Me.GroupBoxDate)
        Me.PanelFlowLayoutBackGround.Controls.Add(Me.PanelSpace)
        Me.PanelFlowLayoutBackGround.Controls.Add(Me.ScheduleDefaultValue1)

        Me.Controls.Add(Me.PanelFlowLayoutBackGround)
        Me.Name = "CalendarEntryProperties"
        Me.Size = New Size(195, 584)
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' The outer top-down flow panel, which scrolls instead of wrapping.
    ''' </summary>
    Friend WithEvents PanelFlowLayoutBackGround As FlowLayoutPanel
    ''' <summary>
    ''' The "Type" row, shown when the recurring type may be chosen.
    ''' </summary>
    Friend WithEvents PanelHead As Panel
    Friend WithEvents ComboBoxRecurringType As ComboBox
    Friend WithEvents PanelName As Panel
    Friend WithEvents TextBoxName As TextBox
    Friend WithEvents PanelPriority As Panel
    Friend WithEvents ComboPriority As ComboBox
    Friend WithEvents PanelReference As Panel
    Friend WithEvents ComboBoxCalendar As ComboBox
    Friend WithEvents GroupBoxDate As Infragistics.Win.Misc.UltraGroupBox
    ''' <summary>
    ''' Holds the date-part rows from Week Day through Date, in that order.
    ''' </summary>
    Friend WithEvents PanelDate As FlowLayoutPanel
    Friend WithEvents PanelWeekDay As Panel
    Friend WithEvents ComboBoxWeekDay As ComboBox
    Friend WithEvents PanelDay As Panel
    Friend WithEvents ComboBoxDay As ComboBox
    Friend WithEvents PanelWeek As Panel
    Friend WithEvents ComboBoxWeek As ComboBox
    Friend WithEvents PanelMonth As Panel
    Friend WithEvents ComboBoxMonth As ComboBox
    Friend WithEvents PanelYear As Panel
    Friend WithEvents ComboBoxYear As ComboBox
    Friend WithEvents PanelDateTimePicker As Panel
    Friend WithEvents DateTimeEditor As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    ''' <summary>
    ''' Holds the start and end ranges and follows the FlowDirection property.
    ''' </summary>
    Friend WithEvents PanelDateRange As FlowLayoutPanel
    Friend WithEvents StartRange As DateRangeWithGroupBox
    Friend WithEvents EndRange As DateRangeWithGroupBox
    ''' <summary>
    ''' A fixed 6-pixel gap between the date group box and the default value.
    ''' </summary>
    Friend WithEvents PanelSpace As Panel
    ''' <summary>
    ''' Shown or hidden through DefaultValueVisible.
    ''' </summary>
    Friend WithEvents ScheduleDefaultValue1 As ScheduleDefaultValue
End Class
End Namespace
