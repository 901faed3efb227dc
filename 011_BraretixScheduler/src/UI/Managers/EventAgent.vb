Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Events
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.UI.Converters
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.Utils

Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree

Imports NLog

Namespace UI.Managers

    Partial Public MustInherit Class EventAgent : Implements IDisposable

        ''' <summary>
        ''' Shared for creating unique qualifier
        ''' </summary>
        ''' <remarks></remarks>
        Protected Shared Count As Int32 = 0

#Region " Logger "

        ''' <summary>
        ''' Main logger.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Property Logger As NLog.Logger = LogManager.GetLogger(LoggerNameProvider.UI)

#End Region

#Region " Class Definition "

        ''' <summary>
        ''' Index keyboard
        ''' </summary>
        ''' <remarks></remarks>
        Protected Enum KeyType As Integer

            None = 0

            Action = 1
            Letter = 2
            Symbol = 3
            Number = 4

            MoveVertical = 5
            MoveHorizontal = 6
            Move = 7

            Enter = 8
            Back = 9
            Delete = 10
            Paste = 11

            DecimalSeparator = 12
            SignNegative = 13
            SignPositive = 14
            Space = 15
            UnderScope = 16
            Escape = 17
        End Enum

        ''' <summary>
        ''' Ascii stays 0 unless the key is a letter, a digit, or a keypad digit with NumLock on.
        ''' </summary>
        Protected Structure KeyTypeResults

            Public Index As KeyType
            Public Ascii As Byte

            Public Sub New(ByVal value As KeyType)

                Index = value
                Ascii = 0
            End Sub
        End Structure

#End Region

#Region " Private Data Members "

        ''' <summary>
        ''' Parent object
        ''' </summary>
        ''' <remarks></remarks>
        Protected WithEvents m_Application As SchedulerApplication
        Private m_ShortcutsEnabled As Boolean = False
        Private m_AppointmentDialogDisabled As Boolean = True

        Protected m_Editor As EmbeddableEditorBase

        ''' <summary>
        ''' Calendar info (reference) used to see selection change
        ''' </summary>
        ''' <remarks></remarks>
        Protected WithEvents m_CalendarInfo As UltraCalendarInfo
        ''' <summary>
        ''' Calendar style used in order to modified the style of the object
        ''' </summary>
        ''' <remarks></remarks>
        Protected WithEvents m_CalendarLook As UltraCalendarLook

        Private m_DisplayPromptMsgEnabled As Boolean
        Private m_Components As System.ComponentModel.IContainer

        ''' <summary>
        ''' Timer to make sure double click edit
        ''' </summary>
        ''' <remarks></remarks>
        Protected WithEvents TimerEditorEnterEditMode As Timer
        ''' <summary>
        ''' Timer to allow edit after a slight movement
        ''' </summary>
        ''' <remarks></remarks>
        Protected WithEvents TimerAllowEdit As Timer

        Private WithEvents m_TextBox As TextBox
        Private WithEvents m_TimerSeparator As Timer = Nothing

        Private m_DefaultValue As Object

        Private m_TextFromKeyBoard As String = String.Empty

        Protected WithEvents m_ContextMenuStrip As ContextMenuStrip

        ''' <summary>
        ''' Boolean used to determine when the class can free its memory or not
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Disposed As Boolean
        Private m_SupportEditMenu As Boolean = True
        Private m_SeparatorKeyCode As Keys
        Private m_SeparatorEnabled As Boolean
        Private m_Separator As String
        Private m_LastKeyBoardAction As KeyType
        Private m_Enabled As Boolean = False
        Private m_EditorType As EditorType
        Private m_Control As Control

#End Region

#Region " Public Members "

        Public MustOverride Property Editor() As EmbeddableEditorBase

#End Region

#Region " Protected Members "

        ''' <summary>
        ''' Initializes internal Min, Max and default value attributes
        ''' </summary>
        ''' <param name="minValue"></param>
        ''' <param name="maxValue"></param>
        ''' <param name="defaultValue"></param>
        ''' <remarks></remarks>
        Protected MustOverride Sub InitializeValues(ByVal minValue As Object, ByVal maxValue As Object, ByVal defaultValue As Object, _
                                                    ByVal index As EditorType)
        ''' <summary>
        ''' Initializes internal default value
        ''' </summary>
        ''' <param name="defaultValue"></param>
        ''' <remarks></remarks>
        Protected MustOverride Sub InitializeValues(ByVal defaultValue As Object, ByVal index As EditorType)


        Protected MustOverride Sub InitializeEditorValue()
        ''' <summary>
        ''' Creates the appointment and enter new edit mode
        ''' </summary>
        ''' <remarks></remarks>
        Protected MustOverride Sub CreateAppointmentAndEnterEditMode()

#End Region

#Region " Public Member Functions "

        ''' <summary>
        ''' Gets the value type
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride Function GetValueType() As Type

        Public MustOverride Sub LaunchEditor(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Public MustOverride Sub KeyDownEvent(ByVal sender As Control, ByVal e As System.Windows.Forms.KeyEventArgs)

#End Region

#Region " Protected Member Functions "

        Protected MustOverride Sub AppointmentFirstEdit()

        Protected MustOverride Sub EditingText(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Protected MustOverride Function IsValueInRange(ByVal value As Object) As Boolean

        Protected MustOverride Function GetValueInRange(ByVal value As Object) As Object

        Protected MustOverride Function GetTextBox() As TextBox

        Protected MustOverride Sub ResetLink(ByVal enabled As Boolean)

        Protected MustOverride Sub EnableManager()

        Protected MustOverride Sub DisableManager()

#End Region

#Region " Public Properties "

        Public Property Key As String
            Get
                Return m_Key
            End Get
            Protected Set(ByVal value As String)
                m_Key = value
            End Set
        End Property

        Public ReadOnly Property Id As Int32
            Get
                Return m_Id
            End Get
        End Property

        Public Property EventManager As EventManager
            Get
                Return m_EventManager
            End Get
            Set(ByVal value As EventManager)
                m_EventManager = value
            End Set
        End Property

        ''' <summary>
        ''' Day view in which the appointments are edited
        ''' </summary>
        ''' <remarks></remarks>
        Public Property DayView As UltraDayView
            Get
                Return m_DayView
            End Get
            Set(ByVal value As UltraDayView)
                m_DayView = value
            End Set
        End Property

        Public Property SupportEditMenu() As Boolean
            Get
                Return m_SupportEditMenu
            End Get
            Protected Set(ByVal value As Boolean)
                m_SupportEditMenu = value
            End Set
        End Property

        Public Property Application() As SchedulerApplication
            Get
                Return m_Application
            End Get
            Protected Set(ByVal value As SchedulerApplication)
                m_Application = value
            End Set
        End Property

        Public Property EditorType() As EditorType
            Get
                Return m_EditorType
            End Get
            Set(ByVal value As EditorType)
                m_EditorType = value
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return m_Enabled
            End Get
            Set(ByVal value As Boolean)
                m_Enabled = value
                ' Assigning the same value again still calls EnableManager or DisableManager.
                If m_Enabled Then
                    EnableManager()
                Else
                    DisableManager()
                End If
            End Set
        End Property

#End Region

#Region " Protected Properties "

        ''' <summary>
        ''' Gets or sets the keyboard type of last key pressed
        ''' </summary>
        ''' <remarks></remarks>
        Protected Property LastKeyBoardAction() As KeyType
            Get
                Return m_LastKeyBoardAction
            End Get
            Set(ByVal value As KeyType)
                m_LastKeyBoardAction = value
            End Set
        End Property

        Public Property TextBox() As TextBox
            Get
                ' Store the return value of the change
                ' ensures that the correct control is 
                ' used to resonate with the day view
                ' modified to prevent Null Reference

                If m_TextBox Is Nothing Then
                    m_TextBox = GetTextBox()
                End If

                Return m_TextBox
            End Get
            Protected Set(ByVal value As TextBox)
                ' Only this setter keeps Control in step. The lazy fill in the getter does not set
                ' m_Control, and InitializeDecimalSeparator hooks m_Control.
                m_TextBox = value
                m_Control = value
            End Set
        End Property

        Protected Property Separator() As String
            Get
                Return m_Separator
            End Get
            Set(ByVal value As String)
                m_Separator = value
            End Set
        End Property

        Public Property SeparatorEnabled() As Boolean
            Get
                Return m_SeparatorEnabled
            End Get
            Protected Set(ByVal value As Boolean)
                m_SeparatorEnabled = value
                ' The separator is read from the UI culture current at this moment. A later
                ' culture change is not picked up until this is set to True again.
                If value Then
                    InitializeDecimalSeparator()
                End If
            End Set
        End Property

        Public Overridable Property AppointmentDialogDisabled() As Boolean
            Get
                Return m_AppointmentDialogDisabled
            End Get
            Set(ByVal value As Boolean)
                m_AppointmentDialogDisabled = value
            End Set
        End Property

        Public Overridable Property ShortcutsEnabled() As Boolean
            Get
                Return m_ShortcutsEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ShortcutsEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Enables or disables the display of the prompt message editors
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Property DisplayPromptMsgEnabled() As Boolean
            Get
                Return m_DisplayPromptMsgEnabled
            End Get
            Set(ByVal value As Boolean)
                m_DisplayPromptMsgEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets calendar info reference
        ''' </summary>
        ''' <remarks>Useful to get the selected appointments</remarks>
        Public Property CalendarInfo() As UltraCalendarInfo
            Get
                Return m_CalendarInfo
            End Get
            Protected Set(ByVal value As UltraCalendarInfo)
                m_CalendarInfo = value
            End Set
        End Property

        Public Property CalendarLook() As UltraCalendarLook
            Get
                Return m_CalendarLook
            End Get
            Set(ByVal value As UltraCalendarLook)
                m_CalendarLook = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the components container
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Property Components() As System.ComponentModel.IContainer
            Get
                Return m_Components
            End Get
            Set(ByVal value As System.ComponentModel.IContainer)
                m_Components = value
            End Set
        End Property

        Public Property DefaultValue As Object
            Get
                ' The value lives on EventManager, not on the agent, so agents that share a
                ' manager share one default. EventManager must be set.
                Return EventManager.DefaultValue
            End Get
            Set(ByVal value As Object)
                EventManager.DefaultValue = value
            End Set
        End Property

        ''' <summary>
        ''' Text from keyboard (accumulator)
        ''' </summary>
        ''' <remarks></remarks>
        Protected Property TextFromKeyBoard As String
            Get
                Return m_TextFromKeyBoard
            End Get
            Set(ByVal value As String)
                m_TextFromKeyBoard = value
            End Set
        End Property


        Protected Property ContextMenuStrip() As ContextMenuStrip
            Get
                Return m_ContextMenuStrip
            End Get
            Set(ByVal value As ContextMenuStrip)
                m_ContextMenuStrip = value
            End Set
        End Property

        Public Property Disposed() As Boolean
            Get
                Return m_Disposed
            End Get
            Set(ByVal value As Boolean)
                m_Disposed = value
            End Set
        End Property

        Public Property Control() As Control
            Get
                Return m_Control
            End Get
            Set(ByVal value As Control)
                m_Control = value
            End Set
        End Property

#End Region

#Region " Protected Methods "

        ''' <summary>
        ''' Initializes several controls: timer, etc.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub InitializeControls(owner As EventManager)
            Application = owner.Application

            ' added to make sure that nothing is done if we don't have an
            ' application to work on...
            If Not IsNothing(Application) AndAlso Not IsNothing(Application.MainControl) Then
                Components = Application.MainControl.ComponentsContainer
                ' EnableManager is called directly, so the Enabled property stays False until it
                ' is set. It also runs before the timers exist, so it must not use them. Without
                ' an application and a main control the timers stay Nothing, yet TimerAllowEditOn
                ' and EditorEnterEditModeOn need them.
                EnableManager()
                InitializeTimers(m_Components)
            End If
        End Sub

        ''' <summary>
        ''' Initializes Agent classes
        ''' </summary>
        ''' <param name="owner">Owning event manager</param>
        ''' <param name="minValue"></param>
        ''' <param name="maxValue"></param>
        ''' <param name="defaultValue"></param>
        ''' <remarks></remarks>
        Friend Sub InitializeClass(owner As EventManager, ByVal minValue As Object, ByVal maxValue As Object, ByVal defaultValue As Object, _
                                   ByVal index As EditorType)

            ' Values are set before InitializeControls, which calls EnableManager.
            InitializeValues(minValue, maxValue, defaultValue, index)
            InitializeControls(owner)

        End Sub

        ''' <summary>
        ''' Initializes Agent classes
        ''' </summary>
        ''' <param name="defaultValue"></param>
        ''' <remarks></remarks>
        Friend Sub InitializeClass(owner As EventManager, ByVal defaultValue As Object, ByVal index As EditorType)

            InitializeValues(defaultValue, index)
            InitializeControls(owner)

        End Sub

        ''' <summary>
        ''' Initializes timers
        ''' </summary>
        ''' <param name="components"></param>
        ''' <remarks></remarks>
        Private Sub InitializeTimers(ByVal components As System.ComponentModel.IContainer)

            TimerEditorEnterEditMode = RunTime.GetNewTimer(components, 10)
            TimerAllowEdit = RunTime.GetNewTimer(components, 100)

        End Sub

        ''' <summary>
        ''' Initializes Decimal symbol separator. 
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeDecimalSeparator()
            Separator = System.Globalization.CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator
            'NumberDecimalSeparator: returns the separator for the current culture
            Select Case Separator
                Case "."
                    m_SeparatorKeyCode = Keys.OemPeriod

                Case ","
                    m_SeparatorKeyCode = Keys.Oemcomma

                Case Else
                    ' The culture's separator has no fixed key here, so the key is learned. This
                    ' handler records the key code of the next KeyDown on m_Control, and the timer
                    ' below types the separator through SendKeys to produce that KeyDown.
                    ' m_Control must already be set, or AddHandler throws a
                    ' NullReferenceException.
                    AddHandler m_Control.KeyDown, AddressOf ControlKeyDown
                    m_TimerSeparator = RunTime.GetNewTimer(Components, 50)
                    m_TimerSeparator.Enabled = True
            End Select
        End Sub
#End Region

#Region " Private Properties "


        Private WithEvents m_DayView As UltraDayView

        Private WithEvents m_EventManager As EventManager

#End Region

#Region " Declarations "
        ''' <summary>
        ''' Unique identifier for agent
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Id As Int32 = Count

        Private m_Key As String

        ' Used to manage the process of validating the selected 
        ' timeframe before deleting an existing appointment or
        ' creating a new one...
        Private m_TimerAllowEditCount As Int32

        ' Used to identify whether or not the handlers have already 
        ' been addressed...
        Protected m_HandlerConut As Int32 = 0

        Public Event EditingAppointment(ByVal sender As Object, ByVal e As AddingAppointmentArgs)

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)

#End Region

#Region " Construtors "

        ''' <summary>
        ''' Initializes a new instance of the EventAgent
        ''' </summary>
        ''' <param name="owner">Containing manager</param>
        ''' <param name="key">Unique key identifying the agent</param>
        ''' <param name="value">Owning control</param>
        ''' <remarks></remarks>
        Public Sub New(owner As EventManager, key As String, value As UltraDayView)
            ' owner must not be Nothing. m_Id is taken from Count before this body runs, so the
            ' first agent gets 0 and the increment gives the next agent 1.
            Application = owner.Application

            EventManager = owner
            DayView = value

            Me.Key = key

            ' Allow for unique identifier for every object
            Count += 1
        End Sub

