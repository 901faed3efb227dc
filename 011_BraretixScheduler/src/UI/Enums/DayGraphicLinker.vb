Namespace UI.Enums
''' <summary>
''' Keeps the day, month and year combo boxes and the date editor in step with the day, month and
''' year held by the DateInfo base. A change on either side is copied to the other, and then a
''' "DateChanged" PropertyChanged is raised.
''' </summary>
Public Class DayGraphicLinker
    Inherits Model.Data.DateInfo
    Implements IDisposable

#Region " Private Members "

    Private m_DateTimePicker As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private m_ComboboxDay As ComboBox
    Private m_ComboboxMonth As ComboBox
    Private m_ComboboxYear As ComboBox
    ''' <summary>
    ''' While True, the change handlers ignore combo and editor events. This stops a programmatic
    ''' update of one side from bouncing back through the other side's handler.
    ''' </summary>
    Private m_Manual As Boolean = False
    Private m_Owner As Managers.CalendarEntryManager
    Private m_Disposed As Boolean = False
    ''' <summary>
    ''' The constructor always overwrites this, so the True here is never seen by FillComboBox.
    ''' </summary>
    Private m_IsDateRange As Boolean = True

#End Region

#Region " Events "

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As Model.Events.PropertyChangedArgs)
    Public Event ReleaseFocuse(ByVal sender As Object, ByVal e As Model.Events.PropertyChangedArgs)

#End Region

