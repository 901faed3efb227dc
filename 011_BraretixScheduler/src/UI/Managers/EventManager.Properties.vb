' Exposes the manager's state as properties over private m_ backing fields declared elsewhere in
' the class. Getters return the field directly. Most setters do not assign the field: they pass
' the field, the new value and a NameOf name to OnPropertyChanging, so storing and notifying
' happen in one place. The shared column limit, DataInPage and IdentifierID are the exceptions,
' and they assign their fields directly. Several setters are Protected, so outside code can read
' those values but only this class and its subclasses can change them.
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI.Items
Imports Infragistics.Win.UltraWinSchedule

Namespace UI.Managers
    Partial Public MustInherit Class EventManager

        ''' <summary>
        ''' Shared by every manager, with a default of 6.
        ''' </summary>
        Friend Shared Property MaxLimitNumberOfColumnItems() As Integer
            Get
                Return m_MaxLimitNumberOfColumnItems
            End Get
            Set(ByVal value As Integer)
                ' The field is Shared, so an assignment made through any instance changes the
                ' limit for every manager at once. The value is stored as given, with no check, so
                ' zero or negative numbers go through unchanged.
                m_MaxLimitNumberOfColumnItems = value
            End Set
        End Property

        ''' <summary>
        ''' Assigned directly, so setting it raises no PropertyChanged.
        ''' </summary>
        Public Property DataInPage() As DataInPage Implements IControlManager.DataInPage
            Get
                ' This member implements IControlManager.DataInPage, so code that holds the
                ' manager only through that interface reads and writes this same field.
                Return m_DataInPage
            End Get
            Set(ByVal value As DataInPage)
                m_DataInPage = value
            End Set
        End Property

        ''' <summary>
        ''' Key into Tool.RunTime.EventAgents, set once in the constructor.
        ''' </summary>
        Public Property IdentifierID() As Integer
            Get
                Return m_IdentifierID
            End Get
            Protected Set(ByVal value As Integer)
                ' Because the setter is Protected, only this class and derived managers can change
                ' the key, and outside code can only read it.
                m_IdentifierID = value
            End Set
        End Property

        ''' <summary>
        ''' NameOf is checked by the compiler, so renaming a property also updates the name passed
        ''' to OnPropertyChanging, which a typed-in string would not do.
        ''' </summary>
        Public Property AppointmentEditorManager() As AppointmentEditorManager
            Get
                Return m_AppointmentEditorManager
            End Get
            Set(ByVal value As AppointmentEditorManager)
                ' This setter does not assign m_AppointmentEditorManager itself. Storing the value
                ' and raising PropertyChanged both go through OnPropertyChanging and
                ' Tool.RunTime.OnPropertyChanging, and the setters below follow the same pattern.
                OnPropertyChanging(m_AppointmentEditorManager, value, NameOf(AppointmentEditorManager))
            End Set
        End Property

#Region " Manual "
        ''' <summary>
        ''' True only while the constructor runs, which is the only time selected date range changes
        ''' are allowed.
        ''' </summary>
        Public Property Manual() As Boolean
            Get
                Return m_Manual
            End Get
            Set(ByVal value As Boolean)
                ' The value goes through the same OnPropertyChanging route as the other setters,
                ' so code that writes m_Manual directly elsewhere skips that route.
                OnPropertyChanging(m_Manual, value, NameOf(Manual))

            End Set
        End Property
#End Region
        ''' <summary>
        ''' Set by RemoveAppointment and cleared after the timer tick removes the appointment.
        ''' </summary>
        Protected Property RemovingAppointment() As DCAppointment
            Get
                Return m_RemovingAppointment
            End Get
            Set(ByVal value As DCAppointment)
                ' The property holds a single DCAppointment reference and not a list, so at most
                ' one pending removal is tracked at a time.
                OnPropertyChanging(m_RemovingAppointment, value, NameOf(RemovingAppointment))
            End Set
        End Property