#End Region

#Region " Internal Methods "

#End Region

#Region " Timer Functions "

#End Region

#Region " Supported Separator Functions "

        ''' <summary>
        ''' Triggered by timer to force the use of the decimalsepator key
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub TimerSeparator_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_TimerSeparator.Tick
            If m_TimerSeparator.Enabled Then
                m_TimerSeparator.Enabled = False
                ' The separator is wrapped in braces so SendKeys types it literally, even when it
                ' is one of its special characters such as plus, caret, percent or tilde. The
                ' timer is disabled before sending, so only one keystroke is generated.
                System.Windows.Forms.SendKeys.Send(String.Format("{0}{1}{2}", New String() {"{", System.Globalization.CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator, "}"}))
            End If
        End Sub

        Private Sub ControlKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            If Not m_TimerSeparator Is Nothing Then
                ' Whatever KeyDown reaches m_Control first while the timer exists becomes the
                ' separator key. Disposing the timer and removing the handler make this a one-time
                ' capture.
                m_SeparatorKeyCode = e.KeyCode
                m_TimerSeparator = CType(RunTime.Dispose(m_TimerSeparator), Timer)
                RemoveHandler m_Control.KeyDown, AddressOf ControlKeyDown
            End If
        End Sub

#End Region

#Region " Event handler Functions "

        Private Sub ViewKeyDown(ByVal sender As Object, _
                                   ByVal e As System.Windows.Forms.KeyEventArgs)
            LaunchEditor(sender, e)
        End Sub

        Private Sub DayViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            ' The following code needs to be addressed to ensure that the 
            ' Editor is options are created on single clicks as well as double clicks
            ' However when the editor is active and the appointment dialog is activated
            ' the value will not commit through the edit box.  The following code needs to be addressed
            ' and validation needs to be established...

            If CalendarInfo.SelectedAppointments.Count = 1 AndAlso Not Editor.IsInEditMode Then
                ' The edit control is now subject to a delay
                ' before the edit mode is activated.
                TimerAllowEditOn()
            Else
                ' if we only click on a closed day which is a blank space- we do not open
                ' the edit mode. Because mouse_down event arise when we do some actions, like, 
                ' clicking on a close day, the agent disable the edit mode after the redesign process
                ' which is not expected so we set the edit allowed to false when we miss all.
                EventManager.EditAllowed = False
            End If
        End Sub

