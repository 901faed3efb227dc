' Provides numeric editing of day-view appointments for the value type T. It works by wiring an
' EditorNumeric into the day view and filtering each key pressed in the editor's text box, so that
' only digits, one decimal separator, one exponent 'e' and signs in valid places get through. A
' key pressed outside edit mode is added to TextFromKeyBoard. The agent then creates a new
' appointment or edits the single selected one, and InitializeEditorValue hands that text to the
' editor as ReferenceText. ValidateValueProperty clears the buffer after each edit.
Namespace UI.Managers
Public Class EventAgentNumeric(Of T As {IComparable, IFormattable, IConvertible, IComparable(Of T), IEquatable(Of T)})
    Inherits Managers.GenericNumericEventAgent(Of T)

    ''' <summary>
    ''' Mirrors SeparatorEnabled, so an exponent is accepted only when T is Single or Double.
    ''' </summary>
    Protected ReadOnly Property ExponentialSupported As Boolean
        Get
            Return SeparatorEnabled
        End Get
    End Property

#Region "Properties"

    Public Shadows Property Editor As EditorNumeric
        Get
            ' The editor is created on first read, and it goes through the base setter, which
            ' attaches the appointment-editor handlers. The cast fails if an editor of another
            ' type was assigned through the base property.
            If MyBase.Editor Is Nothing Then
                MyBase.Editor = New EditorNumeric(Me.Components)
            End If
            Return CType(MyBase.Editor, EditorNumeric)
        End Get
        Set(ByVal value As EditorNumeric)
            MyBase.Editor = value
        End Set
    End Property

    Public Overrides Property ShortcutsEnabled As Boolean
        Get
            Return MyBase.ShortcutsEnabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.ShortcutsEnabled = value
            ' Keeps the text box's own shortcut setting in step with the agent's.
            Me.TextBox.ShortcutsEnabled = value
        End Set
    End Property

#End Region

#Region "Constructors"

    'constructeur principal
    Public Sub New(owner As EventManager, ByVal key As String, ByVal value As Infragistics.Win.UltraWinSchedule.UltraDayView)
        MyBase.New(owner, key, value)
    End Sub

    'constructeurs accessoires
    Public Sub New(
        owner As EventManager, ByVal key As String, ByVal value As Infragistics.Win.UltraWinSchedule.UltraDayView,
        minimumvalue As T, maximumvalue As T, defaultvalue As T, index As Enums.EditorType)
        ' The main constructor must run first so the day view and handlers exist before the limits
        ' and default are stored.
        Me.New(owner, key, value)
        MyBase.InitializeClass(owner, minimumvalue, maximumvalue, defaultvalue, index)
    End Sub

    Public Sub New(owner As EventManager, ByVal key As String, ByVal value As Infragistics.Win.UltraWinSchedule.UltraDayView,
                            defaultvalue As T, index As Enums.EditorType)
        Me.New(owner, key, value)
        ' Only a default and the editor type are supplied here, with no explicit limits.
        MyBase.InitializeClass(owner, defaultvalue, index)
    End Sub

#End Region

#Region "Methods"

    Protected Overrides Sub InitializeControls(ByVal owner As EventManager)
        MyBase.InitializeControls(owner)
        ' ResetLink runs before the separator flag is set, so the flag reflects T only from this
        ' point on.
        ResetLink(True)
        ' For example, with T as Integer or Decimal the flag is False, so neither a separator nor
        ' 'e' can be typed.
        Select Case Type.GetTypeCode(GetType(T))
            Case TypeCode.Single, TypeCode.Double
                SeparatorEnabled = True
            Case Else
                SeparatorEnabled = False
        End Select
    End Sub

    ''' <summary>
    ''' When enabling, the editor is linked into the day view and its default display text is set
    ''' before handlers are added. When disabling, handlers are removed first and the text box link
    ''' is dropped last.
    ''' </summary>
    Protected Overrides Sub ResetLink(ByVal enabled As Boolean)
        If enabled Then
            Me.TextBox = Editor.TextBox
            Me.TextBox.ShortcutsEnabled = Me.ShortcutsEnabled
            Editor.DefaultValue = Tool.Convert.ToDisplayString(DefaultValue)
            If DayView IsNot Nothing Then
                DayView.CreationFilter = Nothing
                DayView.AppointmentEditor = Editor
            End If
            ' AddHandlers exits early when handlers are already counted, so repeated enabling does
            ' not attach them twice.
            AddHandlers()
        Else
            RemoveHandlers()
            If DayView IsNot Nothing Then
                DayView.AppointmentEditor = Nothing
            End If
            TextBox = Nothing
        End If
    End Sub

    Protected Overrides Sub AppointmentFirstEdit()
    End Sub

    Protected Overrides Sub InitializeEditorValue()
        ' Typed text seeds the editor only when exactly one appointment is selected.
        If Me.CalendarInfo.SelectedAppointments.Count = 1 Then
            Editor.ReferenceText = TextFromKeyBoard
            Editor.InitializeingEditorValue()
        End If
    End Sub

    Public Overrides Sub LaunchEditor(sender As Object, e As KeyEventArgs)
        Dim keytypeResult = SelectionKeyType(e)

        ' Digits are added to the buffer. A minus sign replaces the buffer with "-" only when the
        ' minimum is negative. Enter clears the buffer but still opens the editor. Delete, Escape
        ' and any other key stop without opening the editor.
        Select Case keytypeResult.Index
            Case KeyType.Number
                TextFromKeyBoard &= Convert.ToChar(keytypeResult.Ascii)
            Case KeyType.SignNegative
                If IsNegativeAllowed() Then
                    TextFromKeyBoard = "-"
                Else
                    Return
                End If
            Case KeyType.Enter
                TextFromKeyBoard = String.Empty
            Case KeyType.Delete
                Me.TextBox.SelectedText = String.Empty
                Return
            Case KeyType.Escape
                Me.EventManager.EscapeEdit()
                TextFromKeyBoard = String.Empty
                Return
            Case Else
                TextFromKeyBoard = String.Empty
                Return
        End Select

        ' With no selection, a new appointment is created; if that fails, the error is logged and
        ' the typed text is discarded. With one selection, that appointment is edited. With two or
        ' more, nothing opens and the buffer is kept.
        Select Case DayView.CalendarInfo.SelectedAppointments.Count
            Case 0
                Try
                    CreateAppointmentAndEnterEditMode()
                Catch ex As Exception
                    Logger.Error("An error occurred while adding new event: ", ex)
                    TextFromKeyBoard = String.Empty
                End Try
            Case 1
                EditorEnterEditModeOn(CalendarInfo.SelectedAppointments(0))
        End Select
    End Sub

    Private Function IsNegativeAllowed() As Boolean
        ' The check is done on the text of Minimum: a minimum of -10 gives "-10" and allows
        ' negatives, while 0 does not.
        If Convert.ToString(Minimum).StartsWith("-") Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Overrides Sub EditingText(sender As Object, ByVal e As KeyEventArgs)
        Dim keyTypeResult = SelectionKeyType(e)

        'Verification du code de la touche
        'si retourne vrai alors annule l'action de la touche
        If TreatmantOfKeyDown(TextBox, e, keyTypeResult) Then
            CancelAction(e)
        End If

        'si on a appuye sur echap
        'alors effacer l'edition en cours
        If keyTypeResult.Index = KeyType.Escape Then
            DayView.PerformAction(CType(13, Infragistics.Win.UltraWinSchedule.UltraDayViewAction))
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the key must be cancelled. Separator, 'e', signs and paste jump to
    ''' case_Number and pass only if their position or content check succeeds. Back, Enter and
    ''' horizontal moves always pass, and any unlisted key kind is cancelled.
    ''' </summary>
    Private Function TreatmantOfKeyDown(text As TextBox, e As KeyEventArgs, results As EventAgent.KeyTypeResults) As Boolean
        Select Case results.Index
            Case KeyType.Back, KeyType.Enter, KeyType.MoveHorizontal
                Return False

            Case KeyType.DecimalSeparator
                If IsRightPositionForSeparator(text) Then
                    GoTo case_Number
                Else
                    Return True
                End If

            Case KeyType.Letter
                If IsRightPositionForExponent(e.KeyCode, text) Then
                    GoTo case_Number
                Else
                    Return True
                End If

            Case KeyType.SignNegative
                If IsRightPositionForSignNegative(text) Then
                    GoTo case_Number
                Else
                    Return True
                End If

            Case KeyType.SignPositive
                If IsRightPositionForSignPositive(text) Then
                    GoTo case_Number
                Else
                    Return True
                End If

            Case KeyType.Paste
                If IsClipboardNumeric() Then
                    GoTo case_Number
                Else
                    Return True
                End If

            Case KeyType.Delete
                ' A selection is removed by hand here and the key cancelled; otherwise the key is
                ' let through.
                If text.SelectionLength > 0 Then
                    text.SelectedText = String.Empty
                    Return True
                End If
                GoTo case_Number
            Case KeyType.Number
case_Number:    Return False
            Case Else
                Return True
        End Select
    End Function

    Public Overrides Sub KeyDownEvent(sender As Control, e As System.Windows.Forms.KeyEventArgs)
        ' Only text boxes are filtered; other senders are ignored.
        Dim tb = TryCast(sender, TextBox)
        If tb Is Nothing Then Return

        Dim keyTypeResult = SelectionKeyType(e)

        'Verification du code de la touche
        'si retourne vrai alors annule l'action de la touche
        If TreatmantOfKeyDown(tb, e, keyTypeResult) Then
            CancelAction(e)
        End If
    End Sub

    ''' <summary>
    ''' The check looks at the text outside the selection, because typing replaces the selection.
    ''' For example, "12" then '.' gives "12." and is allowed, while "1.5" with the caret at the end
    ''' is refused. Selecting ".5" in "1.5" allows it, because the old separator would be replaced.
    ''' </summary>
    Private Function IsRightPositionForSeparator(text As TextBox) As Boolean
        Dim before = GetTextBeforeSelection(text.Text, text.SelectionStart)
        Dim after = GetTextAfterSelection(text.Text, text.SelectionStart + text.SelectionLength)

        If Not SeparatorEnabled OrElse String.IsNullOrEmpty(before) Then
            Return False
        ElseIf before.ToLower().Contains("e") Then
            Return False
        Else
            Return (Not (before & after).Contains(Separator) AndAlso Not before.ToLower().Contains("e"))
        End If
    End Function

    ''' <summary>
    ''' Only the E key qualifies, and only if no 'e' remains outside the selection and T is a
    ''' floating type.
    ''' </summary>
    Private Function IsRightPositionForExponent(keyCode As Keys, text As TextBox) As Boolean
        If Not (keyCode = Keys.E) Then
            Return False
        End If

        Dim before = GetTextBeforeSelection(text.Text, text.SelectionStart)
        Dim after = GetTextAfterSelection(text.Text, text.SelectionStart + text.SelectionLength)
        Return (Not (before & after).ToLower().Contains("e") AndAlso ExponentialSupported)
    End Function

    ''' <summary>
    ''' A plus sign is allowed only right after 'e' and not before another sign. For example, "1e"
    ''' and '+' gives "1e+", but the caret in "1e|-5" refuses it.
    ''' </summary>
    Private Function IsRightPositionForSignPositive(text As TextBox) As Boolean
        Dim before = GetTextBeforeSelection(text.Text, text.SelectionStart)
        Dim after = GetTextAfterSelection(text.Text, text.SelectionStart + text.SelectionLength)

        If String.IsNullOrEmpty(before) Then
            Return False
        ElseIf Not ExponentialSupported OrElse Not before.ToLower().EndsWith("e") Then
            Return False
        Else
            Return (Not after.StartsWith("-") AndAlso Not after.StartsWith("+"))
        End If
    End Function

    ''' <summary>
    ''' A leading minus needs a negative minimum and no '-' already after the caret. For example,
    ''' with Minimum -100 and the caret at the start of "25", the result is "-25". Otherwise a minus
    ''' follows the same rule as the plus sign after 'e'.
    ''' </summary>
    Private Function IsRightPositionForSignNegative(text As TextBox) As Boolean
        Dim before = GetTextBeforeSelection(text.Text, text.SelectionStart)
        Dim after = GetTextAfterSelection(text.Text, text.SelectionStart + text.SelectionLength)

        If String.IsNullOrEmpty(before) Then
            If String.IsNullOrEmpty(after) Then
                Return IsNegativeAllowed()
            Else
                Return (Not after.StartsWith("-") AndAlso IsNegativeAllowed())
            End If
        ElseIf Not ExponentialSupported OrElse Not before.ToLower().EndsWith("e") Then
            Return False
        Else
            Return (Not after.StartsWith("-") AndAlso Not after.StartsWith("+"))
        End If
    End Function

    ''' <summary>
    ''' The length is the caret position; zero yields an empty string.
    ''' </summary>
    Private Function GetTextBeforeSelection(value As String, length As Long) As String
        If length > 0 Then
            Return value.Substring(0, CInt(length))
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' A start at or past the end of the text yields an empty string.
    ''' </summary>
    Private Function GetTextAfterSelection(value As String, startIndex As Long) As String
        If value.Length > startIndex Then
            Return value.Substring(CInt(startIndex))
        Else
            Return String.Empty
        End If
    End Function


    Public Overrides Sub ValidateValueProperty(value As UI.Items.DCAppointment)
        MyBase.ValidateValueProperty(value)
        ' The buffer is cleared so the next LaunchEditor starts from fresh keystrokes.
        TextFromKeyBoard = String.Empty
    End Sub

    Private Function IsClipboardNumeric() As Boolean
        ' The whole clipboard text is tested with the Visual Basic IsNumeric rules, independent of
        ' the caret position or the min/max range.
        Return IsNumeric(My.Computer.Clipboard.GetText)
    End Function

    Protected Overrides Function GetTextBox() As System.Windows.Forms.TextBox
        Return Editor.TextBox
    End Function

    Public Overrides Function GetValueType() As System.Type
        ' GetValueInRange uses this type to convert entered text before clamping it to Minimum and
        ' Maximum.
        Return GetType(T)
    End Function

#End Region

End Class
End Namespace
