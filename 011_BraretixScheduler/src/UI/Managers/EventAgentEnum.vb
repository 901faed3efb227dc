' An editing agent that lets day-view appointments take a value from an enum, shown as a drop-down
' of the enum's display names. ResetLink(True) must run before editing. It reads the enum type
' from the schedule manager, derives the default, minimum and maximum, and then CreateLinks
' attaches the editor and creation filter to the day view and loads the items. Keystrokes build a
' prefix in TextFromKeyBoard, which the editor uses to pick an item. A timer clears that prefix
' after five ticks without input.
Imports System.Collections.Generic
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule
Imports System.Windows.Forms
Imports System
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.Generic

Namespace UI.Managers

  Public Class EventAgentEnum : Inherits GenericNumericEventAgent(Of Double)

#Region "Fields"

    ''' <summary>
    ''' Created on first use and dropped by RemoveLinks, so each CreateLinks gets a new filter.
    ''' </summary>
    Private m_CreationFilter As Braretix.Scheduler.WinComboDropButtonSize.CreationFilter
    Private WithEvents TimerCleanner As Timer
    ''' <summary>
    ''' Ticks since the last keystroke; wraps back to zero at five.
    ''' </summary>
    Private m_TimerCleannerCount As Integer
    ''' <summary>
    ''' Maps display text to its list item; a repeated display name would make Add throw.
    ''' </summary>
    Private m_Items As Dictionary(Of String, ValueListItem)

#End Region

#Region "Properties"

    Public ReadOnly Property Items() As Dictionary(Of String, ValueListItem)
      Get
        If (Me.m_Items Is Nothing) Then Me.m_Items = New Dictionary(Of String, ValueListItem)
        Return Me.m_Items
      End Get
    End Property

    Public Overrides Property AppointmentDialogDisabled() As Boolean
      Get
        Return MyBase.AppointmentDialogDisabled
      End Get
      Set(ByVal Value As Boolean)
        MyBase.AppointmentDialogDisabled = Value
      End Set
    End Property

    Public Overrides Property ShortcutsEnabled() As Boolean
      Get
        Return MyBase.ShortcutsEnabled
      End Get
      Set(ByVal Value As Boolean)
        MyBase.ShortcutsEnabled = Value
        ' Also applies the setting to the editor's text box, when one exists, so a setting changed
        ' after linking still takes effect.
        If ((Not Me.Editor Is Nothing) AndAlso (Not Me.Editor.TextBox Is Nothing)) Then Me.Editor.TextBox.ShortcutsEnabled = Value
      End Set
    End Property

    Public Overloads Property Editor() As EditorWithEnum
      Get
        ' Creates the editor on first access with a value-list owner; the cast expects the base to
        ' hold an EditorWithEnum.
        If (MyBase.Editor Is Nothing) Then MyBase.Editor = New EditorWithEnum(Me.Components, New EmbeddableEditorOwnerWithValueList)
        Return CType(MyBase.Editor, EditorWithEnum)
      End Get
      Set(ByVal value As EditorWithEnum)
        MyBase.Editor() = value
      End Set
    End Property

    Public Overrides Property DisplayPromptMsgEnabled() As Boolean
      Get
        Return MyBase.DisplayPromptMsgEnabled
      End Get
      Set(ByVal Value As Boolean)
        MyBase.DisplayPromptMsgEnabled = Value
      End Set
    End Property

    Friend Property CreationFilter() As Braretix.Scheduler.WinComboDropButtonSize.CreationFilter
      Get
        If (Me.m_CreationFilter Is Nothing) Then Me.m_CreationFilter = New Braretix.Scheduler.WinComboDropButtonSize.CreationFilter
        Return Me.m_CreationFilter
      End Get
      Set(ByVal value As Braretix.Scheduler.WinComboDropButtonSize.CreationFilter)
        Me.m_CreationFilter = value
      End Set
    End Property

    Friend Property EnumType() As System.Type

#End Region

#Region "Constructor/Destructor"

    Public Sub New(ByVal owner As EventManager, ByVal key As String, ByVal value As UltraDayView, ByVal minimumvalue As Object, ByVal maximumvalue As Object, ByVal typename As Type, ByVal defaultindex As Object)
      ' CDbl throws if the bounds cannot convert; the timer is created in the main control's
      ' component container with the argument 1000.
      MyBase.New(owner, key, value, CDbl(minimumvalue), CDbl(maximumvalue), defaultindex, Braretix.Scheduler.Tool.Convert.SystemTypeToEditType(typename))
      Me.TimerCleanner = Tool.RunTime.GetNewTimer(owner.Application.MainControl.ComponentsContainer, 1000)
    End Sub

    Public Sub New(ByVal owner As EventManager, ByVal key As String, ByVal value As UltraDayView, ByVal typename As Type, ByVal defaultIndex As Object)
      ' Bounds come from the lowest and highest enum indexes of the given type.
      Me.New(owner, key, value, Scheduler.Tool.Enum.GetEnumMinIndex(typename), Scheduler.Tool.Enum.GetEnumMaxIndex(typename), typename, defaultIndex)
    End Sub

#End Region

#Region "Methods"

    Protected Overrides Sub ResetLink(ByVal enabled As Boolean)
      If enabled Then
        ' The enum type is re-read from the schedule manager on each link, so bounds and default
        ' follow it.
        Me.EnumType = Me.Application.ScheduleManager.EnumType
        Me.DefaultValue = Braretix.Scheduler.Tool.Enum.GetEnumDefaultItem(Me.EnumType)
        Me.Minimum = CType(Convert.ChangeType(Braretix.Scheduler.Tool.Enum.GetEnumMinIndex(Me.EnumType), GetType(Double)), Double)
        Me.Maximum = CType(Convert.ChangeType(Braretix.Scheduler.Tool.Enum.GetEnumMaxIndex(Me.EnumType), GetType(Double)), Double)
        Me.CreateLinks()
      Else
        Me.RemoveLinks()
      End If
    End Sub

    ''' <summary>
    ''' Ties the filter to the editor before giving it to the day view, then takes the text box from
    ''' the editor, so keystrokes and handlers work on the same control.
    ''' </summary>
    Private Sub CreateLinks()
      Me.Editor.Clear()
      Me.CreationFilter.Owner = Me.Editor
      Me.DayView.CreationFilter = Me.CreationFilter
      Me.DayView.AppointmentEditor = Me.Editor
      Me.TextBox = Editor.TextBox
      Me.TextBox.ShortcutsEnabled = ShortcutsEnabled
      Me.Editor.ButtonDisplayStyle = ButtonDisplayStyle.Always
      Me.Editor.DefaultValue = CType(Me.DefaultValue, String)
      Me.LoadEnum(Me.EnumType, CType(Me.DefaultValue, Double))
      Me.AddHandlers()
    End Sub

    ''' <summary>
    ''' Undoes CreateLinks, starting with the handlers and ending with the text box.
    ''' </summary>
    Private Sub RemoveLinks()
      RemoveHandlers()
      Me.Editor.Clear()
      If ((Not Me.m_CreationFilter Is Nothing)) Then
        Me.m_CreationFilter.Owner = Nothing
        Me.m_CreationFilter = Nothing
      End If
      If (Not Me.DayView Is Nothing) Then
        Me.DayView.CreationFilter = Nothing
        Me.DayView.AppointmentEditor = Nothing
      End If
      Me.TextBox = Nothing
    End Sub

    ''' <summary>
    ''' Only members inside Minimum..Maximum are added, each with its display name as both value and
    ''' text. For example, with bounds 0..2, a member whose value is 3 is skipped.
    ''' </summary>
    Protected Overridable Sub LoadEnum(ByVal type As System.Type, ByVal defaultIndex As Double)
      If Not type Is Nothing Then
        Me.EnumType = type
        Me.Items.Clear()
        Dim myItems As ValueList = Editor.GetItems()
        For Each myValue As System.Enum In Braretix.Scheduler.Tool.Enum.GetSortedValues(type)
          If Me.IsInRange(myValue) Then
            Dim displayNameAttribute As Braretix.Scheduler.Model.Enums.DisplayNameAttribute = Braretix.Scheduler.Tool.Attribute.GetDisplayNameAttribute(myValue)
            Dim item As ValueListItem = myItems.ValueListItems.Add(displayNameAttribute.DisplayName, displayNameAttribute.DisplayName)
            Me.Items.Add(item.DisplayText, item)
          End If
        Next
      End If
    End Sub

    ''' <summary>
    ''' Converts the value to Double and tests it against the bounds. Any conversion failure counts
    ''' as out of range.
    ''' </summary>
    Protected Overridable Function IsInRange(ByVal value As Object) As Boolean
      Try
        Dim numValue As Object = Convert.ChangeType(value, GetType(Double))
        If ((numValue >= Me.Minimum) AndAlso (numValue <= Me.Maximum)) Then Return True
      Catch ex As System.Exception
      End Try
      Return False
    End Function

    Protected Overrides Sub AppointmentFirstEdit()
      If Editor.IsInEditMode Then
        ' An empty text box is seeded with the default's display string, so editing starts on a
        ' valid item.
        If String.IsNullOrEmpty(TextBox.Text) Then Editor.Value = Braretix.Scheduler.Tool.Convert.ToDisplayString(Me.DefaultValue)
        Try
          Editor.SelectAll()
        Catch ex As Exception
        End Try
      End If
    End Sub

    ''' <summary>
    ''' Only Letter, Number and Enter open the editor; a letter or digit seeds the prefix.
    ''' </summary>
    Public Overrides Sub LaunchEditor(ByVal sender As Object, ByVal e As KeyEventArgs)
      Dim selection As EventAgent.KeyTypeResults = SelectionKeyType(e)
      Me.TextFromKeyBoard = String.Empty
      Select Case selection.Index
        Case EventAgent.KeyType.Escape
          EventManager.EscapeEdit()
          Exit Sub
        Case EventAgent.KeyType.Letter, EventAgent.KeyType.Number
          Me.TextFromKeyBoard = Convert.ToChar(selection.Ascii)
        Case EventAgent.KeyType.Delete
          Exit Sub
        Case EventAgent.KeyType.Enter
        Case Else : Exit Sub
      End Select
      ' With one selected appointment, that appointment is edited. With none, a new one is
      ' created. With two or more, nothing happens.
      Select Case DayView.CalendarInfo.SelectedAppointments.Count
        Case 1
          Me.EditorEnterEditModeOn(CType(CalendarInfo.SelectedAppointments(0), DCAppointment))
        Case 0
          Try : CreateAppointmentAndEnterEditMode()
          Catch ex As Exception
            Logger.Error("An error occurred while adding new event: ", ex)
            Me.TextFromKeyBoard = String.Empty
          End Try
      End Select
    End Sub

    Protected Overrides Sub EditingText(ByVal sender As Object, ByVal e As KeyEventArgs)
      If Editor.IsInEditMode Then
        Dim selection As EventAgent.KeyTypeResults = SelectionKeyType(e)
        ' Opens the list first, so the user sees the item that their keys select.
        If Not Editor.IsDroppedDown Then Editor.DroppingDown()
        SelectingItem(selection, e)
      End If
    End Sub

    ''' <summary>
    ''' Left empty so that key-down events start no extra handling here.
    ''' </summary>
    Public Overrides Sub KeyDownEvent(ByVal sender As Control, ByVal e As KeyEventArgs)
    End Sub

    ''' <summary>
    ''' Printable keys extend the prefix by the typed character. Horizontal moves and Back use the
    ''' editor's current text as the reference. Unknown keys are cancelled and reset the prefix.
    ''' </summary>
    Private Sub SelectingItem(ByVal [params] As EventAgent.KeyTypeResults, ByVal e As KeyEventArgs)
      Select Case [params].Index
        Case EventAgent.KeyType.Space, EventAgent.KeyType.Number, EventAgent.KeyType.Letter
          Me.StringMove(Keys.Right, e, Me.TextFromKeyBoard & Convert.ToChar([params].Ascii))
        Case EventAgent.KeyType.UnderScope
          Me.StringMove(Keys.Right, e, Me.TextFromKeyBoard & "_")
        Case EventAgent.KeyType.SignNegative
          Me.StringMove(Keys.Right, e, Me.TextFromKeyBoard & "-")
        Case EventAgent.KeyType.MoveHorizontal
          Me.StringMove(e.KeyCode, e, Editor.CurrentEditText)
        Case EventAgent.KeyType.Action, EventAgent.KeyType.Enter
          Me.TextFromKeyBoard = String.Empty
        Case EventAgent.KeyType.Back
          Me.StringMove(Keys.Left, e, Me.Editor.CurrentEditText)
        Case EventAgent.KeyType.MoveVertical
          Me.TextFromKeyBoard = String.Empty
        Case Else
          Me.CancelAction(e)
          Me.TextFromKeyBoard = String.Empty
      End Select
    End Sub

    ''' <summary>
    ''' Right copies one more character of the reference onto the prefix, and Left drops the last
    ''' character. For example, with prefix "Hi" and the typed "g", the reference is "Hig", so the
    ''' prefix becomes "Hig". Other keys clear the prefix and return without cancelling the key.
    ''' </summary>
    Private Overloads Sub StringMove(ByVal keyCode As Keys, ByVal e As KeyEventArgs, ByVal reference As String)
      Select Case keyCode
        Case Keys.Left
          If Me.TextFromKeyBoard.Length > 1 Then
            Me.TextFromKeyBoard = Me.TextFromKeyBoard.Substring(0, Me.TextFromKeyBoard.Length - 1)
          Else
            Me.TextFromKeyBoard = String.Empty
          End If
        Case Keys.Right
          If Me.TextFromKeyBoard.Length < reference.Length Then Me.TextFromKeyBoard &= reference.Substring(Me.TextFromKeyBoard.Length, 1)
        Case Else
          Me.TextFromKeyBoard = String.Empty
          Exit Sub
      End Select
      Me.CancelAction(e)
      ' The editor returns the text it matched, which replaces the prefix so later keys build on
      ' the chosen item.
      Me.TextFromKeyBoard = Me.Editor.SelectingItemWith(Me.TextFromKeyBoard)
      ' Each accepted key restarts the five-tick countdown.
      Me.TimerCleannerOn()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      ' The timer is released before the base class is disposed.
      Me.DisposesEverything()
      MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub DisposesEverything()
      Scheduler.Tool.RunTime.Dispose(Me.TimerCleanner)
    End Sub

    Protected Overrides Sub InitializeEditorValue()
      ' Runs only while editing and with at most one selected appointment, passing along any
      ' character that launched the editor.
      If Editor.IsInEditMode AndAlso (CalendarInfo.SelectedAppointments.Count <= 1) Then
        Me.Editor.InitializingEditorValue(Me.TextFromKeyBoard)
        Me.TimerCleannerOn()
      End If
    End Sub

    Protected Sub TimerCleannerOn()
      Me.m_TimerCleannerCount = 0
      Me.TimerCleanner.Enabled = True
    End Sub

    ''' <summary>
    ''' Counts 1, 2, 3, 4 and then 0: on the fifth tick after the last restart, the timer stops and
    ''' the prefix is cleared.
    ''' </summary>
    Private Sub TimerCleannerTick(ByVal sender As System.Object, ByVal e As EventArgs) Handles TimerCleanner.Tick
      If Me.TimerCleanner.Enabled Then
        Me.m_TimerCleannerCount = (Me.m_TimerCleannerCount + 1) Mod 5
        If Me.m_TimerCleannerCount = 0 Then
          Me.TimerCleanner.Enabled = False
          Me.TextFromKeyBoard = String.Empty
        End If
      End If
    End Sub

    Protected Overrides Function IsValueInRange(ByVal value As Object) As Boolean
      ' A value is valid only when its string form matches a loaded display name.
      If Not Me.Items.ContainsKey(CStr(value)) Then Return False
      Return True
    End Function

    Protected Overrides Function GetValueInRange(ByVal value As Object) As Object
      ' Any value that fails validation is replaced by the default.
      Return Me.DefaultValue
    End Function

    Protected Overrides Function GetTextBox() As TextBox
      Return Editor.TextBox
    End Function

    Public Overrides Function GetValueType() As Type
      ' Nothing until ResetLink or LoadEnum has set the enum type.
      Return Me.EnumType
    End Function

#End Region

  End Class

End Namespace