#End Region

#Region " Add & Remove Handler Functions "

        Public Overridable Sub AddHandlers()

            ' Added to prevent the looping effect which creates doublle/
            ' triple click effect when all else fails.

            If m_HandlerConut <= 0 Then

                ' CalendarInfo handlers are attached only if CalendarInfo is already set when this
                ' runs.
                If (Not (m_CalendarInfo) Is Nothing) Then
                    AddHandler m_CalendarInfo.BeforeDisplayAppointmentDialog, AddressOf BeforeDisplayAppointmentDialog

                    AddHandler m_CalendarInfo.OwnerDataError, AddressOf CalendarInfoOwnerDataError
                    AddHandler m_CalendarInfo.ProjectDataError, AddressOf CalendarInfoProjectDataError
                    AddHandler m_CalendarInfo.TaskDataError, AddressOf CalendarInfoTaskDataError
                End If


                ' Create handler...
                If (Not (m_DayView) Is Nothing) Then

                    AddHandler m_DayView.MouseDown, AddressOf DayViewMouseDown
                    AddHandler m_DayView.KeyDown, AddressOf ViewKeyDown

                    ' The counter moves only when DayView is set. Set DayView before calling, or
                    ' the guard stays open and the next call subscribes the CalendarInfo and
                    ' Application handlers again.
                    m_HandlerConut += 1

                End If

                If Not m_Application Is Nothing Then
                    AddHandler m_Application.EditingRequest, AddressOf ApplicationEditingRequest
                End If

            End If

        End Sub

        Public Overridable Sub RemoveHandlers()
            If m_HandlerConut > 0 Then

                ' RemoveHandler acts on the objects held now. If CalendarInfo, Application or
                ' DayView was replaced after AddHandlers, the handlers on the earlier objects stay
                ' attached.
                If (Not (m_CalendarInfo) Is Nothing) Then
                    RemoveHandler m_CalendarInfo.BeforeDisplayAppointmentDialog, _
                                    AddressOf BeforeDisplayAppointmentDialog

                    RemoveHandler m_CalendarInfo.OwnerDataError, AddressOf CalendarInfoOwnerDataError
                    RemoveHandler m_CalendarInfo.ProjectDataError, AddressOf CalendarInfoProjectDataError
                    RemoveHandler m_CalendarInfo.TaskDataError, AddressOf CalendarInfoTaskDataError
                End If

                If Not m_Application Is Nothing Then
                    RemoveHandler m_Application.EditingRequest, AddressOf ApplicationEditingRequest
                End If

                ' Remove handler...
                If (Not (m_DayView) Is Nothing) Then

                    RemoveHandler m_DayView.MouseDown, AddressOf DayViewMouseDown
                    RemoveHandler m_DayView.KeyDown, AddressOf ViewKeyDown

                    m_HandlerConut -= 1

                End If

            End If
        End Sub

