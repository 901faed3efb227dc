' Grid cell editors for enum values (combo with a value list) and numeric values (text). When
' editing starts, the caller arms a timer, and the tick handler sets up the initial text and
' selection once the editor is in edit mode. The enum editor autocompletes: it matches typed text
' to value list items by case-insensitive prefix, dropping trailing characters until something
' matches, and opens the drop-down. The numeric editor fills in a reference or default value. Both
' editors log and swallow exceptions raised when leaving edit mode and dispose their timers in
' Dispose.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Braretix.Scheduler.Tool
Imports Infragistics.Win
Imports NLog

Namespace UI

    Public Class EditorWithEnum
        Inherits EditorWithCombo

        Private m_SelectingAll As Boolean

        ''' <summary>
        ''' Enabled by InitializingEditorValue and disabled on the first tick that finds edit mode,
        ''' so it works as a one-shot deferral.
        ''' </summary>
        Private WithEvents TimerInitializeValue As Timer
        Private WithEvents TimerDroppingDown As Timer
        Private m_Owner As EmbeddableEditorOwnerBase
        Private m_DefaultValue As String
        Private m_ReferenceText As String
        Private m_Id As Integer

        ''' <summary>
        ''' Shared by all instances. Each constructor takes the current value as its Id and then
        ''' increments it, so ids run 0, 1, 2 in creation order.
        ''' </summary>
        Protected Shared Count As Integer = 0
        Protected Property Logger As Logger

        Public ReadOnly Property Id As Integer
            Get
                Return m_Id
            End Get
        End Property

        Public Property ReferenceText As String
            Get
                Return m_ReferenceText
            End Get
            Protected Set(value As String)
                m_ReferenceText = value
            End Set
        End Property

        Public Property DefaultValue As String
            Get
                Return m_DefaultValue
            End Get
            Set(value As String)
                m_DefaultValue = value
            End Set
        End Property

        ''' <summary>
        ''' The getter casts the stored owner, so GetItems and Clear depend on the owner passed to
        ''' the constructor being an EmbeddableEditorOwnerWithValueList.
        ''' </summary>
        Public Shadows Property Owner As EmbeddableEditorOwnerWithValueList
            Get
                Return DirectCast(m_Owner, EmbeddableEditorOwnerWithValueList)
            End Get
            Protected Set(value As EmbeddableEditorOwnerWithValueList)
                m_Owner = value
            End Set
        End Property

        ''' <summary>
        ''' This override and the selection overrides below only forward to the base implementation
        ''' and change no behavior.
        ''' </summary>
        Protected Overrides ReadOnly Property HasOwnDefaultContextMenu As Boolean
            Get
                Return MyBase.HasOwnDefaultContextMenu
            End Get
        End Property

        Protected Overrides Property SelectionLengthInternal As Integer
            Get
                Return MyBase.SelectionLengthInternal
            End Get
            Set(value As Integer)
                MyBase.SelectionLengthInternal = value
            End Set
        End Property

        Protected Overrides Property SelectionStartInternal As Integer
            Get
                Return MyBase.SelectionStartInternal
            End Get
            Set(value As Integer)
                MyBase.SelectionStartInternal = value
            End Set
        End Property

        Protected Overrides Property SelectedTextInternal As String
            Get
                Return MyBase.SelectedTextInternal
            End Get
            Set(value As String)
                MyBase.SelectedTextInternal = value
            End Set
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return MyBase.IsValid
            End Get
        End Property

        ''' <summary>
        ''' Both timers are created through RunTime.GetNewTimer with the given components container.
        ''' </summary>
        Public Sub New(components As IContainer, owner As EmbeddableEditorOwnerBase)
            MyBase.New(owner)
            m_Id = Count
            Logger = LogManager.GetLogger(Utils.LoggerNameProvider.Model)
            Me.Owner = owner
            TimerInitializeValue = Tool.RunTime.GetNewTimer(components, 10)
            TimerDroppingDown = Tool.RunTime.GetNewTimer(components, 10)
            Count += 1
        End Sub

        ''' <summary>
        ''' Only stores the reference text and arms the timer. Matching and selection happen later,
        ''' in SelectingAllTick.
        ''' </summary>
        Public Sub InitializingEditorValue(reference As String)
            ReferenceText = reference
            TimerInitializeValue.Enabled = True
        End Sub

        ''' <summary>
        ''' The Enabled check ignores ticks that arrive after the timer was disabled. If the editor
        ''' is not yet in edit mode, the timer stays enabled and the work is retried on the next
        ''' tick.
        ''' </summary>
        Private Sub SelectingAllTick(sender As Object, e As EventArgs) Handles TimerInitializeValue.Tick
            If Not TimerInitializeValue.Enabled Then Return
            If Not Me.IsInEditMode Then Return

            TimerInitializeValue.Enabled = False

            ' The default is used only when both the reference and the current text are empty.
            If String.IsNullOrEmpty(ReferenceText) AndAlso String.IsNullOrEmpty(Me.TextBox.Text) Then
                ReferenceText = Tool.Convert.ToDisplayString(DefaultValue)
            End If

            SelectingItemWith(ReferenceText)
            SelectingAllEditorValue()
        End Sub

        Private Sub SelectingAllEditorValue()
            If Not Me.IsInEditMode Then Return

            Me.TextBox.SelectAll()
            If Not IsDroppedDown Then DropDown()
        End Sub

        ''' <summary>
        ''' Opens the drop-down and selects the nearest item. Because GetNearestItems takes value
        ''' ByRef, the returned string and the caret position use the shortened prefix. Example:
        ''' with items "Occupied" and "Unoccupied", input "occx" is cut to "occ", "Occupied" is
        ''' selected, the caret goes to 3 and "occ" is returned.
        ''' </summary>
        Public Function SelectingItemWith(value As String) As String
            Dim items As ValueList = GetItems()

            If Not Me.IsInEditMode Then Return value

            If Not Me.IsDroppedDown Then Me.DropDown()

            If String.IsNullOrEmpty(value) Then
                Me.TextBox.SelectionStart = 0
                Me.TextBox.SelectionLength = 0
            Else
                Dim matchings As List(Of ValueListItem) = GetNearestItems(value, items)
                If matchings.Count > 0 Then
                    Dim vli As ValueListItem
                    ' Keeps the current selection when it is among the matches, so typing more
                    ' characters does not jump back to the first match.
                    If items.SelectedItem Is Nothing OrElse Not matchings.Contains(DirectCast(items.SelectedItem, ValueListItem)) Then
                        'Need to select the first item
                        vli = matchings(0)
                    Else
                        vli = DirectCast(items.SelectedItem, ValueListItem)
                    End If

                    items.SelectedItem = vli
                    Me.TextBox.Text = vli.DisplayText
                    ' Places the caret after the matched prefix with nothing selected. The rest of
                    ' the item's display text stays after the caret.
                    Me.TextBox.SelectionStart = value.Length
                    Me.TextBox.SelectionLength = 0
                End If
            End If

            Return value
        End Function

        ''' <summary>
        ''' Compares case-insensitively and keeps list order. An empty value returns an empty list,
        ''' not every item.
        ''' </summary>
        Private Function GetMatchingItems(value As String, items As ValueList) As List(Of ValueListItem)
            Dim matching As New List(Of ValueListItem)
            If String.IsNullOrEmpty(value) Then Return matching

            For Each vli As ValueListItem In items.ValueListItems
                If vli.DisplayText.ToLower.StartsWith(value.ToLower) Then matching.Add(vli)
            Next

            Return matching
        End Function

        ''' <summary>
        ''' Shortens value one character at a time until something matches. If nothing ever matches,
        ''' value ends up empty and the list is empty, because GetMatchingItems returns nothing for
        ''' an empty value.
        ''' </summary>
        Private Function GetNearestItems(ByRef value As String, items As ValueList) As List(Of ValueListItem)
            Dim matchings As List(Of ValueListItem) = GetMatchingItems(value, items)

            While matchings.Count = 0 AndAlso value.Length > 0
                value = value.Substring(0, value.Length - 1)
                matchings = GetMatchingItems(value, items)
            End While

            Return matchings
        End Function

#Region "Public"
        Public Function GetItems() As ValueList
            Return Owner.GetValueList(Nothing)
        End Function

        Public Sub Clear()
            Owner.Clear()
        End Sub
#End Region

        ''' <summary>
        ''' Unlike SelectingAllTick, this disables the timer before checking edit mode, so when not
        ''' in edit mode the drop-down is skipped rather than retried.
        ''' </summary>
        Private Sub TimerDroppingDownTick(sender As Object, e As EventArgs) Handles TimerDroppingDown.Tick

            If Not TimerDroppingDown.Enabled Then Return

            TimerDroppingDown.Enabled = False

            If Me.IsInEditMode Then DropDown()
        End Sub

        Public Sub DroppingDown()
            TimerDroppingDown.Enabled = True
        End Sub

        ''' <summary>
        ''' Exceptions from the base exit logic are logged with an empty message and not rethrown.
        ''' </summary>
        Protected Overrides Sub OnAfterExitEditMode()
            Try
                MyBase.OnAfterExitEditMode()

            Catch ex As Exception
                Logger.Error("", ex)
            End Try
        End Sub