#Region " Properties "
    ''' <summary>
    ''' is this datagraphic object support datarange in Combobox.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsDateRange() As Boolean
        Get
            Return m_IsDateRange
        End Get
        Protected Set(ByVal value As Boolean)
            m_IsDateRange = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the current item related to the owner of the DayGraphicLinker
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Link("CurrentItem")> Public ReadOnly Property CurrentItem() As Items.SpecialDayEventItem
        Get
            ' Reads through m_Owner, so this throws if no owner was ever set.
            Return m_Owner.ResultValue
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the owner of the DayGraphicLinker
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Owner() As Managers.CalendarEntryManager
        Get
            Return m_Owner
        End Get
        Protected Set(ByVal value As Managers.CalendarEntryManager)
            ' This setter never writes m_Owner itself. It only hands the old value, the new value
            ' and the name string to OnPropertyChanging, and the same applies to the other
            ' properties routed through it.
            OnPropertyChanging(m_Owner, value, "Owner")
        End Set
    End Property

    ''' <summary>
    ''' Gset or sets the Day 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>when modified the DateTimePicker value is modified)</remarks>
    Public Overloads Property Day() As StaticDayMenu
        Get
            Return ToDayEnum(MyBase.Day)
        End Get
        Set(ByVal value As StaticDayMenu)
            Dim currentValue As StaticDayMenu = ToDayEnum(MyBase.Day)
            ' Nothing happens when the value is unchanged, so repeating the same value raises no
            ' event and leaves the combo alone. Otherwise the base value, the combo selection and
            ' a PropertyChanged carrying new and old values follow, in that order.
            If Not currentValue.Equals(value) Then
                MyBase.Day = ToDay(value)
                Scheduler.Tool.Enum.SetDefaultItemByNumericValue(ComboboxDay, value)
                RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, value, currentValue, "Day"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the selected month
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Property Month() As StaticMonthMenu
        Get
            Return ToMonthEnum(MyBase.Month)
        End Get
        Set(ByVal value As StaticMonthMenu)
            Dim currentValue As StaticMonthMenu = ToMonthEnum(MyBase.Month)
            If Not currentValue.Equals(value) Then
                MyBase.Month = ToMonth(value)
                Scheduler.Tool.Enum.SetDefaultItemByNumericValue(ComboboxMonth, value)
                RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, value, currentValue, "Month"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the selected year
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Property Year() As StaticYearMenu
        Get
            Return ToYearEnum(MyBase.Year)
        End Get
        Set(ByVal value As StaticYearMenu)
            Dim currentValue As StaticYearMenu = ToYearEnum(MyBase.Year)
            If Not currentValue.Equals(value) Then
                MyBase.Year = ToYear(value)
                Scheduler.Tool.Enum.SetDefaultItemByNumericValue(ComboboxYear, value, value)
                RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, value, currentValue, "Year"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' gets  the datetimepicker value (should be complete date)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DateTimePicker() As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Get
            Return m_DateTimePicker
        End Get
        Protected Set(ByVal value As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor)
            OnPropertyChanging(m_DateTimePicker, value, "DateTimePicker")
        End Set
    End Property

    ''' <summary>
    ''' The strings are looked up by reflection at runtime: "SelectedItem" and "Items" are ComboBox
    ''' member names and "Index" is the EnumEditorItem member. Renaming them compiles fine but
    ''' breaks the link when it runs.
    ''' </summary>
    <Link(GetType(EnumEditorItem), "SelectedItem", "Items", "Index", "DateRangeDay")> Public Property ComboboxDay() As ComboBox
        Get
            Return m_ComboboxDay
        End Get
        Protected Set(ByVal value As ComboBox)
            OnPropertyChanging(m_ComboboxDay, value, "ComboboxDay")
        End Set
    End Property

    <Link(GetType(EnumEditorItem), "SelectedItem", "Items", "Index", "DateRangeMonth")> Public Property ComboboxMonth() As ComboBox
        Get
            Return m_ComboboxMonth
        End Get
        Protected Set(ByVal value As ComboBox)
            OnPropertyChanging(m_ComboboxMonth, value, "ComboboxMonth")
        End Set
    End Property

    <Link(GetType(EnumEditorItem), "SelectedItem", "Items", "Index", "DateRangeYear")> Public Property ComboboxYear() As ComboBox
        Get
            Return m_ComboboxYear
        End Get
        Protected Set(ByVal value As ComboBox)
            OnPropertyChanging(m_ComboboxYear, value, "ComboboxYear")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the manual flag affecting events to be raised or not
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Manual() As Boolean
        Get
            Return m_Manual
        End Get
        Set(ByVal value As Boolean)
            ' Goes through OnPropertyChanging, so each toggle of Manual can itself raise a
            ' PropertyChanged named "Manual".
            OnPropertyChanging(m_Manual, value, "Manual")
        End Set
    End Property

    ''' <summary>
    ''' Gets or tells whether this entity is disposed
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Disposed() As Boolean
        Get
            Return m_Disposed
        End Get
        Protected Set(ByVal value As Boolean)
            OnPropertyChanging(m_Disposed, value, "Disposed")
        End Set
    End Property

#End Region

#Region " Constructor and Destructor "

    ''' <summary>
    ''' Creates a new instance of the DayGraphicLinker
    ''' </summary>
    ''' <param name="owner"></param>
    ''' <param name="editor"></param>
    ''' <param name="comboDay"></param>
    ''' <param name="comboMonth"></param>
    ''' <param name="comboYear"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal owner As Managers.CalendarEntryManager, ByVal editor As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor, ByVal comboDay As ComboBox, ByVal comboMonth As ComboBox, ByVal comboYear As ComboBox, ByVal isDateRange As Boolean)
        ' Every part starts as Any, so the date means "any date" until a selection or SetDate
        ' changes it.
        MyBase.New(StaticYearMenu.Any, StaticMonthMenu.Any, StaticDayMenu.Any, StaticWeekDayMenu.Any) 'set default values
        Me.Owner = owner
        Me.DateTimePicker = editor
        Me.ComboboxDay = comboDay
        Me.ComboboxMonth = comboMonth
        Me.ComboboxYear = comboYear
        ' Must be set before FillComboBox, which chooses the day and month lists from it.
        Me.IsDateRange = isDateRange
        ' Filling happens before AddHandlers so that populating the lists cannot reach the change
        ' handlers. A Nothing control here or in AddHandlers throws.
        FillComboBox()
        AddHandlers()
    End Sub

#End Region

#Region " Private Methods "

#Region " Events Management "

    ''' <summary>
    ''' All three combos share one handler. This list must mirror AddHandlers exactly, or a handler
    ''' stays attached after Dispose.
    ''' </summary>
    Private Sub RemoveHandlers()
        RemoveHandler m_ComboboxDay.SelectedIndexChanged, AddressOf ComboboxDaySelectedIndexChanged
        RemoveHandler m_ComboboxMonth.SelectedIndexChanged, AddressOf ComboboxDaySelectedIndexChanged
        RemoveHandler m_ComboboxYear.SelectedIndexChanged, AddressOf ComboboxDaySelectedIndexChanged
        RemoveHandler m_DateTimePicker.ValueChanged, AddressOf TimeDatePickerValueChanged
    End Sub

    Private Sub AddHandlers()
        AddHandler m_ComboboxDay.SelectedIndexChanged, AddressOf ComboboxDaySelectedIndexChanged
        AddHandler m_ComboboxMonth.SelectedIndexChanged, AddressOf ComboboxDaySelectedIndexChanged
        AddHandler m_ComboboxYear.SelectedIndexChanged, AddressOf ComboboxDaySelectedIndexChanged
        AddHandler m_DateTimePicker.ValueChanged, AddressOf TimeDatePickerValueChanged
    End Sub

#End Region

    ''' <summary>
    ''' Fills the combobox content for days, month and years
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillComboBox()
        ' Suppresses the sync handlers while the lists are rebuilt.
        Manual = True
        ' Date-range mode passes extra numeric values beyond 255 to the fill helper, so the two
        ' modes give different day and month lists.
        If IsDateRange Then
            'Day
            Scheduler.Tool.Enum.FillComboWithEnum(Of StaticDayMenu)(Me.ComboboxDay, 255, 32, 33, 34)
            'Month
            Scheduler.Tool.Enum.FillComboWithEnum(Of StaticMonthMenu)(Me.ComboboxMonth, 255, 13, 14)
        Else
            'Day
            Scheduler.Tool.Enum.FillComboWithEnum(Of StaticDayMenu)(Me.ComboboxDay, 255)
            'Month
            Scheduler.Tool.Enum.FillComboWithEnum(Of StaticMonthMenu)(Me.ComboboxMonth, 255)
        End If
        'Year
        Dim currentStartYear As Integer = SchedulerApplication.StartingDate.Year - EncodeYearOffSet
        Scheduler.Tool.Enum.FillComboWithEnumWithRange(Of StaticYearMenu)(Me.ComboboxYear, currentStartYear - 1, 254, 255, New Integer() {255})
        'no need to set the default item, it is entirely managed when combobox selection
        DateTimePicker.FormatString = """N\/A"""
        Manual = False
    End Sub

#Region " Events On Linked Controls "

    ''' <summary>
    ''' Handles spin days box click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ComboboxDaySelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Manual Then
            ComboBoxToDateTimerPicker()
            ' Old and new values are empty strings, so subscribers must read Day, Month and Year
            ' themselves.
            RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, "", "", "DateChanged"))
        End If
    End Sub

    ''' <summary>
    ''' Handles date time picker value changed occuring
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TimeDatePickerValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'changing the datetimepicker value change selection in Comboboxes
        If Not Manual Then
            DateTimePickerToComboBox()
            RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, "", "", "DateChanged"))
        End If
    End Sub

#End Region

#Region " Link Management "

#Region " Control Value <--> DateTimePicker Value "

    ''' <summary>
    ''' Updates the date from the combobox selections and shows it in the date time picker
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ComboBoxToDateTimerPicker()
        ' Day, Month and Year are written below. Each write moves its own combo, and this flag
        ' keeps that from re-entering ComboboxDaySelectedIndexChanged.
        Manual = True
        Try
            Day = CType(If(ComboboxDay.SelectedItem IsNot Nothing, CType(ComboboxDay.SelectedItem, EnumEditorItem).Index, StaticDayMenu.Any), StaticDayMenu)
            Month = CType(If(ComboboxMonth.SelectedItem IsNot Nothing, CType(ComboboxMonth.SelectedItem, EnumEditorItem).Index, StaticMonthMenu.Any), StaticMonthMenu)
            Year = CType(If(ComboboxYear.SelectedItem IsNot Nothing, CType(ComboboxYear.SelectedItem, EnumEditorItem).Index, StaticYearMenu.Any), StaticYearMenu)
            ' if the date time picker should be modified
            Select Case True
                Case Day.Equals(StaticDayMenu.Any), Month.Equals(StaticMonthMenu.Any), Year.Equals(StaticYearMenu.Any), Day.Equals(StaticDayMenu.LastDay), Day.Equals(StaticDayMenu.OddDays), Day.Equals(StaticDayMenu.EvenDays), Month.Equals(StaticMonthMenu.OddMonths), Month.Equals(StaticMonthMenu.EvenMonths)
                    DateTimePicker.FormatString = """N\/A"""
                Case Else
                    DateTimePicker.DateTime = MyBase.ToSystemDate()
            End Select
        Catch ex As Exception
        End Try
        ' Always reached because the catch swallows everything, so the guard is reset after every
        ' sync.
        Manual = False
    End Sub

    Private Sub DateTimePickerToComboBox()
        ' An empty editor value leaves the combos and the date untouched.
        If DateTimePicker.Value IsNot Nothing Then
            Manual = True
            Try
                ' If converting any part fails, the catch puts all three parts back to Any. That
                ' way a partly applied date is never left behind.
                SetDate(CDate(DateTimePicker.Value))
                'and format properly for complete date
                DateTimePicker.FormatString = ""
            Catch ex As Exception
                DateTimePicker.FormatString = """N\/A"""
                Day = StaticDayMenu.Any
                Month = StaticMonthMenu.Any
                Year = StaticYearMenu.Any
            End Try
            Manual = False
        End If
    End Sub

#End Region

#End Region

#End Region

    ''' <summary>
    ''' Parts are set one at a time. Each one that changes raises its own PropertyChanged, and with
    ''' Manual False a combo change may also resync the editor.
    ''' </summary>
    Public Sub SetDate(ByVal value As Date)
        Day = ToDayEnum(value.Day)
        Month = ToMonthEnum(value.Month)
        Year = ToYearEnum(value.Year)
    End Sub

    ''' <summary>
    ''' Called to set only a day of the month asked
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub SetDateOfMonth(ByVal value As Integer)
        ' Fixes only the day of the month and makes month and year wildcards.
        Day = ToDayEnum(value)
        Month = StaticMonthMenu.Any
        Year = StaticYearMenu.Any
    End Sub

#Region " Inherited Functions "

    ''' <summary>
    ''' Called when a member is being changed
    ''' </summary>
    ''' <param name="reference"></param>
    ''' <param name="value"></param>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
        ' The helper decides whether the change applies. PropertyChanged is raised, and True
        ' returned, only when it does.
        If Scheduler.Tool.RunTime.OnPropertyChanging(Me, reference, value, name) Then
            RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, value, reference, name))
            Return True
        End If
        Return False
    End Function

    Private Sub DayGraphicLinker_PropertyChanged(ByVal sender As Object, ByVal e As Model.Events.PropertyChangedArgs) Handles Me.PropertyChanged

        Select Case e.PropertyName
            Case "Application"
        End Select

    End Sub