#Region " Properties "
        ''' <summary>
        ''' The reference is read-only. Its contents are managed by the add and remove handlers.
        ''' </summary>
        Friend ReadOnly Property AppointmentsWithoutEdit() As List(Of DCAppointment)
            Get
                ' Each call returns the same list instance. Callers can add and remove entries,
                ' but the list itself cannot be replaced through this property.
                Return m_AppointmentsWithoutEdit
            End Get
        End Property
        Public Property MouseDownLocation() As Point
            Get
                ' Point is a structure, so the getter returns a copy. To change X or Y, assign a
                ' whole new Point through the setter; VB rejects assigning to a member of the
                ' property's result.
                Return m_MouseDownLocation
            End Get
            Set(ByVal value As Point)
                OnPropertyChanging(m_MouseDownLocation, value, NameOf(MouseDownLocation))
            End Set
        End Property

        ''' <summary>
        ''' Used as a number of days. GetFirstDayDate gives 5 and 7 their own start dates.
        ''' </summary>
        Public Property MaximumWeeksVisible() As Integer
            Get
                Return m_MaximumWeeksVisible
            End Get
            Set(ByVal value As Integer)
                ' The value is stored without a range check, so callers decide which day counts
                ' can reach GetFirstDayDate.
                OnPropertyChanging(m_MaximumWeeksVisible, value, NameOf(MaximumWeeksVisible))

            End Set
        End Property

        ''' <summary>
        ''' Gate for DayViewBeforeAppointmentEdited, which cancels edits while this is False.
        ''' </summary>
        Friend Property EditAllowed() As Boolean
            Get
                ' The property is Friend, so only code in the same assembly can read it or switch
                ' edits on and off.
                Return m_EditAllowed
            End Get
            Set(ByVal value As Boolean)
                OnPropertyChanging(m_EditAllowed, value, NameOf(EditAllowed))
            End Set
        End Property

        Public Property DayView() As UltraDayView
            Get
                Return m_DayView
            End Get
            Set(ByVal value As UltraDayView)
                ' The setter replaces only the reference held in m_DayView and does nothing else
                ' to the control that was held before.
                OnPropertyChanging(m_DayView, value, NameOf(DayView))
            End Set
        End Property
        Public Property SupportEditMenu() As Boolean
            Get
                Return m_SupportEditMenu
            End Get
            Protected Set(ByVal value As Boolean)
                ' The Protected setter lets a derived manager decide whether the edit menu is
                ' supported, while other code can only read the flag.
                OnPropertyChanging(m_SupportEditMenu, value, NameOf(SupportEditMenu))
            End Set
        End Property
        Public Property Application() As SchedulerApplication
            Get
                Return m_Application
            End Get
            Protected Set(ByVal value As SchedulerApplication)
                ' Only this class and its subclasses can swap the owning SchedulerApplication, and
                ' outside code just reads it.
                OnPropertyChanging(m_Application, value, NameOf(Application))
            End Set
        End Property

        Protected Property LastKeyBoardAction() As KeyType
            Get
                Return m_LastKeyBoardAction
            End Get
            Set(ByVal value As KeyType)
                ' The value is a KeyType from the Model.Enums namespace and records one keyboard
                ' action, which the next assignment replaces.
                OnPropertyChanging(m_LastKeyBoardAction, value, NameOf(LastKeyBoardAction))
            End Set
        End Property
        ''' <summary>
        ''' Set from the shared InstanceNumber counter.
        ''' </summary>
        Public Property Index() As Long
            Get
                Return m_Index
            End Get
            Protected Set(ByVal value As Long)
                ' The Long value is set through a Protected setter, so outside code cannot give an
                ' instance a different number.
                OnPropertyChanging(m_Index, value, NameOf(Index))
            End Set
        End Property

        Protected Property Separator() As String
            Get
                Return m_Separator
            End Get
            Set(ByVal value As String)
                OnPropertyChanging(m_Separator, value, NameOf(Separator))
            End Set
        End Property

        Public Property ErrorProvider() As ErrorProvider
            Get
                Return m_ErrorProvider
            End Get
            Set(ByVal value As ErrorProvider)
                OnPropertyChanging(m_ErrorProvider, value, NameOf(ErrorProvider))
            End Set
        End Property

        Public Overridable Property AppointmentDialogDisabled() As Boolean
            Get
                Return m_AppointmentDialogDisabled
            End Get
            Set(ByVal value As Boolean)
                ' The property is Overridable. An override that replaces the setter without
                ' calling MyBase skips OnPropertyChanging for this value.
                OnPropertyChanging(m_AppointmentDialogDisabled, value, NameOf(AppointmentDialogDisabled))
            End Set
        End Property

        Public Overridable Property ShortcutsEnabled() As Boolean
            Get
                Return m_ShortcutsEnabled
            End Get
            Set(ByVal value As Boolean)
                ' The same Overridable rule applies here: a derived class may change how shortcuts
                ' are enabled, as long as its setter keeps calling the base one.
                OnPropertyChanging(m_ShortcutsEnabled, value, NameOf(ShortcutsEnabled))
            End Set
        End Property

        Public Overridable Property DisplayPromptMsgEnabled() As Boolean
            Get
                Return m_DisplayPromptMsgEnabled
            End Get
            Set(ByVal value As Boolean)
                ' Overridable like the two properties above, so a subclass can change how prompt
                ' messages are turned on or off.
                OnPropertyChanging(m_DisplayPromptMsgEnabled, value, NameOf(DisplayPromptMsgEnabled))
            End Set
        End Property
        Public Property CalendarInfo() As UltraCalendarInfo
            Get
                Return m_CalendarInfo
            End Get
            Protected Set(ByVal value As UltraCalendarInfo)
                ' CalendarInfo has a Protected setter, while CalendarLook below has a public one,
                ' so outside code can change the look but not the info object.
                OnPropertyChanging(m_CalendarInfo, value, NameOf(CalendarInfo))
            End Set
        End Property

        Public Property CalendarLook() As UltraCalendarLook
            Get
                Return m_CalendarLook
            End Get
            Set(ByVal value As UltraCalendarLook)
                OnPropertyChanging(m_CalendarLook, value, NameOf(CalendarLook))

            End Set
        End Property

        Protected Property Components() As System.ComponentModel.IContainer
            Get
                Return m_Components
            End Get
            Set(ByVal value As System.ComponentModel.IContainer)
                ' The setter takes any IContainer implementation, or Nothing, and passes it
                ' straight to OnPropertyChanging.
                OnPropertyChanging(m_Components, value, NameOf(Components))
            End Set
        End Property
        ''' <summary>
        ''' Fills empty subjects in ValidateValueProperty, EscapeEdit and RemoveNullValueItems.
        ''' </summary>
        Public Property DefaultValue() As Object
            Get
                Return m_DefaultValue
            End Get
            Set(ByVal value As Object)
                ' The property is typed Object, so any value is accepted with no type check when
                ' assigned; value types are boxed when stored.
                OnPropertyChanging(m_DefaultValue, value, NameOf(DefaultValue))
            End Set
        End Property
        Protected Property TextFromKeyBoard() As String
            Get
                Return m_TextFromKeyBoard
            End Get
            Set(ByVal value As String)
                ' The string is kept as passed, with no trimming or length limit applied in this
                ' setter.
                OnPropertyChanging(m_TextFromKeyBoard, value, NameOf(TextFromKeyBoard))
            End Set
        End Property

        ''' <summary>
        ''' Set at the end of every Dispose(Boolean) call.
        ''' </summary>
        Public Property Disposed() As Boolean
            Get
                Return m_Disposed
            End Get
            Set(ByVal value As Boolean)
                ' The setter is public, so code outside Dispose can change the flag too.
                OnPropertyChanging(m_Disposed, value, NameOf(Disposed))
            End Set
        End Property
        ''' <summary>
        ''' Must be set before InitializeDecimalSeparator hooks its KeyDown.
        ''' </summary>
        Public Property Control() As Control
            Get
                Return m_Control
            End Get
            Set(ByVal value As Control)
                ' The control reference goes through OnPropertyChanging like the other setters.
                ' Assigning it after the KeyDown hook is made does not move the hook to the new
                ' control by itself.
                OnPropertyChanging(m_Control, value, NameOf(Control))
            End Set
        End Property

#End Region

    End Class

End Namespace