#Region "IDisposable Support"
        ''' <summary>
        ''' Disposes both timers and then calls the base parameterless Dispose. The disposing flag
        ''' is not consulted.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            DisposesEverything()
            MyBase.Dispose()
        End Sub

        Private Sub DisposesEverything()
            RunTime.Dispose(TimerInitializeValue)
            RunTime.Dispose(TimerDroppingDown)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' The numeric counterpart of EditorWithEnum, without a value list. Callers set ReferenceText
    ''' or DefaultValue through the public setters before arming the timer.
    ''' </summary>
    Public Class EditorNumeric
        Inherits EditorWithText

        Private WithEvents TimerInitializeValue As Timer
        Private m_DefaultValue As String
        Private m_ReferenceText As String

        Protected Property Logger As Logger

        Public Property ReferenceText As String
            Get
                Return m_ReferenceText
            End Get
            Set(value As String)
                m_ReferenceText = value
            End Set
        End Property

        Public Property DefaultValue As String
            Get
                Return m_DefaultValue
            End Get
            Set(value As String)
                m_DefaultValue = value
            End Set
        End Property

        Protected Overrides ReadOnly Property HasOwnDefaultContextMenu As Boolean
            Get
                Return MyBase.HasOwnDefaultContextMenu
            End Get
        End Property

        Protected Overrides Property SelectionLengthInternal As Integer
            Get
                Return MyBase.SelectionLengthInternal
            End Get
            Set(value As Integer)
                MyBase.SelectionLengthInternal = value
            End Set
        End Property

        Protected Overrides Property SelectionStartInternal As Integer
            Get
                Return MyBase.SelectionStartInternal
            End Get
            Set(value As Integer)
                MyBase.SelectionStartInternal = value
            End Set
        End Property

        Protected Overrides Property SelectedTextInternal As String
            Get
                Return MyBase.SelectedTextInternal
            End Get
            Set(value As String)
                MyBase.SelectedTextInternal = value
            End Set
        End Property

        Public Sub New(components As IContainer)
            MyBase.New()
            Logger = LogManager.GetLogger(Utils.LoggerNameProvider.Model)
            TimerInitializeValue = Tool.RunTime.GetNewTimer(components, 10)
        End Sub

        Public Sub InitializeingEditorValue()
            TimerInitializeValue.Enabled = True
        End Sub

        ''' <summary>
        ''' The timer is disabled before the edit-mode check in InitializeDisplayValue, so a tick
        ''' outside edit mode does nothing and is not retried.
        ''' </summary>
        Private Sub SelectingAllTick(sender As Object, e As EventArgs) Handles TimerInitializeValue.Tick
            If Not TimerInitializeValue.Enabled Then Return

            TimerInitializeValue.Enabled = False
            InitializeDisplayValue()
        End Sub

        Private Sub InitializeDisplayValue()
            If Not Me.IsInEditMode Then Return

            ' Existing text is kept and fully selected only when it is non-empty and there is no
            ' reference. Otherwise the value is overwritten.
            If String.IsNullOrEmpty(TextBox.Text) OrElse Not String.IsNullOrEmpty(ReferenceText) Then
                SetValueAndPosition()
            Else
                Me.SelectAll()
            End If
        End Sub

        ''' <summary>
        ''' Priority is reference, then default, then empty. Example: reference "12" sets the value
        ''' to "12" with the caret at 2 and nothing selected. No reference with a non-Nothing
        ''' default sets the default's display string, fully selected.
        ''' </summary>
        Private Sub SetValueAndPosition()
            Dim reference As String = ReferenceText
            If String.IsNullOrEmpty(reference) Then
                If DefaultValue Is Nothing Then
                    Value = String.Empty
                Else
                    Value = Tool.Convert.ToDisplayString(DefaultValue)
                    Me.SelectAll()
                End If
            Else
                Value = reference
                Me.SelectionLength = 0
                Me.SelectionStart = reference.Length
            End If
        End Sub


#Region "IDisposable Support"
        ''' <summary>
        ''' Disposes the timer and then calls the base parameterless Dispose, whatever the disposing
        ''' argument is.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            DisposesEverything()
            MyBase.Dispose()
        End Sub

        Private Sub DisposesEverything()
            RunTime.Dispose(TimerInitializeValue)
        End Sub
#End Region

        ''' <summary>
        ''' Exceptions from the base exit logic are logged and swallowed, as in EditorWithEnum.
        ''' </summary>
        Protected Overrides Sub OnAfterExitEditMode()
            Try

                MyBase.OnAfterExitEditMode()
            Catch ex As Exception
                Logger.Error("", ex)
            End Try
        End Sub
    End Class

End Namespace