#Region "Dispose"

    ''' <summary>
    ''' Dispose 
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only unhooks the control events. The controls themselves are not disposed here and
        ' remain usable by whoever holds them.
        If Not Disposed Then
            If disposing Then
                RemoveHandlers()
            End If
        End If
        Disposed = True
    End Sub

    ''' <summary>
    ''' Dispose 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Compares the binary date between the current object Day and the argument against month and year
    ''' </summary>
    ''' <param name="day"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompareBinaryDateMultiple(ByVal day As Infragistics.Win.UltraWinSchedule.Day) As Scheduler.Tool.Generic.MultipleItems(Of String, Scheduler.Model.Enums.CompareResult)
        ' CByte throws OverflowException unless the day, month and year minus EncodeYearOffSet
        ' each fall in 0 to 255.
        Return CompareBinaryDateMultiple(CByte(day.DayNumber), CByte(day.Month.MonthNumber), CByte(day.Month.Year.YearNumber - EncodeYearOffSet))
    End Function

    ''' <summary>
    ''' Compares the binary date and return success when all results are succeded
    ''' </summary>
    ''' <param name="day"></param>
    ''' <param name="month"></param>
    ''' <param name="year"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompareBinaryDateMultiple(day As Byte, month As Byte, year As Byte) As Scheduler.Tool.Generic.MultipleItems(Of String, Scheduler.Model.Enums.CompareResult)
        ' Gives one result per part under the keys "day", "month" and "year". No combined verdict
        ' is formed, so the caller decides how to merge them.
        Dim result As Scheduler.Tool.Generic.MultipleItems(Of String, Scheduler.Model.Enums.CompareResult)
        'we return for each number, whether it is success or not
        result = New Scheduler.Tool.Generic.MultipleItems(Of String, Scheduler.Model.Enums.CompareResult)( _
                 New String() {"day", "month", "year"}, _
                 New Scheduler.Model.Enums.CompareResult() { _
                     Scheduler.Tool.RunTime.CompareValue(CByte(Scheduler.Model.Data.DateInfo.ToDay(Me.Day)), day), _
                     Scheduler.Tool.RunTime.CompareValue(CByte(Scheduler.Model.Data.DateInfo.ToMonth(Me.Month)), month), _
                     Scheduler.Tool.RunTime.CompareValue(CByte(Scheduler.Model.Data.DateInfo.ToYear(Me.Year)), year) _
                 } _
            )
        Return result
    End Function

    ''' <summary>
    ''' Compares the binary date and return success when all results are succeded
    ''' </summary>
    ''' <param name="day"></param>
    ''' <param name="month"></param>
    ''' <param name="year"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompareBinaryDate(day As Byte, month As Byte, year As Byte) As Scheduler.Model.Enums.CompareResult
        'we return for each number, whether it is success or not
        Dim yearResult As Scheduler.Model.Enums.CompareResult = Scheduler.Tool.RunTime.CompareValue(CByte(Scheduler.Model.Data.DateInfo.ToYear(Me.Year)), year)
        ' Compares year, then month, then day, and the first part that differs decides. Circular
        ' counts as a match at year and month so the comparison goes on to the next part.
        If Not yearResult = Scheduler.Model.Enums.CompareResult.Circular AndAlso Not yearResult = Scheduler.Model.Enums.CompareResult.Equals Then
            'year unequals
            Return yearResult
        Else
            Dim monthResult As Scheduler.Model.Enums.CompareResult = Scheduler.Tool.RunTime.CompareValue(CByte(Scheduler.Model.Data.DateInfo.ToMonth(Me.Month)), month)
            If Not monthResult = Scheduler.Model.Enums.CompareResult.Circular AndAlso Not monthResult = Scheduler.Model.Enums.CompareResult.Equals Then
                'year equals but not month
                Return monthResult
            Else
                'year and month equals
                Dim dayResult As Scheduler.Model.Enums.CompareResult = Scheduler.Tool.RunTime.CompareValue(CByte(Scheduler.Model.Data.DateInfo.ToDay(Me.Day)), day)
                ' Turning Circular into Equals here means this method never returns Circular.
                If dayResult = Scheduler.Model.Enums.CompareResult.Circular Then
                    dayResult = Scheduler.Model.Enums.CompareResult.Equals
                End If
                Return dayResult
            End If
        End If
    End Function

    ''' <summary>
    ''' Compares the binary date between the current object Day and the argument against month and year
    ''' </summary>
    ''' <param name="day"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompareDate(ByVal day As Infragistics.Win.UltraWinSchedule.Day) As Scheduler.Model.Enums.CompareResult
        ' The same byte range rule applies as in CompareBinaryDateMultiple.
        Return CompareBinaryDate(CByte(day.DayNumber), CByte(day.Month.MonthNumber), CByte(day.Month.Year.YearNumber - EncodeYearOffSet))
    End Function

    ''' <summary>
    ''' Tell whether this dategraphic supports all dates (any selected)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsSupportAnyDate() As Boolean
        ' The weekday held by the base is not checked, only day, month and year.
        Return Me.Day = StaticDayMenu.Any AndAlso Me.Month = StaticMonthMenu.Any AndAlso Me.Year = StaticYearMenu.Any
    End Function

#End Region

End Class
End Namespace