#End Region

#Region " Protected Methods "

        ''' <summary>
        ''' Validates Subject property of Appointment object
        ''' </summary>
        ''' <param name="value">Appointment object to update</param>
        ''' <remarks></remarks>
        Public Overridable Sub ValidateValueProperty(value As DCAppointment)
            ' A Subject that is Nothing or empty gets the default value. DefaultValue is read
            ' through EventManager, which must be set.
            If String.IsNullOrEmpty(value.Subject) Then
                value.SetValue(DefaultValue)
            End If
        End Sub

        ' This method was renamed from ValidateEnterEditMode
        ' to EditorEnterEditmode. This method will most likely be redesigned
        ' at some point to ensure simplified use of the agent's methods.
        Protected Overridable Sub EditorEnterEditMode()
            ' Zero selected appointments creates one, exactly one raises EditingAppointment, and
            ' two or more do nothing.
            Select Case CalendarInfo.SelectedAppointments.Count
                Case 0
                    CreateAppointmentAndEnterEditMode()

                Case 1
                    RaiseEvent EditingAppointment(Me, New AddingAppointmentArgs(CType(CalendarInfo.SelectedAppointments(0), DCAppointment)))

            End Select

        End Sub

        Public Sub EditorEnterEditModeOn(item As DCAppointment)
            ' Not ideal, but allowing the edit mode to activate immediately
            ' will trigger a timing issue if the appointment is selected and 
            ' removed...  However the delay in the click event may cause issues
            ' with minimum click urgency...

            EditorEnterEditModeOn(item, 10)

        End Sub

        Public Sub EditorEnterEditModeOn(item As DCAppointment, value As Long)
            ' CInt throws OverflowException above Int32.MaxValue, and Timer.Interval rejects zero
            ' or less. EditorEnterEditMode reads the selection when the timer fires, not when this
            ' is called.
            TimerEditorEnterEditMode.Interval = CInt(value)
            TimerEditorEnterEditMode.Enabled = True
        End Sub

        Protected Overridable Function AddAppoinment(startDate As DateTime, endDate As DateTime) As DCAppointment

            ' The new appointment takes the manager's IdentifierID and this agent's Key. It is not
            ' added to the calendar here.
            Return New DCAppointment(EventManager.IdentifierID, Key, startDate, endDate)

        End Function

        Private Sub TimerEditorEnterEditModeTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerEditorEnterEditMode.Tick

            ' Disabling before the call makes each start of the timer run EditorEnterEditMode
            ' once.
            If TimerEditorEnterEditMode.Enabled Then
                TimerEditorEnterEditMode.Enabled = False
                EditorEnterEditMode()
            End If
        End Sub

        ''' <summary>
        ''' KeyType selection function
        ''' </summary>
        ''' <param name="e">Control KeyEventArgs</param>
        ''' <returns>index of KeyType and Ascii value for Keys values.</returns>
        ''' <remarks></remarks>
        Protected Overridable Function SelectionKeyType(ByVal e As System.Windows.Forms.KeyEventArgs) As KeyTypeResults

            Dim keyResults As New KeyTypeResults(KeyType.None)
            Dim control As Boolean = ControlCheck(keyResults, e)

            If control Then
                LastKeyBoardAction = keyResults.Index
                Return keyResults
            End If

            Select Case e.KeyCode
                Case Keys.D0 To Keys.D9
                    NumberCheck(keyResults, e)

                Case Keys.NumPad0 To Keys.NumPad9
                    PadNumberCheck(keyResults, e)

                Case Keys.Enter
                    keyResults.Index = KeyType.Enter

                Case Keys.Back
                    keyResults.Index = KeyType.Back

                Case Keys.Delete
                    keyResults.Index = KeyType.Delete

                Case Keys.Left, Keys.Right
                    keyResults.Index = KeyType.MoveHorizontal

                Case Keys.Up, Keys.Down
                    keyResults.Index = KeyType.MoveVertical

                Case Keys.Space
                    keyResults.Index = KeyType.Space

                Case Keys.A To Keys.Z
                    keyResults.Index = KeyType.Letter
                    ' Keys.A to Keys.Z equal the uppercase ASCII codes 65 to 90, so Ascii is
                    ' always uppercase whatever the Shift state.
                    keyResults.Ascii = CType(e.KeyCode, Byte)

                Case Keys.OemMinus
                    keyResults.Index = KeyType.SignNegative

                Case Keys.Subtract
                    ' Shift turns keypad minus into UnderScope. Keypad plus is a Symbol unless
                    ' shifted, when it is SignPositive.
                    keyResults.Index = CType(IIf(e.Shift, KeyType.UnderScope, KeyType.SignNegative), KeyType)

                Case Keys.Add
                    keyResults.Index = CType(IIf(e.Shift, KeyType.SignPositive, KeyType.Symbol), KeyType)

                Case Keys.Oemplus
                    keyResults.Index = KeyType.SignPositive

                Case Keys.Escape
                    keyResults.Index = KeyType.Escape

                Case Else

                    ' Any key not matched above stays None unless it is the decimal separator.
                    If IsDecimalSeparator(e.KeyCode, e.Modifiers) Then
                        keyResults.Index = KeyType.DecimalSeparator
                    End If

            End Select

            ' LastKeyBoardAction is set on every path, including None for unrecognized keys.
            ' ViewAfterExitEditMode reads it to decide whether the exit came from Escape.
            LastKeyBoardAction = keyResults.Index

            Return keyResults

        End Function

        Private Function IsDecimalSeparator(ByVal keyCode As Keys, ByVal modifiers As Keys) As Boolean

            ' Modifiers are folded into the compared value, so a key held with Shift, Ctrl or Alt
            ' never matches a plain key code. For example, Shift+OemPeriod gives Keys.OemPeriod Or
            ' Keys.Shift, which equals neither Keys.Decimal nor a separator learned as
            ' Keys.OemPeriod.
            Dim keyBoard As Keys = keyCode Or modifiers

            If keyBoard.Equals(Keys.Decimal) Then
                Return True
            End If

            Return m_SeparatorKeyCode = keyBoard

        End Function


        ''' <summary>
        ''' Control Keys check: CTRL & ALT
        ''' </summary>
        ''' <param name="params">KeyTypeResults need modifications.</param>
        ''' <param name="e">Control KeyEventArgs</param>
        ''' <returns>True if control key otherwise False</returns>
        ''' <remarks></remarks>
        Private Function ControlCheck(ByRef params As KeyTypeResults, _
                              ByVal e As System.Windows.Forms.KeyEventArgs)

            ' Ctrl+V alone is Paste. Ctrl+Alt falls through to the Alt branch, so Ctrl+Alt+V is
            ' Action. When this returns True, SelectionKeyType returns at once without looking at
            ' the key code.
            If e.Control AndAlso Not e.Alt Then
                Select Case e.KeyCode
                    Case Keys.V
                        params.Index = KeyType.Paste

                    Case Else
                        ' copy, delete ... DO NOT HANDLE BY THE EDITOR
                        params.Index = KeyType.Action
                End Select

                Return True

            ElseIf e.Alt Then
                params.Index = KeyType.Action
                Return True

            End If

            Return False

        End Function

        ''' <summary>
        ''' Number check
        ''' </summary>
        ''' <param name="results">KeyTypeResults need modifications.</param>
        ''' <param name="e">Control KeyEventArgs</param>
        ''' <returns>True if number</returns>
        ''' <remarks></remarks>
        Private Function NumberCheck(ByRef results As KeyTypeResults, _
                              ByVal e As System.Windows.Forms.KeyEventArgs)
            ' Keys.D0 to Keys.D9 equal the ASCII digit codes 48 to 57. A shifted digit is a Symbol
            ' and leaves Ascii at 0.
            If e.Shift Then
                results.Index = KeyType.Symbol
            Else
                results.Index = KeyType.Number
                results.Ascii = CType(e.KeyCode, Byte)
            End If
            Return Not e.Shift
        End Function

        ''' <summary>
        ''' PadNumber check
        ''' </summary>
        ''' <param name="results">KeyTypeResults need modifications.</param>
        ''' <param name="e">Control KeyEventArgs</param>
        ''' <returns>True if number</returns>
        ''' <remarks></remarks>
        Private Function PadNumberCheck(ByRef results As KeyTypeResults, _
                          ByVal e As System.Windows.Forms.KeyEventArgs)

            If My.Computer.Keyboard.NumLock Then
                results.Index = KeyType.Number
                ' Keys.NumPad0 is 96 and the ASCII digit zero is 48, so this maps a keypad key to
                ' its digit character. NumPad7 is 103, and 103 - 96 + 48 = 55, the code of "7".
                results.Ascii = CType(e.KeyCode - 96 + 48, Byte)
                Return True
            Else
                ' With NumLock off the keypad acts as arrows. Subtracting 96 gives the digit, so 4
                ' and 6 move horizontally, 2 and 8 move vertically, and every other keypad digit
                ' counts as Move. NumLock is read from the keyboard state when the key is handled,
                ' not from the event.
                Select Case e.KeyCode - 96
                    Case 4, 6
                        results.Index = KeyType.MoveHorizontal
                    Case 2, 8
                        results.Index = KeyType.MoveVertical
                        ' should be managed by allowEdit
                    Case Else
                        results.Index = KeyType.Move
                End Select
            End If
            Return False
        End Function

        Protected Sub CancelAction(ByVal e As System.Windows.Forms.KeyEventArgs)
            ' Setting SuppressKeyPress as well keeps the KeyPress event, and so the typed
            ' character, from reaching the control.
            e.Handled = True
            e.SuppressKeyPress = True
        End Sub

        ''' <summary>
        ''' The menu text is normalized by dropping ampersands and spaces and lowering case, so
        ''' "&amp;New Item" becomes "newitem". The cast throws if the sender is not a MenuItem.
        ''' </summary>
        Private Sub MenuItem(ByVal sender As Object, ByVal e As System.EventArgs)
            ' To help determine the menu item chosen. 
            ' This sub handles the clicks of all the menuItems.
            MenuClick(CType(sender, System.Windows.Forms.MenuItem).Text.Replace("&", "").Replace(" ", "").ToLower)
        End Sub

        Private Sub MenuClick(ByVal name As String)
        End Sub


