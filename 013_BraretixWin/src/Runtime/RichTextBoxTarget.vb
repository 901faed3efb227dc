' Sends NLog events into a RichTextBox, coloring each appended row and any regex word matches.
' Initialization does one of three things: it binds to a RichTextBox found by name on a form that
' is already open, it leaves initialization incomplete in lazy mode when no such form is open, or
' it builds and shows its own form holding a docked RichTextBox. WriteEvent picks a row rule,
' renders the layout on the logging thread and queues SendTheMessageToRichTextBox onto the
' control's thread with BeginInvoke. That method appends the text, applies colors and fonts, trims
' old lines past MaxLines plus the tolerance, and can scroll to the end.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports Braretix.Shared.ExceptionManagement
Imports Braretix.Shared.Logging
Imports Braretix.Shared.Tools
Imports Braretix.Win.Tools
Imports NLog
Imports NLog.Config
Imports NLog.Targets

Namespace Runtime

    ''' <summary>
    ''' NLog's Target attribute registers this class under the type name DcRichTextBox, which
    ''' configuration uses to select it.
    ''' </summary>
    <Target("DcRichTextBox")>
    Public Class RichTextBoxTarget
        Inherits TargetWithLazyInitialization

        ''' <summary>
        ''' Fallback tolerance, set by the constructor and restored whenever
        ''' InitializeTargetWithDelay finds the configured tolerance negative or larger than
        ''' MaxLines.
        ''' </summary>
        Private Const DefaultMaxLinesTolerence As Integer = 1

        ''' <summary>
        ''' Built once by the shared constructor and exposed read-only, so every instance shares the
        ''' same six level rules.
        ''' </summary>
        Private Shared m_DefaultRowColoringRules As ReadOnlyCollection(Of RichTextBoxRowColoringRule)
        Private m_ControlName As String
        Private m_FormName As String
        Private m_UseDefaultRowColoringRules As Boolean
        Private m_RowColoringRules As IList(Of RichTextBoxRowColoringRule)
        Private m_WordColoringRules As IList(Of RichTextBoxWordColoringRule)
        Private m_ToolWindow As Boolean
        Private m_ShowMinimized As Boolean
        Private m_Width As Integer
        Private m_MaxLines As Integer
        Private m_AutoScroll As Boolean
        Private m_Height As Integer
        Private m_TargetForm As Form
        Private m_TargetRichTextBox As RichTextBox
        ''' <summary>
        ''' True only when InitializeTargetWithDelay built the form itself; False when it bound to a
        ''' form that was already open.
        ''' </summary>
        Private m_CreatedForm As Boolean

        ''' <summary>
        ''' Starts with empty rule lists for configuration to fill, a tolerance of 1 and ToolWindow
        ''' on; MaxLines, Width and Height stay 0, which turns off trimming and keeps the form's
        ''' default size.
        ''' </summary>
        Public Sub New()
            MaxLineTolerance = DefaultMaxLinesTolerence
            WordColoringRules = New List(Of RichTextBoxWordColoringRule)()
            RowColoringRules = New List(Of RichTextBoxRowColoringRule)()
            ToolWindow = True
        End Sub

        ''' <summary>
        ''' One rule per NLog level; "Empty" as a background keeps the control's own BackColor, and
        ''' each style is XORed onto the current font when the rule is applied.
        ''' </summary>
        Shared Sub New()
            Dim defaultColoringRules As New List(Of RichTextBoxRowColoringRule)()
            defaultColoringRules.AddRange(New RichTextBoxRowColoringRule() {New RichTextBoxRowColoringRule("level == LogLevel.Fatal", "White", "Red", FontStyle.Bold), _
                                                                            New RichTextBoxRowColoringRule("level == LogLevel.Error", "Red", "Empty", FontStyle.Bold Or FontStyle.Italic), _
                                                                            New RichTextBoxRowColoringRule("level == LogLevel.Warn", "Orange", "Empty", FontStyle.Underline), _
                                                                            New RichTextBoxRowColoringRule("level == LogLevel.Info", "Black", "Empty"), _
                                                                            New RichTextBoxRowColoringRule("level == LogLevel.Debug", "Gray", "Empty"), _
                                                                            New RichTextBoxRowColoringRule("level == LogLevel.Trace", "DarkGray", "Empty", FontStyle.Italic)})
            DefaultRowColoringRules = defaultColoringRules.AsReadOnly()
        End Sub

        Public Shared Property DefaultRowColoringRules As ReadOnlyCollection(Of RichTextBoxRowColoringRule)
            Get
                Return m_DefaultRowColoringRules
            End Get
            Private Set(value As ReadOnlyCollection(Of RichTextBoxRowColoringRule))
                m_DefaultRowColoringRules = value
            End Set
        End Property

        Public Property ControlName As String
            Get
                Return m_ControlName
            End Get
            Set(value As String)
                m_ControlName = value
            End Set
        End Property

        Public Property FormName As String
            Get
                Return m_FormName
            End Get
            Set(value As String)
                m_FormName = value
            End Set
        End Property

        <DefaultValue(False)>
        Public Property UseDefaultRowColoringRules As Boolean
            Get
                Return m_UseDefaultRowColoringRules
            End Get
            Set(value As Boolean)
                m_UseDefaultRowColoringRules = value
            End Set
        End Property

        ''' <summary>
        ''' Filled from row-coloring configuration elements; order matters because WriteEvent stops
        ''' at the first rule whose condition matches.
        ''' </summary>
        <ArrayParameter(GetType(RichTextBoxRowColoringRule), "row-coloring")>
        Public Property RowColoringRules As IList(Of RichTextBoxRowColoringRule)
            Get
                Return m_RowColoringRules
            End Get
            Private Set(value As IList(Of RichTextBoxRowColoringRule))
                m_RowColoringRules = value
            End Set
        End Property

        ''' <summary>
        ''' Every word rule is applied to the new row in list order, so a later rule overrides the
        ''' colors of an earlier overlapping match, and its style is XORed onto whatever style the
        ''' earlier rule left.
        ''' </summary>
        <ArrayParameter(GetType(RichTextBoxWordColoringRule), "word-coloring")>
        Public Property WordColoringRules As IList(Of RichTextBoxWordColoringRule)
            Get
                Return m_WordColoringRules
            End Get
            Private Set(value As IList(Of RichTextBoxWordColoringRule))
                m_WordColoringRules = value
            End Set
        End Property

        <DefaultValue(True)>
        Public Property ToolWindow As Boolean
            Get
                Return m_ToolWindow
            End Get
            Set(value As Boolean)
                m_ToolWindow = value
            End Set
        End Property

        Public Property ShowMinimized As Boolean
            Get
                Return m_ShowMinimized
            End Get
            Set(value As Boolean)
                m_ShowMinimized = value
            End Set
        End Property

        ''' <summary>
        ''' Used only when the target creates its own form; 0 or a negative value, here or in
        ''' Height, keeps the form's default size on that axis.
        ''' </summary>
        Public Property Width As Integer
            Get
                Return m_Width
            End Get
            Set(value As Integer)
                m_Width = value
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return m_Height
            End Get
            Set(value As Integer)
                m_Height = value
            End Set
        End Property

        Public Property AutoScroll As Boolean
            Get
                Return m_AutoScroll
            End Get
            Set(value As Boolean)
                m_AutoScroll = value
            End Set
        End Property

        ''' <summary>
        ''' 0 or less disables trimming, and InitializeTargetWithDelay then skips its tolerance
        ''' check as well.
        ''' </summary>
        Public Property MaxLines As Integer
            Get
                Return m_MaxLines
            End Get
            Set(value As Integer)
                m_MaxLines = value
            End Set
        End Property

        ''' <summary>
        ''' Lines allowed beyond MaxLines before a trim happens, so the box is not rewritten on
        ''' every append; with MaxLines 100 and tolerance 10, a trim happens only once the box holds
        ''' 110 lines.
        ''' </summary>
        Public Property MaxLineTolerance As Integer

        Friend Property TargetForm As Form
            Get
                Return Me.m_TargetForm
            End Get
            Set(value As Form)
                Me.m_TargetForm = value
            End Set
        End Property

        Friend Property CreatedForm As Boolean
            Get
                Return Me.m_CreatedForm
            End Get
            Set(value As Boolean)
                Me.m_CreatedForm = value
            End Set
        End Property

        Friend Property TargetRichTextBox As RichTextBox
            Get
                Return m_TargetRichTextBox
            End Get
            Set(value As RichTextBox)
                m_TargetRichTextBox = value
            End Set
        End Property

        Protected Overrides Sub InitializeTargetWithDelay()
            ' Without a form name, a unique one is generated from a GUID, so it cannot match any
            ' open form and the code falls through to the lazy or create branch.
            If Me.FormName Is Nothing Then
                Me.FormName = "NLogForm" + Guid.NewGuid().ToString("N")
            End If

            ' Looking up Application.OpenForms by name returns Nothing when no open form has that
            ' name.
            Dim openForm As Object = Application.OpenForms(Me.FormName)

            If openForm IsNot Nothing Then
                'We found the existing form.
                Me.TargetForm = DirectCast(openForm, Form)

                ' A control name is required only when binding to an existing form; a created form
                ' gets a new RichTextBox named with whatever ControlName holds, even Nothing.
                If String.IsNullOrEmpty(Me.ControlName) Then
                    Throw New NLogConfigurationException("Rich text box control name must be specified for " + Me.[GetType]().Name & ".")
                End If

                Me.CreatedForm = False
                ' The generic search skips a same-named control of another type and keeps
                ' searching its children, so only a RichTextBox can be bound.
                Me.TargetRichTextBox = FindControl(Of RichTextBox)(Me.ControlName, Me.TargetForm)

                If Me.TargetRichTextBox Is Nothing Then
                    Throw New NLogConfigurationException("Rich text box control '" + Me.ControlName & _
                                                           "' cannot be found on form '" + Me.FormName & "'.")
                End If


                Me.IsInitializationCompleted = True
            ElseIf (Me.LazyMode) Then
                ' TargetForm and TargetRichTextBox are left unset on this path.
                Me.IsInitializationCompleted = False
            Else
                ' show is passed True, so the new form is displayed at once, minimized if
                ' ShowMinimized is set.
                Me.TargetForm = CreateForm(Me.FormName, Me.Width, Me.Height, True, Me.ShowMinimized, Me.ToolWindow)
                Me.TargetRichTextBox = CreateRichTextBox(Me.ControlName, Me.TargetForm)
                Me.CreatedForm = True
                Me.IsInitializationCompleted = True
            End If

            If Me.IsInitializationCompleted AndAlso Me.MaxLines > 0 Then
                ' An out-of-range tolerance falls back to 1: with MaxLines 50, a tolerance of 80
                ' or of -3 becomes 1.
                If Me.MaxLineTolerance < 0 OrElse Me.MaxLineTolerance > Me.MaxLines Then
                    Me.MaxLineTolerance = DefaultMaxLinesTolerence
                End If
            End If
        End Sub

        Protected Overrides Sub WriteEvent(logEvent As LogEventInfo)
            Dim rule As RichTextBoxRowColoringRule = Nothing
            ' The first matching configured rule wins; the defaults are consulted only if
            ' UseDefaultRowColoringRules is on and nothing matched, and
            ' RichTextBoxRowColoringRule.Default covers everything else.
            For Each rowColoringRule In RowColoringRules

                If rowColoringRule.CheckCondition(logEvent) Then
                    rule = rowColoringRule
                    Exit For
                End If
            Next
            If UseDefaultRowColoringRules AndAlso rule Is Nothing Then
                For Each rowColoringRule In DefaultRowColoringRules
                    If rowColoringRule.CheckCondition(logEvent) Then
                        rule = rowColoringRule
                        Exit For
                    End If
                Next
            End If
            If rule Is Nothing Then
                rule = RichTextBoxRowColoringRule.Default
            End If

            ' Only this rendered string and the chosen rule reach the UI thread; the log event
            ' itself is not passed along.
            Dim logMessage As String = Layout.Render(logEvent)

            If Not TargetRichTextBox.IsDisposed Then
                ' BeginInvoke queues the update on the thread that owns the control and returns
                ' without waiting, so the text is appended after WriteEvent has already returned.
                TargetRichTextBox.BeginInvoke(New DelSendTheMessageToRichTextBox(AddressOf SendTheMessageToRichTextBox), logMessage, rule)
            End If
        End Sub

        Private Delegate Sub DelSendTheMessageToRichTextBox(logMessage As String, rule As RichTextBoxRowColoringRule)
        Private Delegate Sub FormCloseDelegate()
        ''' <summary>
        ''' "Empty" is the marker that keeps the control's current color; any other string is
        ''' resolved with Color.FromName.
        ''' </summary>
        Private Shared Function GetColorFromString(color__1 As String, defaultColor As Color) As Color
            If color__1 = "Empty" Then
                Return defaultColor
            End If
            Return Color.FromName(color__1)
        End Function

        ''' <summary>
        ''' Runs on the control's thread, queued there by WriteEvent through BeginInvoke.
        ''' </summary>
        Private Sub SendTheMessageToRichTextBox(logMessage As String, rule As RichTextBoxRowColoringRule)
            With TargetRichTextBox
                Dim startIndex As Int32 = .TextLength

                ' The colors and font are set at the end of the text before appending, so the
                ' appended row takes this rule's formatting.
                .SelectionStart = startIndex
                .SelectionBackColor = GetColorFromString(rule.BackgroundColor, .BackColor)
                .SelectionColor = GetColorFromString(rule.FontColor, .ForeColor)
                ' XOR toggles the rule's style bits against the current font, so a Bold rule
                ' applied to text that is already bold yields non-bold text.
                .SelectionFont = New Font(.SelectionFont, .SelectionFont.Style Xor rule.Style)

                .AppendText(logMessage & ControlChars.Lf)
                .SelectionLength = .TextLength - .SelectionStart

                Dim rgx As MatchCollection
                Dim match As Match
                For Each wordColoringRule As RichTextBoxWordColoringRule In WordColoringRules
                    ' Matching starts at startIndex, so only the just-appended row is searched and
                    ' earlier rows keep their colors; match.Index counts from the start of the
                    ' whole Text, so it serves directly as the selection start.
                    rgx = wordColoringRule.CompiledRegex.Matches(.Text, startIndex)
                    For Each match In rgx
                        .SelectionStart = match.Index
                        .SelectionLength = match.Length
                        .SelectionBackColor = GetColorFromString(wordColoringRule.BackgroundColor, .BackColor)
                        .SelectionColor = GetColorFromString(wordColoringRule.FontColor, .ForeColor)
                        .SelectionFont = New Font(.SelectionFont, .SelectionFont.Style Xor wordColoringRule.Style)
                    Next
                Next

                If MaxLines > 0 Then
                    ' A trim happens only once the count reaches MaxLines plus the tolerance: with
                    ' MaxLines 100, tolerance 10 and 110 lines, GetRange is called with start 110
                    ' - 100 = 10.
                    If .Lines.Length >= (MaxLines + MaxLineTolerance) AndAlso .Lines.Length > MaxLines Then
                        .Lines = ArrayTools.GetRange(Of String)(.Lines, .Lines.Length - MaxLines)
                    End If
                End If

                If AutoScroll Then
                    ' The caret moves to the very end with an empty selection before scrolling, so
                    ' the newest row is in view.
                    .[Select](.TextLength, 0)
                    .ScrollToCaret()
                End If
            End With
        End Sub

        ''' <summary>
        ''' retVal is declared as Object, so these property sets are late-bound; the box fills the
        ''' form and takes the given name.
        ''' </summary>
        Friend Shared Function CreateRichTextBox(name As String, parentForm As Form) As RichTextBox
            Dim retVal As Object = New RichTextBox()

            retVal.Dock = DockStyle.Fill
            retVal.Location = New Point(0, 0)
            retVal.Name = name
            retVal.Size = New Size(parentForm.Width, parentForm.Height)
            parentForm.Controls.Add(CType(retVal, Control))

            Return CType(retVal, RichTextBox)
        End Function

        ''' <summary>
        ''' Depth-first search that checks the control itself before its children and returns the
        ''' first control with the name, or Nothing.
        ''' </summary>
        Friend Shared Function FindControl(name As String, searchControl As Control) As Control
            If searchControl.Name = name Then
                Return searchControl
            End If
            For Each childControl As Control In searchControl.Controls
                Dim result As Control = FindControl(name, childControl)
                If result IsNot Nothing Then
                    Return result
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Same search, but a name match counts only if the control is a TControl; otherwise the
        ''' search goes on into its children.
        ''' </summary>
        Friend Shared Function FindControl(Of TControl As Control)(name As String, searchControl As Control) As TControl
            If searchControl.Name = name Then
                Dim searchedControl As TControl = TryCast(searchControl, TControl)
                If searchedControl IsNot Nothing Then
                    Return searchedControl
                End If
            End If
            For Each child As Control In searchControl.Controls
                Dim result As TControl = FindControl(Of TControl)(name, child)
                If result IsNot Nothing Then
                    Return result
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The caption is always "NLog", and a width or height of 0 or less keeps the Form default;
        ''' WindowState is set before Show, so the form opens minimized.
        ''' </summary>
        Friend Shared Function CreateForm(name As String, width As Integer, height As Integer, show As Boolean, showMinimized As Boolean, toolWindow As Boolean) As Form
            Dim form As Form = New Form()
            form.Name = name
            form.Text = "NLog"
            If width > 0 Then
                form.Width = width
            End If
            If height > 0 Then
                form.Height = height
            End If
            If show Then
                If showMinimized Then
                    form.WindowState = FormWindowState.Minimized
                    form.Show()
                Else
                    form.Show()
                End If
            End If
            Return form
        End Function
    End Class
End Namespace
