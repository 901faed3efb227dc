' Drives the dialog for changing a schedule's value type. The user picks a supported schedule type
' and, for Boolean or Enumerated, an enum type that can be newly created or edited. Assigning
' Application in the constructor raises PropertyChanged, and the handler then runs Initialization,
' which builds the form, wires the handlers and selects the current schedule's type. That
' selection cascades through ComboBoxType_SelectedIndexChanged into FillEnums and LoadEnums, which
' fill the enum combo from the shared Items dictionary. CurrentScheduleType and CurrentSystemType
' hold the working choice, and OK_Click copies them into ScheduleType and SystemType only when
' they pass validation. Callers call Show and then read DialogResult, ScheduleType, SystemType,
' Modified and NewEnumName, and finally Dispose to unhook the handlers and release the form.
Imports Braretix.Scheduler.Model
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.UI.Methods
Imports Braretix.Scheduler.Tool.Methods
Imports NLog
Imports Braretix.Scheduler.Tool.Generic
Imports Braretix.Scheduler.Utils
Imports Braretix.Scheduler.UI.Windows
Imports Braretix.Shared.Runtime

Namespace UI.Managers
    ''' <summary>
    ''' The manager which controls the change schedule type window
    ''' </summary>
    Public Class ChangeScheduleTypeManager
        Implements IDisposable

#Region "Field"
        Private _Logger As Logger = LogManager.GetLogger(LoggerNameProvider.UI)
        Private m_Application As SchedulerApplication
        Private m_Disposed As Boolean
        Private m_Manual As Boolean
        Private m_ComboBoxEnum As ComboBox
        Private m_Form As ChangeType
        Private m_ScheduleType As ScheduleType
        Private m_Type As Type
        Private m_CurrentType As ScheduleType
        Private m_CurrentEnumType As Type
        ''' <summary>
        ''' Keyed by enum type name; each entry pairs the type with the combo item that shows it,
        ''' and LoadEnums, CreateBinaryTypeEnum, ButtonEditClick and AddNewType all read and rewrite
        ''' it.
        ''' </summary>
        Private m_Items As New Dictionary(Of String, Couple(Of Type, EnumEditorItem))
        ''' <summary>
        ''' Set only by OK_Click, when the accepted enum item is marked "Edited".
        ''' </summary>
        Private m_Modified As Boolean = False
        ''' <summary>
        ''' Filled only by ButtonEditClick after a successful non-Boolean edit; m_NewEnumnameChanged
        ''' tells whether the name differs from the edited type's name.
        ''' </summary>
        Private m_NewEnumName As String
        Private m_NewEnumnameChanged As Boolean = False
#End Region

#Region "Properties"
        Protected Property Logger() As Logger
            Get
                Return _Logger
            End Get
            Set(value As Logger)
                _Logger = value
            End Set
        End Property

        Public ReadOnly Property Items() As Dictionary(Of String, Couple(Of Type, EnumEditorItem))
            Get
                Return m_Items
            End Get
        End Property

        Public Property CurrentSystemType() As Type
            Get
                Return m_CurrentEnumType
            End Get
            Set(value As Type)
                m_CurrentEnumType = value
            End Set
        End Property

        Public Property CurrentScheduleType() As ScheduleType
            Get
                Return m_CurrentType
            End Get
            Set(value As ScheduleType)
                m_CurrentType = value
            End Set
        End Property

        Public Property ComboBoxEnum As ComboBox
            Get
                Return m_ComboBoxEnum
            End Get
            Set(value As ComboBox)
                m_ComboBoxEnum = value
            End Set
        End Property

        Public Property Application() As SchedulerApplication
            Get
                Return m_Application
            End Get
            Protected Set(value As SchedulerApplication)
                ' The setter does not write m_Application itself; it passes the old and new values
                ' to OnPropertyChanging, which raises the event that triggers Initialization.
                OnPropertyChanging(m_Application, value, "Application")
            End Set
        End Property

        Public Property Form As ChangeType
            Get
                Return m_Form
            End Get
            Set(value As ChangeType)
                OnPropertyChanging(m_Form, value, "Form")
            End Set
        End Property

        Public Property Manual() As Boolean
            Get
                Return m_Manual
            End Get
            Protected Set(value As Boolean)
                OnPropertyChanging(m_Manual, value, "Manual")
            End Set
        End Property

        Public Property Disposed As Boolean
            Get
                Return m_Disposed
            End Get
            Protected Set(value As Boolean)
                OnPropertyChanging(m_Disposed, value, "Disposed")
            End Set
        End Property

        ''' <summary>
        ''' Gets the result of the dialog
        ''' </summary>
        ''' <value> The dialog result. </value>
        Public ReadOnly Property DialogResult As DialogResult
            Get
                ' Reads straight from the form, so it is OK only when OK_Click accepted the data
                ' and set it; Cancel_Click just closes the form.
                Return Form.DialogResult
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the type of schedule
        ''' </summary>
        ''' <value> The schedule type. </value>
        Public Property ScheduleType() As ScheduleType
            Get
                Return m_ScheduleType
            End Get
            Set(value As ScheduleType)
                m_ScheduleType = value
            End Set
        End Property

        ''' <summary>
        ''' The system type
        ''' </summary>
        ''' <value> The system type. </value>
        Public Property SystemType As Type
            Get
                Return m_Type
            End Get
            Set(value As Type)
                m_Type = value
            End Set
        End Property

        Public ReadOnly Property Modified As Boolean
            Get
                Return m_Modified
            End Get
        End Property

        Public ReadOnly Property NewEnumName As String
            Get
                Return m_NewEnumName
            End Get
        End Property

        Public ReadOnly Property NewEnumNameChanged As Boolean
            Get
                Return m_NewEnumnameChanged
            End Get
        End Property
#End Region

#Region "Event"
        ''' <summary>
        ''' Also handled by this class's own ApplicationPropertyChanged through Handles
        ''' Me.PropertyChanged, and that handler is how construction reaches Initialization.
        ''' </summary>
        Public Event PropertyChanged(sender As Object, e As PropertyChangedArgs)
#End Region

#Region "Constructor"
        Public Sub New(owner As SchedulerApplication)
            ' Goes through the property setter so that the "Application" change event fires and
            ' Initialization runs; a plain field assignment would leave the form unbuilt.
            Application = owner
        End Sub
#End Region

#Region "Private Methods"

        Private Sub Initialization()
            ' Get the form
            Form = New ChangeType
            ' AddHandlers subscribes to m_ComboBoxEnum and Form, so both must be assigned before
            ' it runs.
            ComboBoxEnum = Form.ComboBoxEnum
            AddHandlers()
            Form.Manager = Me
            ' Runs after AddHandlers so that setting the default type item fires
            ' ComboBoxType_SelectedIndexChanged and fills the enum panel for the current schedule.
            LoadTypes()
            ' The Edit button is shown only when the application allows enum changes; its Enabled
            ' state is then set separately on each enum selection.
            Form.ButtonEdit.Visible = Application.EnumModifiable
        End Sub

        Private Sub AddHandlers()
            AddHandler m_ComboBoxEnum.SelectedIndexChanged, AddressOf ComboBoxEnumSelectedIndexChanged
            AddHandler m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
            AddHandler Form.ComboBoxType.SelectedIndexChanged, AddressOf ComboBoxType_SelectedIndexChanged
            AddHandler CType(Form.ButtonOK, Control).Click, AddressOf OK_Click
            AddHandler CType(Form.ButtonCancel, Control).Click, AddressOf Cancel_Click
            AddHandler Form.ButtonEdit.Click, AddressOf ButtonEditClick
            AddHandler Form.ButtonCreate.Click, AddressOf ButtonCreateClick
        End Sub

        ''' <summary>
        ''' Mirrors AddHandlers one for one, so that Dispose leaves no delegate from the form or the
        ''' application pointing back at this manager.
        ''' </summary>
        Private Sub RemoveHandlers()
            RemoveHandler m_ComboBoxEnum.SelectedIndexChanged, AddressOf ComboBoxEnumSelectedIndexChanged
            RemoveHandler m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
            RemoveHandler Form.ComboBoxType.SelectedIndexChanged, AddressOf ComboBoxType_SelectedIndexChanged
            RemoveHandler CType(Form.ButtonOK, Control).Click, AddressOf OK_Click
            RemoveHandler CType(Form.ButtonCancel, Control).Click, AddressOf Cancel_Click
            RemoveHandler Form.ButtonEdit.Click, AddressOf ButtonEditClick
            RemoveHandler Form.ButtonCreate.Click, AddressOf ButtonCreateClick
        End Sub

        Protected Overridable Function OnPropertyChanging(reference As Object, value As Object, name As String) As Boolean
            ' Tool.RunTime decides whether the change counts; the event is raised, and True
            ' returned, only when it reports success. The args carry the new value before the old
            ' one.
            If Tool.RunTime.OnPropertyChanging(Me, reference, value, name) Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, name))
                Return True
            Else
                Return False
            End If
        End Function

        Private Sub ApplicationPropertyChanged(sender As Object, e As PropertyChangedArgs) Handles Me.PropertyChanged
            ' Only the "Application" name triggers Initialization; changes to Form, Manual and
            ' Disposed raise the same event but are ignored here.
            Select Case e.PropertyName
                Case "Application"
                    Initialization()
            End Select
        End Sub
#End Region

#Region "Protected Methods"

        Protected Overridable Overloads Sub Dispose(disposing As Boolean)
            ' A second call skips the handler removal and the form disposal, yet still sets
            ' Disposed again.
            If Not Disposed Then
                If disposing Then
                    RemoveHandlers()
                    ' Releases the form through the Tool helper, after RemoveHandlers has detached
                    ' every event on it.
                    Tool.RunTime.Dispose(Form)
                    ' Place all external object disposes here
                End If
            End If
            ' Place all unmanaged resource clean-up here
            Disposed = True
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Performs the program-defined tasks associated with freeing, releasing, or resetting unmanaged resources and disposes the managed resources together.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Get rid of managed resources and unmanaged resources both
            Dispose(True)
            ' Take this object off of the finalization queue so that finalization is not performed on it again
            GC.SuppressFinalize(Me)
        End Sub

        Private Sub ComboBoxEnumSelectedIndexChanged(sender As Object, e As EventArgs)
            ' IsEnumEditable also writes CurrentSystemType from the selected item as a side
            ' effect; the lines below set it again, and also clear it when nothing is selected.
            Form.ButtonEdit.Enabled = IsEnumEditable()
            If ComboBoxEnum.SelectedItem Is Nothing Then
                CurrentSystemType = Nothing
            Else
                ' Each enum item's Tag holds the System.Type it was built from (see
                ' GetEnumEditorItem).
                CurrentSystemType = CType(DirectCast(ComboBoxEnum.SelectedItem, EnumEditorItem).Tag, Type)
            End If

        End Sub

        ''' <summary>
        ''' Shows the form
        ''' </summary>
        Public Sub Show()
            Form.ShowDialog()
        End Sub

        ''' <summary>
        ''' OK button click method
        ''' </summary>
        ''' <param name="sender"> The sender. </param>
        ''' <param name="e"> Event data. </param>
        Private Sub OK_Click(sender As Object, e As EventArgs)
            ' When validation fails the dialog stays open and nothing is committed.
            If IsCurrentDataValid() Then
                ScheduleType = CurrentScheduleType
                SystemType = CurrentSystemType
                ' "Edited" is set by CreateBinaryTypeEnum or ButtonEditClick; "Created" items do
                ' not set Modified.
                If ComboBoxEnum.SelectedItem IsNot Nothing AndAlso DirectCast(ComboBoxEnum.SelectedItem, EnumEditorItem).Message = "Edited" Then
                    m_Modified = True
                End If
                Form.DialogResult = DialogResult.OK
                Form.Close()
            End If
        End Sub

        ''' <summary>
        ''' Cancel button click method
        ''' </summary>
        ''' <param name="sender"> The sender. </param>
        ''' <param name="e"> Event data. </param>
        Private Sub Cancel_Click(sender As Object, e As EventArgs)
            ' Leaves ScheduleType and SystemType at their earlier values, since only OK_Click
            ' commits them.
            Form.Close()
        End Sub

        ''' <summary>
        ''' Determines if the data is valid
        ''' </summary>
        ''' <returns> <c>true</c> if [is current data valid]; otherwise, <c>false</c> . </returns>
        Private Function IsCurrentDataValid() As Boolean
            ' Null is always rejected. Boolean and Enumerated need a chosen enum type. Every other
            ' schedule type is accepted, since its system type was derived in
            ' ComboBoxType_SelectedIndexChanged.
            Select Case CurrentScheduleType
                Case ScheduleType.Null
                    Return False
                Case ScheduleType.Boolean, ScheduleType.Enumerated
                    Return CurrentSystemType IsNot Nothing
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Handles the SelectedIndexChanged event of the ComboBoxType control.
        ''' </summary>
        ''' <param name="sender"> The source of the event. </param>
        ''' <param name="e"> The <see cref="EventArgs"/> instance containing the event data. </param>
        Private Sub ComboBoxType_SelectedIndexChanged(sender As Object, e As EventArgs)
            If Form.ComboBoxType.SelectedItem Is Nothing Then
                Form.PanelEnums.Visible = False
                ' CurrentScheduleType keeps its previous value when the type selection is cleared.
                Return
            End If

            ' The item's Index was set by LoadTypes to the enum's integer value, and it is turned
            ' back into a ScheduleType here.
            CurrentScheduleType = Tool.Enum.GetEnumByIndex(Of ScheduleType)(DirectCast(Form.ComboBoxType.SelectedItem, EnumEditorItem).Index)
            Select Case CurrentScheduleType
                Case ScheduleType.Boolean
                    If Application.BooleanEnumModifiable Then
                        CurrentSystemType = Nothing
                        ' CurrentSystemType is cleared first, so the dialog cannot be accepted
                        ' until FillEnums or the user selects an enum item, which sets it again
                        ' through ComboBoxEnumSelectedIndexChanged.
                        FillEnums(CurrentScheduleType)
                        Form.PanelEnums.Visible = True
                    Else
                        ' With Boolean enums locked, the fixed Boolean enum is used and no choice
                        ' is offered.
                        CurrentSystemType = Tool.Enum.GetBooleanEnum()
                        Form.PanelEnums.Visible = False
                    End If
                    Exit Select
                Case ScheduleType.Enumerated
                    CurrentSystemType = Nothing
                    FillEnums(CurrentScheduleType)
                    Form.PanelEnums.Visible = True
                    Exit Select
                Case Else
                    Form.PanelEnums.Visible = False
                    ' Non-enum schedule types get their system type straight from the type
                    ' mapping, so no enum panel is needed.
                    CurrentSystemType = Tool.Convert.GetSystemType(CurrentScheduleType)
                    Exit Select
            End Select
        End Sub

        Private Sub FillEnums(index As ScheduleType)
            ' The list is rebuilt from scratch on every type change; the Items dictionary is
            ' rebuilt inside LoadEnums.
            ComboBoxEnum.Items.Clear()
            ' When the matching kind of enum is not modifiable, this whole block is skipped and
            ' only the built-in default below is offered.
            If (Application.EnumModifiable AndAlso ScheduleType.Enumerated = index) OrElse (Application.BooleanEnumModifiable AndAlso ScheduleType.Boolean = index) Then
                LoadEnums(index)
                Dim displayNameList As New List(Of String)
                For Each entry As Couple(Of Type, EnumEditorItem) In Items.Values
                    ' Duplicate display names are renamed before they are shown; for example, a
                    ' second "Occupancy" gets whatever unique name GetUniqueName derives from the
                    ' names already listed.
                    If displayNameList.Contains(entry.ItemB.DisplayName) Then
                        entry.ItemB.DisplayName = Tool.Enum.GetUniqueName(entry.ItemB.DisplayName, displayNameList)
                    End If
                    displayNameList.Add(entry.ItemB.DisplayName)
                    ComboBoxEnum.Items.Add(entry.ItemB)
                Next
                ' Preselects the schedule's own enum when the schedule already has this type. The
                ' dictionary lookup requires that enum's name to be among the keys LoadEnums
                ' collected.
                If Application.ScheduleManager.Schedule.TypeCode = index Then
                    ComboBoxEnum.SelectedItem = Items(Application.ScheduleManager.Schedule.Type.Name).ItemB
                End If
            End If
            'Set default Enum
            If ComboBoxEnum.Items.Count = 0 Then
                If index = ScheduleType.Boolean Then
                    ' The literal 0 is passed to a ByRef parameter, so only a temporary copy is
                    ' incremented.
                    ComboBoxEnum.Items.Add(GetEnumEditorItem(Tool.Enum.Item("Boolean"), 0))
                Else
                    ComboBoxEnum.Items.Add(GetEnumEditorItem(Tool.Enum.Item("Occupancy"), 0))
                End If
                ComboBoxEnum.SelectedItem = ComboBoxEnum.Items(0)
            End If
            ' Catches the case where items were loaded but none matched the schedule's current
            ' type, so the first entry, the built-in seeded by LoadEnums, becomes the default.
            If ComboBoxEnum.Items.Count > 0 AndAlso ComboBoxEnum.SelectedItem Is Nothing Then
                ComboBoxEnum.SelectedItem = ComboBoxEnum.Items(0)
            End If
        End Sub

        Private Function IsEnumEditable() As Boolean
            If ComboBoxEnum.SelectedItem IsNot Nothing Then
                CurrentSystemType = CType(DirectCast(ComboBoxEnum.SelectedItem, EnumEditorItem).Tag, Type)
                ' The built-in Occupancy and Boolean enums, and items without a type, are never
                ' editable. With no selection at all the method returns True.
                If CurrentSystemType Is Nothing OrElse CurrentSystemType Is Tool.Enum.Item("Occupancy") OrElse CurrentSystemType Is Tool.Enum.Item("Boolean") Then
                    Return False
                End If
            End If
            Return True
        End Function

        Private Sub ButtonCreateClick(sender As Object, e As EventArgs)
            ' Boolean types go through the two-value text editor; other enums are created by the
            ' application's own editor.
            If CurrentScheduleType = ScheduleType.Boolean Then
                CreateBinaryTypeEnum(Nothing)
            Else
                Dim enumType As Type = Application.CreateNewEnum()
                If enumType IsNot Nothing Then
                    CurrentSystemType = enumType
                    Dim item As EnumEditorItem = GetEnumEditorItem(CurrentSystemType, 0)
                    item.Message = "Created"
                    ' AddNewType adds and selects the new item, which fires the enum selection
                    ' handler and refreshes CurrentSystemType and the Edit button.
                    AddNewType(enumType, item)
                End If
            End If
        End Sub

        Private Sub CreateBinaryTypeEnum(enumType As Type)
            Using binaryEditor As New BinaryTextEditor
                ' Defaults are used for a new type (Nothing) or anything that is not a Boolean
                ' enum; otherwise the fields are prefilled from the existing type.
                If (enumType Is Nothing) OrElse Not enumType.IsEnum OrElse Not (Tool.Enum.IsBooleanEnum(enumType)) Then
                    binaryEditor.TextBoxTrueText.Text = "True"
                    binaryEditor.TextBoxFalseText.Text = "False"
                    binaryEditor.TextBoxTypeName.Text = "NewBinaryType"
                Else
                    For Each typeValue As Object In [Enum].GetValues(enumType)
                        ' The member with value 0 supplies the false text; every other member
                        ' writes the true text, so with several nonzero members the last one
                        ' enumerated wins.
                        If CInt(typeValue) = 0 Then
                            binaryEditor.TextBoxFalseText.Text = Tool.Enum.GetEnumDisplayName(DirectCast(typeValue, [Enum]))
                        Else
                            binaryEditor.TextBoxTrueText.Text = Tool.Enum.GetEnumDisplayName(DirectCast(typeValue, [Enum]))
                        End If
                    Next
                    binaryEditor.TextBoxTypeName.Text = Tool.Attribute.GetTypeDisplayNameAttribute(enumType).DisplayName
                End If
                ' Each original text is stored in Tag so that, after the dialog, the code can tell
                ' whether anything was changed.
                binaryEditor.TextBoxTrueText.Tag = binaryEditor.TextBoxTrueText.Text
                binaryEditor.TextBoxFalseText.Tag = binaryEditor.TextBoxFalseText.Text
                binaryEditor.TextBoxTypeName.Tag = binaryEditor.TextBoxTypeName.Text
                ' The OK click is intercepted to validate the three fields before the dialog may
                ' close with OK.
                AddHandler binaryEditor.ButtonOK.Click, AddressOf OnBinaryTypeCreated
                If binaryEditor.ShowDialog() = DialogResult.OK Then
                    ' If all three texts are unchanged no type is created or replaced, even when
                    ' the user pressed OK.
                    If Not Equals(binaryEditor.TextBoxTrueText.Text, binaryEditor.TextBoxTrueText.Tag) OrElse
                       Not Equals(binaryEditor.TextBoxFalseText.Text, binaryEditor.TextBoxFalseText.Tag) OrElse
                       Not Equals(binaryEditor.TextBoxTypeName.Text, binaryEditor.TextBoxTypeName.Tag) Then
                        Dim listItems As New EnumEditorList
                        ' The false text always maps to value 0 and the true text to value 1, with
                        ' fixed member names A and B.
                        listItems.Add(New EnumEditorItem(0, "A", binaryEditor.TextBoxFalseText.Text))
                        listItems.Add(New EnumEditorItem(1, "B", binaryEditor.TextBoxTrueText.Text))
                        Dim newType As Type = Tool.Enum.UpdateEnumeration(binaryEditor.TextBoxTypeName.Text, listItems, Tool.EnumLookupMethod.ByDisplayNameAndMembers)
                        If newType IsNot Nothing Then
                            If enumType IsNot Nothing Then
                                ' When editing, the old type's entry and the selected combo item
                                ' are removed before the replacement is added, so the type does
                                ' not appear twice.
                                Items.Remove(enumType.Name)
                                ComboBoxEnum.Items.Remove(ComboBoxEnum.SelectedItem)
                            End If
                            CurrentSystemType = newType
                            Dim item As EnumEditorItem = GetEnumEditorItem(CurrentSystemType, 0)
                            item.Message = If(enumType Is Nothing, "Created", "Edited")
                            AddNewType(newType, item)
                        End If
                    End If
                End If
                ' Detached before the Using block disposes the editor, so no handler from this
                ' manager stays on the disposed button.
                RemoveHandler binaryEditor.ButtonOK.Click, AddressOf OnBinaryTypeCreated
            End Using
        End Sub

        Private Sub OnBinaryTypeCreated(sender As Object, e As EventArgs)
            Dim editor As BinaryTextEditor = DirectCast(DirectCast(sender, Control).FindForm(), BinaryTextEditor)

            ' The If yields 1 when any of the three texts is null or empty; in that case the error
            ' is shown and DialogResult stays unset, so the editor remains open.
            If 1 = If(String.IsNullOrEmpty(editor.TextBoxTrueText.Text) OrElse String.IsNullOrEmpty(editor.TextBoxFalseText.Text) OrElse String.IsNullOrEmpty(editor.TextBoxTypeName.Text), 1, 0) Then
                MessageBox.Show("True text, false text and Name are not allowed to be null!", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' Setting DialogResult on a modal form closes it and makes ShowDialog return OK.
                editor.DialogResult = DialogResult.OK
            End If
        End Sub

        Private Sub AddNewType(value As Type, item As EnumEditorItem)
            If value IsNot Nothing Then
                CurrentSystemType = value
                ' Any entry with the same type name is replaced, so a recreated or edited type
                ' overwrites its old pairing.
                If Items.ContainsKey(CurrentSystemType.Name) Then
                    Items.Remove(CurrentSystemType.Name)
                End If

                Items.Add(CurrentSystemType.Name, New Couple(Of Type, EnumEditorItem)(CurrentSystemType, item))
                ComboBoxEnum.Items.Add(item)
                ' Selecting the item fires ComboBoxEnumSelectedIndexChanged, which updates the
                ' Edit button and CurrentSystemType.
                ComboBoxEnum.SelectedItem = item
            End If
        End Sub

        Private Sub ButtonEditClick(sender As Object, e As EventArgs)
            ' Depends on an enum item being selected; the Tag gives the type to edit.
            Dim oldEnumType As Type = DirectCast(DirectCast(ComboBoxEnum.SelectedItem, EnumEditorItem).Tag, Type)
            If CurrentScheduleType = ScheduleType.Boolean Then
                CreateBinaryTypeEnum(oldEnumType)
            Else
                ' If the enum is boolean, should not create default value. If it's enumerated, should create default value when the value list is empty.
                Dim isNotBoolean As Boolean = Not Tool.Enum.IsBooleanEnum(oldEnumType)
                ' The same flag is passed for both ModifyEnum options, so Boolean enums get
                ' neither and other enums get both.
                Dim newEnumType As Type = Application.ModifyEnum(oldEnumType, isNotBoolean, isNotBoolean)
                If newEnumType IsNot Nothing Then
                    ' The base name comes from the schedule's own type, preferring a renamed name
                    ' recorded in ModifiedTypeNames over the type's current name.
                    Dim currentEnumTypeName As String = If(Application.ModifiedTypeNames.ContainsKey(Application.ScheduleManager.Schedule.Type),
                        Application.ModifiedTypeNames(Application.ScheduleManager.Schedule.Type),
                        Application.ScheduleManager.Schedule.Type.Name)
                    ' Remove trailing digits from the end of the name
                    While currentEnumTypeName Like "*#"
                        ' VB's Like pattern "*#" matches a trailing digit; for example, "Mode12"
                        ' is cut to "Mode1" and then to "Mode".
                        currentEnumTypeName = currentEnumTypeName.Substring(0, currentEnumTypeName.Length - 1)
                    End While
                    ' A new name that extends the base, for example "Mode3" for base "Mode",
                    ' counts as a numbered variant: the old name is kept and the name is not
                    ' marked as changed. Any other new name, including one equal to the base, is
                    ' recorded as a rename.
                    If newEnumType.Name <> currentEnumTypeName AndAlso newEnumType.Name.StartsWith(currentEnumTypeName) Then
                        m_NewEnumName = oldEnumType.Name
                        m_NewEnumnameChanged = False
                    Else
                        m_NewEnumName = newEnumType.Name
                        m_NewEnumnameChanged = True
                    End If
                    CurrentSystemType = If(newEnumType IsNot Nothing, newEnumType, oldEnumType)
                    If CurrentSystemType IsNot Nothing Then
                        Dim item As EnumEditorItem
                        If oldEnumType IsNot Nothing Then
                            Items.Remove(oldEnumType.Name)
                            ' The replacement item keeps the Index of the item being replaced.
                            item = GetEnumEditorItem(CurrentSystemType, DirectCast(ComboBoxEnum.SelectedItem, EnumEditorItem).Index)
                        Else
                            item = GetEnumEditorItem(CurrentSystemType, 0)
                        End If
                        ' Removal comes before AddNewType, which then adds and selects the
                        ' replacement.
                        ComboBoxEnum.Items.Remove(ComboBoxEnum.SelectedItem)

                        item.Message = "Edited"
                        AddNewType(newEnumType, item)
                    End If
                End If
            End If
        End Sub

        Private Sub LoadEnums(schType As ScheduleType)
            ' Passed ByRef to each GetEnumEditorItem call, so the items get consecutive indexes 0,
            ' 1, 2 in the order they are added.
            Dim index As Integer = 0
            Dim enumType As Type = If(schType = ScheduleType.Enumerated, Tool.Enum.Item("Occupancy"), Tool.Enum.Item("Boolean"))
            Items.Clear()
            ' The built-in enum for the schedule kind is always the first entry, so FillEnums can
            ' fall back to it.
            Items.Add(enumType.Name, New Couple(Of Type, EnumEditorItem)(enumType, GetEnumEditorItem(enumType, index)))

            For Each scheduleItem As Schedule In Application.PlatForm.DataManager.Schedules.Values
                ' Takes enum types already used by schedules of the same kind; the first
                ' occurrence of a type name wins.
                If scheduleItem.TypeCode = schType AndAlso (Not Items.ContainsKey(scheduleItem.Type.Name)) Then
                    Items.Add(scheduleItem.Type.Name, New Couple(Of Type, EnumEditorItem)(scheduleItem.Type, GetEnumEditorItem(scheduleItem.Type, index)))
                End If
            Next

            For Each agent As EventAgent In Tool.RunTime.EventAgents(0).Values
                enumType = agent.GetValueType()
                ' Agent value types are added only when they are enums, have not been removed in
                ' this application, and are not already listed.
                If Not Application.RemovedTypes.ContainsKey(enumType.Name) AndAlso enumType.IsEnum AndAlso (Not Items.ContainsKey(enumType.Name)) Then
                    ' Enumerated lists only non-Boolean enums and Boolean lists only Boolean
                    ' enums, so the two kinds never mix.
                    If schType = ScheduleType.Enumerated AndAlso Not Tool.Enum.IsBooleanEnum(enumType) Then
                        Items.Add(enumType.Name, New Couple(Of Type, EnumEditorItem)(enumType, GetEnumEditorItem(enumType, index)))
                    ElseIf schType = ScheduleType.Boolean AndAlso Tool.Enum.IsBooleanEnum(enumType) Then
                        Items.Add(enumType.Name, New Couple(Of Type, EnumEditorItem)(enumType, GetEnumEditorItem(enumType, index)))
                    End If
                End If
            Next
        End Sub

        Private Function GetEnumEditorItem(value As Type, ByRef index As Integer) As EnumEditorItem
            ' Name, numeric value and display name all come from the type's DisplayNameAttribute.
            Dim nameAttribute As DisplayNameAttribute = Tool.Attribute.GetTypeDisplayNameAttribute(value)
            Dim item As New EnumEditorItem(index, nameAttribute.Name, nameAttribute.NumericValue, nameAttribute.DisplayName) With {
                .Tag = value
            }
            ' Advances the caller's counter; callers that pass a literal get a temporary copy that
            ' is discarded.
            index += 1
            Return item
        End Function

        ''' <summary>
        ''' Loads the types
        ''' </summary>
        Private Sub LoadTypes()
            For Each supportedType As ScheduleType In Application.PlatForm.GetSupportScheduleTypes().Values
                ' Null is never offered, because IsCurrentDataValid would always reject it.
                If Not supportedType.Equals(ScheduleType.Null) Then
                    ' Index and numeric value are both the enum's integer value, which
                    ' ComboBoxType_SelectedIndexChanged converts back to a ScheduleType.
                    Form.ComboBoxType.Items.Add(New EnumEditorItem(Convert.ToInt32(CInt(supportedType)), supportedType.ToString(), Convert.ToInt32(CInt(supportedType)), Tool.Enum.GetEnumDisplayName(supportedType)))
                End If
            Next

            ' Preselects the current schedule's type. Because the handlers are already attached,
            ' this fills the enum panel for that type.
            Tool.Enum.SetDefaultItemByNumericValue(Form.ComboBoxType, CInt(Application.ScheduleManager.Schedule.TypeCode))
        End Sub

#End Region

    End Class
End Namespace