#End Region

#Region "Control Disposal"

        ''' <summary>
        ''' Protected Overridable Dispose Control.
        ''' <paramref name="disposing">If disposing, the object will be destroyed.</paramref>
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)

            ' DisposesEverything runs at most once and only when disposing is True. Disposed is
            ' set either way, so a call with False followed by one with True does no cleanup.
            ' Setting the public Disposed property to True beforehand also skips it.
            If Not (Me.Disposed) Then
                If (disposing) Then
                    DisposesEverything()
                End If
            End If

            Me.Disposed = True

        End Sub

        ''' <summary>
        ''' Dispose Control. PUBLIC !!! 
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Protected MustOverride Sub DisposesEverything()

#End Region


#Region " Add & Remove Editor Handler Functions "

        Protected Sub AddAppointmentEditorHandlers(editor As EmbeddableEditorBase)
            ' Make sure that the editor exists and once it does that it isn't
            ' already disposed...
            If Not (editor Is Nothing) AndAlso Not editor.Disposed Then

                AddHandler editor.KeyDown, AddressOf ViewEditorKeyDown
                AddHandler editor.BeforeExitEditMode, AddressOf ViewBeforeExitEditMode
                AddHandler editor.AfterExitEditMode, AddressOf ViewAfterExitEditMode
                AddHandler editor.AfterEnterEditMode, AddressOf ViewAfterEnterEditMode

            End If
        End Sub

        Protected Sub RermoveAppointmentEditorHandlers(editor As EmbeddableEditorBase)
            ' Make sure that the editor exists and once it does that it isn't
            ' already disposed...
            If Not (editor Is Nothing) AndAlso Not editor.Disposed Then

                RemoveHandler editor.KeyDown, AddressOf ViewEditorKeyDown
                RemoveHandler editor.BeforeExitEditMode, AddressOf ViewBeforeExitEditMode
                RemoveHandler editor.AfterExitEditMode, AddressOf ViewAfterExitEditMode
                RemoveHandler editor.AfterEnterEditMode, AddressOf ViewAfterEnterEditMode

            End If
        End Sub

        Private Sub ViewEditorKeyDown(ByVal sender As Object, _
                                ByVal e As System.Windows.Forms.KeyEventArgs)
            EditingText(sender, e)
        End Sub

        Private Sub ViewBeforeExitEditMode(ByVal sender As Object, _
                                ByVal e As BeforeExitEditModeEventArgs)

            Dim Value As Object = Editor.Value

            ' An out-of-range value is replaced by the GetValueInRange result as a display string
            ' before the editor leaves edit mode, so the editor holds an in-range value as it
            ' exits.
            If Not IsValueInRange(Value) Then
                Editor.Value = Tool.Convert.ToDisplayString(GetValueInRange(Value))
            End If
        End Sub

        Private Sub ViewAfterExitEditMode(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The keyboard accumulator is cleared on every exit, so the next edit starts empty.
            TextFromKeyBoard = String.Empty

            ' EscapeEdit is called only when the last classified key was Escape; any other way of
            ' leaving edit mode does not call it.
            If LastKeyBoardAction = EventAgent.KeyType.Escape Then
                EventManager.EscapeEdit()
            End If
        End Sub

        Private Sub ViewAfterEnterEditMode(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Disable the ability to open a dialog while in edit mode.
            EventManager.EditAllowed = False
            InitializeEditorValue()
        End Sub

        Private Sub BeforeDisplayAppointmentDialog(ByVal sender As Object, ByVal e As DisplayAppointmentDialogEventArgs)
            ' The calendar's own appointment dialog is never shown: events are edited in place.
            e.Cancel = True
        End Sub

        Private Sub CalendarInfoOwnerDataError(ByVal sender As Object, ByVal e As OwnerDataErrorEventArgs)
            ' Makes the calendar show its own message box for owner, project and task data errors.
            e.ShowMessageBox = True
        End Sub

        Private Sub CalendarInfoProjectDataError(ByVal sender As Object, ByVal e As ProjectDataErrorEventArgs)
            e.ShowMessageBox = True
        End Sub

        Private Sub CalendarInfoTaskDataError(ByVal sender As Object, ByVal e As TaskDataErrorEventArgs)
            e.ShowMessageBox = True
        End Sub

        Private Sub ApplicationEditingRequest(sender As Object, e As EditingRequestArgs)
            ' Added to address issues that arise if the keys that represent new item, change type, rename, enum, copy, paste 
            ' and remove are pressed while in edit mode with the Timeframe selected.

            ' What is interesting is that whenever menu items (new item, change type, rename, enum, copy, paste, remove)
            ' are clicked in the tree, the tree acts as the master and the editor mods are disabled snd the 
            ' transaction process is allowed to work.

            If e.Owner Is TextBox AndAlso Editor.IsInEditMode Then
                ' Address the deletion of items from the navigation treeview 
                ' while in edit mode...

                Select Case Tool.[Enum].GetEnumValueByString(Of EditMenu)(e.Command.Item.ToString())
                    Case EditMenu.NewItem, EditMenu.RenameItem, EditMenu.ChangeType, EditMenu.EditEnum, EditMenu.Copy, EditMenu.Paste
                        ' Nothing should be done in these instances. The action should take place in the property grid
                        ' and once committal to the workspace occurs. This appointment is committed to the schedule.

                    Case EditMenu.Delete
                        RemoveSelectedItems()

                End Select
            End If
        End Sub

        ''' <summary>
        ''' The agent itself, not the editor, is passed as sender, so EditingText must accept that
        ''' sender.
        ''' </summary>
        Private Sub RemoveSelectedItems()
            ' Self propogate the delete event when the appropriate command is not sent.
            EditingText(Me, New KeyEventArgs(Keys.Delete))
        End Sub

#End Region

        Public Sub ResetHandlers(value As EventManager)
            ' Disabling first lets DisableManager run while the old EventManager is still
            ' assigned; EnableManager then runs with the new one.
            Enabled = False
            EventManager = value
            Enabled = True
        End Sub

        Public Function IsSelectedTimeRangeValid() As Boolean
            For Each range As DateRange In DayView.CalendarInfo.SelectedDateRanges
                ' The first selected date range that contains the slot's start date decides the
                ' result. Bounds are inclusive and compare dates only. With no selected ranges, or
                ' none containing that date, the result is False.
                If DayView.SelectedTimeSlotRange.StartDateTime.Date >= range.StartDate AndAlso _
                    DayView.SelectedTimeSlotRange.StartDateTime.Date <= range.EndDate Then
                    ' If the end date does not occur after the start date, then the timeframe is invalid
                    Return (DayView.SelectedTimeSlotRange.EndDateTime - DayView.SelectedTimeSlotRange.StartDateTime).TotalMinutes > 0
                End If
            Next

            Return False
        End Function

#Region " Time Allow Edit "

        Private Sub TimerAllowEditOn()
            ' Reset the counter count...
            m_TimerAllowEditCount = 0

            TimerAllowEdit.Enabled = True

        End Sub

        Private Sub TimerAllowEdit_Tick(sender As Object, e As EventArgs) Handles TimerAllowEdit.Tick

            If TimerAllowEdit.Enabled Then
                ' The count runs 1, 2, 3, 0, so editing is allowed on the fourth tick after
                ' TimerAllowEditOn. Each new qualifying mouse down resets the count and restarts
                ' the wait.
                m_TimerAllowEditCount = (m_TimerAllowEditCount + 1) Mod 4

                If m_TimerAllowEditCount <= 0 Then
                    ' Stop counting... 4 * 100 milliseconds = 400 milliseconds
                    TimerAllowEdit.Enabled = False

                    EventManager.EditAllowed = True
                End If
            End If

        End Sub

#End Region

    End Class

End Namespace
