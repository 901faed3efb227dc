' Keeps a combo box in step with either a schedule's default value or an appointment's value,
' chosen by IsScheduleDefaultValueControl. After construction wires the combo and application
' events, Initialize runs LoadData to fill the list and set the starting text: enum names in a
' fixed drop-down list, or one clamped numeric item in an editable box. Edits flow back through
' ComboBoxValueTextChanged, which validates and then writes through Schedule.SetValue or
' SetAppointmentValue. Enter and loss of focus go through UpdateValue instead. Every handler
' shares the Manual flag: code sets it while changing the combo itself, so the events this causes
' are ignored rather than written back.
Imports System.Runtime.CompilerServices
Imports Braretix.Common
Imports Braretix.Scheduler.Drawing.UIItem
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.Utils
Imports System.Math
Imports NLog
Imports Infragistics.Win
Imports Braretix.Scheduler.Model


Namespace UI.Managers

    Public Class ValueManager
        Implements IDisposable
        Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.UI)

        Private m_ComboBoxValue As ComboBox
        Private m_Disposed As Boolean = False
        ''' <summary>
        ''' Re-entrancy guard. While True, the combo, key and editor handlers return early, so
        ''' changes made by this class are not written back to the schedule or appointment.
        ''' </summary>
        Private m_Manual As Boolean = False

        Private m_Application As SchedulerApplication
        Private m_Schedule As Schedule
        ''' <summary>
        ''' True means the combo edits the schedule's default value; False means it edits
        ''' Appointment, which must then be set before Initialize.
        ''' </summary>
        Private m_IsScheduleDefaultValueControl As Boolean = False
        Private m_Appointment As DCAppointment
        ''' <summary>
        ''' Hidden proxy that carries the combo's text and selection to the event agent's
        ''' KeyDownEvent, which takes a TextBox.
        ''' </summary>
        Private m_TextBox As TextBox

        Private m_Editor As EmbeddableEditorBase

        Public Property Appointment As DCAppointment
            Get
                Return m_Appointment
            End Get
            Set(value As DCAppointment)
                m_Appointment = value
            End Set
        End Property

        Public Property IsScheduleDefaultValueControl As Boolean
            Get
                Return m_IsScheduleDefaultValueControl
            End Get
            Set(value As Boolean)
                m_IsScheduleDefaultValueControl = value
            End Set
        End Property

        Public Property Schedule As Schedule
            Get
                Return m_Schedule
            End Get
            Set(value As Schedule)
                m_Schedule = value
            End Set
        End Property


        ''' <summary>
        ''' Application
        ''' </summary>
        Public Property Application As SchedulerApplication
            Get
                Return m_Application
            End Get
            Protected Set(value As SchedulerApplication)
                OnPropertyChanging(m_Application, value)
            End Set
        End Property

        ''' <summary>
        ''' Disposed
        ''' </summary>
        Public Property Disposed As Boolean
            Get
                Return m_Disposed
            End Get
            Protected Set(value As Boolean)
                OnPropertyChanging(m_Disposed, value)
            End Set
        End Property

        ''' <summary>
        ''' ComboBoxValue
        ''' </summary>
        Public Property ComboBoxValue As ComboBox
            Get
                Return m_ComboBoxValue
            End Get
            Protected Set(value As ComboBox)
                OnPropertyChanging(m_ComboBoxValue, value)
            End Set
        End Property

        ''' <summary>
        ''' Manual
        ''' </summary>
        Public Property Manual As Boolean
            Get
                Return m_Manual
            End Get
            Set(value As Boolean)
                OnPropertyChanging(m_Manual, value)
            End Set
        End Property

        Public Property Editor As EmbeddableEditorBase
            Get
                Return m_Editor
            End Get
            Set(value As EmbeddableEditorBase)
                OnPropertyChanging(m_Editor, value)
            End Set
        End Property


        Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)

        ''' <summary>
        ''' Manual stays True for the whole constructor, and the handlers are attached last, so no
        ''' event fires while setup is still partly done. AddHandlers uses m_Application, so
        ''' Application must be set before it runs.
        ''' </summary>
        Public Sub New(ByVal owner As SchedulerApplication, ByVal value As ComboBox, ByVal defaultValueControl As Boolean)
            Manual = True
            IsScheduleDefaultValueControl = defaultValueControl
            Schedule = owner.ScheduleManager.Schedule
            Application = owner

            ComboBoxValue = value
            ' An empty strip replaces the control's default context menu.
            ComboBoxValue.ContextMenuStrip = New ContextMenuStrip()
            m_TextBox = New TextBox()
            AddHandlers()
            Manual = False
        End Sub

        ''' <summary>
        ''' TextChanged and SelectedIndexChanged share one handler, so typing and picking an item
        ''' both take the same save path. LostFocus and the Enter key both end in UpdateValue.
        ''' </summary>
        Private Sub AddHandlers()
            AddHandler m_ComboBoxValue.KeyDown, AddressOf ComboBoxValueKeyDown
            AddHandler m_ComboBoxValue.LostFocus, AddressOf TextBoxLostFocus
            AddHandler m_ComboBoxValue.SelectedIndexChanged, AddressOf ComboBoxValueTextChanged
            AddHandler m_ComboBoxValue.TextChanged, AddressOf ComboBoxValueTextChanged
            AddHandler m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
        End Sub

        ''' <summary>
        ''' Detaches exactly the handlers AddHandlers attached, plus the ValueChanged handler of
        ''' whichever Editor is current.
        ''' </summary>
        Private Sub RemoveHandlers()
            RemoveHandler m_ComboBoxValue.KeyDown, AddressOf ComboBoxValueKeyDown
            RemoveHandler m_ComboBoxValue.SelectedIndexChanged, AddressOf ComboBoxValueTextChanged
            RemoveHandler m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
            RemoveHandler m_ComboBoxValue.LostFocus, AddressOf TextBoxLostFocus
            RemoveHandler m_ComboBoxValue.TextChanged, AddressOf ComboBoxValueTextChanged

            If Editor IsNot Nothing Then
                RemoveHandler Editor.ValueChanged, AddressOf EditorValueChanged
            End If
        End Sub

        ''' <summary>
        ''' Scans the items in order and selects the first one whose Index equals defaultValue. If
        ''' nothing matches, the selection is left as it was. Every item must be an EnumEditorItem,
        ''' or the loop's cast fails.
        ''' </summary>
        Private Sub SetDefaultItemByNumericValue(ByVal combo As ComboBox, ByVal defaultValue As Integer)
            For Each item As EnumEditorItem In combo.Items
                If item.Index.Equals(defaultValue) Then
                    combo.SelectedItem = item
                    Exit For
                End If
            Next item
        End Sub

        ''' <summary>
        ''' Same scan as the numeric version, but matches on the item's Name with a case-sensitive
        ''' Equals.
        ''' </summary>
        Private Sub SetDefaultItemByName(ByVal combo As ComboBox, ByVal defaultValue As String)
            For Each item As EnumEditorItem In combo.Items
                If item.Name.Equals(defaultValue) Then
                    combo.SelectedItem = item
                    Exit For
                End If
            Next item
        End Sub

        ''' <summary>
        ''' Saves Manual and forces it True, so clearing and refilling the combo does not trigger a
        ''' save. The saved value is restored on both exits, including the early return.
        ''' </summary>
        Private Sub LoadData()
            Dim f As Boolean = Manual
            Manual = True
            ComboBoxValue.Items.Clear()

            ' With no schedule or no type, the combo is left empty.
            If Schedule Is Nothing OrElse Schedule.Type Is Nothing Then
                Manual = f
                Return
            End If

            Dim scheduleType As ScheduleType = Tool.Convert.GetScheduleTypeByType(Schedule.Type)
            ' Converts a stored default whose runtime type differs from Schedule.Type before it is
            ' clamped and displayed.
            If (Not Tool.Text.IsValueNull(Schedule.DefaultValue)) AndAlso (Not Schedule.DefaultValue.GetType Is Schedule.Type) Then
                Schedule.DefaultValue = Tool.Convert.ToValue(scheduleType, Schedule.DefaultValue, Schedule.Type)
            End If
            Dim defaultItem As Object = GetDefaultItem(Schedule.DefaultValue, Schedule.Type)

            If Schedule.Type.IsEnum Then
                ComboBoxValue.DropDownStyle = ComboBoxStyle.DropDownList
                Tool.Enum.FillComboWithType(ComboBoxValue, Schedule.Type)
            Else
                ComboBoxValue.DropDownStyle = ComboBoxStyle.DropDown
                If defaultItem IsNot Nothing Then
                    AddNumericItem(CStr(defaultItem))
                End If
            End If

            Tool.Enum.SetDefaultItemByObject(ComboBoxValue, defaultItem, Schedule.TypeCode)
            Manual = f
        End Sub

        ''' <summary>
        ''' Returns Nothing in appointment mode or when the value is empty. Otherwise it clamps the
        ''' value to the type's valid region. For example, with a region of 0 to 100 and a value of
        ''' 150, Min gives 100 and Max(0, 100) keeps 100; a value of -5 becomes Max(0, -5) = 0.
        ''' </summary>
        Private Function GetDefaultItem(ByVal value As Object, ByVal typevalue As Type) As Object
            If Not IsScheduleDefaultValueControl OrElse Tool.Text.IsValueNull(value) Then
                Return Nothing
            End If

            Dim region As Tool.Generic.MultipleItems(Of Interval, Double)
            region = Tool.Convert.GetValidValueRegion(typevalue)

            Return Tool.Convert.ToValue(CStr(Max(region(Interval.Start), Min(CDbl(value), region(Interval.End)))), typevalue)
        End Function

        ''' <summary>
        ''' Disposing also disposes the combo box this manager was given, so that combo cannot be
        ''' reused afterwards. Disposed is set to True even when called with disposing False.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Disposed Then
                If disposing Then
                    RemoveHandlers()
                    Tool.RunTime.Dispose(ComboBoxValue)
                    m_TextBox.Dispose()
                End If
            End If
            Disposed = True
        End Sub

        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Call after construction, once Schedule (and Appointment in appointment mode) is in
        ''' place. LoadData restores Manual to the True set here, and the text is assigned while the
        ''' guard is still on, so the initial display is not saved back.
        ''' </summary>
        Public Sub Initialize()
            Manual = True

            LoadData()
            If IsScheduleDefaultValueControl Then
                ComboBoxValue.Text = CStr(Schedule.DefaultValue)
            Else
                ComboBoxValue.Text = Appointment.Subject
            End If
            Manual = False
        End Sub

        ''' <summary>
        ''' In DropDownList (enum) mode, keys are left to the combo. Enter commits through
        ''' UpdateValue, and every other key is passed to the schedule's event agent.
        ''' </summary>
        Private Sub ComboBoxValueKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If Manual Then Return
            If ComboBoxValue.DropDownStyle = ComboBoxStyle.DropDownList Then
                Return
            End If

            Select Case e.KeyCode
                Case Keys.Enter
                    UpdateValue()

                Case Else
                    TreatKeyDownEvent(e)
            End Select
        End Sub

        ''' <summary>
        ''' Copies the text and caret selection into the hidden TextBox so the agent sees the same
        ''' editing state. The agent is looked up through the application's current schedule, not
        ''' through the Schedule property.
        ''' </summary>
        Private Sub TreatKeyDownEvent(e As KeyEventArgs)
            m_TextBox.Text = ComboBoxValue.Text
            m_TextBox.SelectionStart = ComboBoxValue.SelectionStart
            m_TextBox.SelectionLength = ComboBoxValue.SelectionLength
            Tool.RunTime.EventAgents(0)(Application.ScheduleManager.Schedule.EventAgentKey).KeyDownEvent(m_TextBox, e)
        End Sub

        ''' <summary>
        ''' Checks in a fixed order. A selected item is always valid. Empty or non-numeric text is
        ''' invalid. Typed text for an enum type is invalid. An out-of-range number adds its clamped
        ''' value as a new selected item and still counts as valid. Selecting that item raises the
        ''' combo's change events again from within this call.
        ''' </summary>
        Private Function IsDataValid() As Boolean
            Dim correctedvalue As Double = 0

            If ComboBoxValue.SelectedItem IsNot Nothing Then
                Return True
            ElseIf String.IsNullOrEmpty(ComboBoxValue.Text) OrElse (Not IsNumeric(ComboBoxValue.Text)) Then
                Return False
            ElseIf Schedule.Type.IsEnum Then
                Return False
            ElseIf Not IsNumericValueValid(Tool.Convert.ToDouble(Tool.Convert.ToLocalDecimalExpression(ComboBoxValue.Text)), correctedvalue) Then
                AddNumericItem(correctedvalue.ToString)
            End If

            Return True
        End Function

        ''' <summary>
        ''' Limits follow the schedule type: the single-precision range for Float, the 32-bit signed
        ''' and unsigned ranges for the integer types. For any other type both limits stay 0, so
        ''' only 0 passes. Example: 3000000000 for SignedInteger is above 2147483647, so
        ''' correctedValue becomes 2147483647, a message is shown and False is returned.
        ''' </summary>
        Private Function IsNumericValueValid(ByVal value As Double, ByRef correctedValue As Double) As Boolean
            Dim maxValue As Double
            Dim minValue As Double
            Dim scheduleType As ScheduleType = Tool.Convert.GetScheduleTypeByType(Schedule.Type)

            Select Case scheduleType
                Case ScheduleType.Float
                    maxValue = 3.4028234663852886E+38
                    minValue = -3.4028234663852886E+38

                Case ScheduleType.SignedInteger
                    maxValue = 2147483647
                    minValue = -2147483648

                Case ScheduleType.UnsignedInteger
                    maxValue = 4294967295
                    minValue = 0
            End Select

            Select Case value
                Case Is < minValue
                    correctedValue = minValue

                Case Is > maxValue
                    correctedValue = maxValue

                Case minValue To maxValue
                    Return True
            End Select

            MessageBox.Show($"The value {value.ToString()} is out of the range [{minValue.ToString()}, {maxValue.ToString()}].")
            Return False
        End Function
        ''' <summary>
        ''' Serves both TextChanged and SelectedIndexChanged. Validation runs before Manual is set,
        ''' so validation that adds an item can re-enter this handler. Errors are logged rather than
        ''' rethrown, and Manual is reset after the Try, so the guard is cleared even when saving
        ''' fails.
        ''' </summary>
        Private Sub ComboBoxValueTextChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Manual Then Return
            If IsValidTextReady(ComboBoxValue.Text) Then
                Manual = True
                Try
                    If IsScheduleDefaultValueControl Then
                        ' Writes only when there is no default yet or the stored default is not
                        ' equal to the combo text. Listeners then get a "DefaultValueChanged"
                        ' event with the schedule and its new default.
                        If Schedule.DefaultValue Is Nothing OrElse (Not Schedule.DefaultValue.Equals(ComboBoxValue.Text)) Then
                            Schedule.SetValue(GetValidValue())
                            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Schedule, Schedule.DefaultValue, Schedule.DefaultValue, "DefaultValueChanged"))
                        End If
                    Else
                        SetAppointmentValue()
                    End If

                Catch ex As Exception
                    Logger.Error("An error occurred while saving event value:", ex)
                End Try
                Manual = False
            End If
        End Sub

        ''' <summary>
        ''' Boolean and enumerated types are ready only once an item is selected. Every other type
        ''' goes through IsDataValid, which can show a message and add an item.
        ''' </summary>
        Private Function IsValidTextReady(ByVal value As String) As Boolean
            If Manual Then Return False
            Dim scheduleType As ScheduleType = m_Schedule.TypeCode

            Select Case scheduleType
                Case ScheduleType.Boolean, ScheduleType.Enumerated
                    Return ComboBoxValue.SelectedIndex >= 0

                Case Else
                    Return IsDataValid()
            End Select
        End Function

        ''' <summary>
        ''' Skips the write when there is no appointment, its editor is in edit mode, or its subject
        ''' already matches the text. On return, Manual is left False whatever it was before.
        ''' </summary>
        Private Sub SetAppointmentValue()
            Manual = True
            If Appointment IsNot Nothing AndAlso Not Appointment.Editor.IsInEditMode AndAlso Not Appointment.Subject.Equals(ComboBoxValue.Text) Then
                Dim validValue As Object = GetValidValue()
                Appointment.SetValue(validValue)
                Application.ScheduleManager.OnEventDefaultValueChanged(validValue)
                RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Appointment, Appointment, Appointment, "EventValueChanged"))
            End If
            Manual = False
        End Sub

        ''' <summary>
        ''' For enums, the display text is mapped through the event agent's value type when an item
        ''' is selected and the agent key is valid; otherwise the enum's default item is returned.
        ''' Empty text gives Double 0 rather than a value of Schedule.Type.
        ''' </summary>
        Private Function GetValidValue() As Object
            If Schedule.Type.IsEnum Then
                If ComboBoxValue.SelectedItem IsNot Nothing AndAlso Tool.RunTime.IsValidTypeKey(0, Schedule.EventAgentKey) Then
                    Return Tool.Enum.GetEnumByDisplayName(ComboBoxValue.Text, Tool.RunTime.EventAgents(0)(Schedule.EventAgentKey).GetValueType)
                Else
                    Return Tool.Enum.GetEnumDefaultItem(Schedule.Type)
                End If
            End If

            If String.IsNullOrEmpty(ComboBoxValue.Text) Then
                Return CDbl(0)
            End If

            Return Tool.Convert.ToValue(ComboBoxValue.Text, Schedule.Type)
        End Function

        ''' <summary>
        ''' Runs on Enter or loss of focus. It acts only for non-enum types. It assigns DefaultValue
        ''' directly with Convert.ChangeType, using current-culture parsing and without raising
        ''' PropertyChanged. Then it adds the text as an item if the list lacks it. Conversion
        ''' failures, such as overflow, are logged and the default is left unchanged.
        ''' </summary>
        Private Sub UpdateValue()
            If IsDataValid() Then
                Dim newValue As String = ComboBoxValue.Text
                Dim currentValue = Schedule.DefaultValue

                If Not Schedule.Type.IsEnum Then
                    Manual = True
                    Try
                        Schedule.DefaultValue = System.Convert.ChangeType(newValue, Schedule.Type)
                        If Not IsValueIncluded(newValue, ComboBoxValue) Then
                            AddNumericItem(newValue)
                        End If
                    Catch ex As Exception
                        Logger.Error("An error occurred while saving event value:", ex)
                    End Try
                    Manual = False
                End If
            End If
        End Sub

        Private Sub AddNumericItem(ByVal value As String)
            Try
                Braretix.Win.Controls.LayoutLogic.SuspendLayout(ComboBoxValue.Parent)
                If Logger.IsDebugEnabled Then
                    Logger.Debug($"Schedule default updates from combobox to {value} and add it to the list")
                End If

                ' Uses the current item count as the item's index, so indexes follow list order:
                ' the first added item gets 0, the next 1, and so on.
                Dim editorItem As EnumEditorItem = New EnumEditorItem(ComboBoxValue.Items.Count, value, ComboBoxValue.Items.Count, value)
                ComboBoxValue.Items.Add(editorItem)
                ComboBoxValue.SelectedItem = editorItem
            Catch ex As Exception
                Logger.Debug("", ex)
            Finally
                ' Layout is resumed in Finally, so a failed add cannot leave the parent suspended.
                Braretix.Win.Controls.LayoutLogic.ResumeLayout(ComboBoxValue.Parent)

            End Try

        End Sub

        ''' <summary>
        ''' Returns False when the text cannot be converted to Schedule.Type. Otherwise it compares
        ''' the raw text with item names by exact string match, so "1.0" and "1" count as different
        ''' items.
        ''' </summary>
        Private Function IsValueIncluded(value As String, ByVal combo As ComboBox) As Boolean
            Try
                Dim correctValue As Object = System.Convert.ChangeType(value, Schedule.Type)
            Catch ex As Exception
                Return False
            End Try
            For Each item As EnumEditorItem In combo.Items
                If value.Equals(item.Name) Then
                    Return True
                End If
            Next item
            Return False
        End Function

        ''' <summary>
        ''' A new selection switches Schedule only when the selected object is a Schedule; any other
        ''' selection is ignored. Changes to the agent key, enum, type or control type reload the
        ''' list.
        ''' </summary>
        Private Sub ApplicationPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)
            Select Case e.PropertyName
                Case "SelectedDataObject"
                    If TypeOf e.NewPropertyValue Is Schedule Then
                        Schedule = CType(e.NewPropertyValue, Schedule)
                    End If

                Case "EventAgentKey", "ModifyEnum", "Type", "ControlType"
                    UpdateDefaultValue()
            End Select
        End Sub

        ''' <summary>
        ''' Mirrors the editor's value into the combo text and notifies the schedule manager with
        ''' that text. Manual stays set meanwhile, so the combo's own handlers do not save it a
        ''' second time. A null editor value ends in the logged exception.
        ''' </summary>
        Private Sub EditorValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Manual Then Return
            Manual = True
            Try
                ComboBoxValue.Text = Editor.Value.ToString
                Application.ScheduleManager.OnEventDefaultValueChanged(ComboBoxValue.Text)
            Catch ex As Exception
                Logger.Error("An error occurred while saving event value:", ex)
            End Try
            Manual = False
        End Sub

        ''' <summary>
        ''' Attached to the combo's LostFocus, so leaving the combo commits the typed value.
        ''' </summary>
        Private Sub TextBoxLostFocus(ByVal sender As Object, ByVal e As EventArgs)
            UpdateValue()
        End Sub

        Protected Overridable Overloads Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, <CallerMemberName()> Optional ByVal name As String = Nothing) As Boolean
            If Tool.RunTime.OnPropertyChanging(Me, reference, value, name) Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, name))
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Handles this object's own PropertyChanged. That includes every setter routed through
        ''' OnPropertyChanging and the value-change events raised here. For Editor, the ValueChanged
        ''' subscription moves from the old editor to the new one, so only the current editor drives
        ''' the combo.
        ''' </summary>
        Private Sub SchedulePropertiesManager_PropertyChanged(ByVal sender As Object, ByVal e As Model.Events.PropertyChangedArgs) Handles Me.PropertyChanged
            Select Case e.PropertyName
                Case "Application"

                Case "Schedule"
                    LoadData()

                Case "Editor"
                    If e.OldPropertyValue IsNot Nothing Then
                        RemoveHandler CType(e.OldPropertyValue, EmbeddableEditorBase).ValueChanged, AddressOf EditorValueChanged
                    End If

                    If e.NewPropertyValue IsNot Nothing Then
                        AddHandler CType(e.NewPropertyValue, EmbeddableEditorBase).ValueChanged, AddressOf EditorValueChanged
                    End If
            End Select
            If e.NewPropertyValue Is Nothing Then
                If e.PropertyName.Equals("Editor") Then

                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the list from the current schedule. LoadData keeps the caller's Manual state.
        ''' </summary>
        Private Sub UpdateDefaultValue()
            LoadData()
        End Sub
    End Class
End Namespace
