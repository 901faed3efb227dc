' An in-place editor for a property grid cell that holds an expression-function property.
' Assigning the owner enumerator loads the expression text, and the embedded script editor shows
' it on one line. The Fx button opens a full dialog for editing it. Text is kept in two forms: the
' multi-line text, which is what gets committed, and a single-line copy with CR, LF and tab
' removed. The m_PropertyLoading and m_DisplaySwitching flags mute the TextChanged handler while
' the control sets the editor text itself, so only user typing counts as a change. Enter or Tab
' commits the text, Escape restores the expression captured at load, and each commit refreshes the
' controls and the parent grid.
Imports Braretix.Shared.Properties
Imports VisualHint.SmartPropertyGrid
Imports ExpressionFx = Braretix.Shared.Expressions.Expression

Namespace PropertyGrid
Public Class EventControl : Implements IInPlaceControl

#Region "Enums"
    Public Enum ExpressionDisplayModes
        Expression
        Value
    End Enum
#End Region

    ''' <summary>
    ''' Replaced from the grid value each time OwnerPropertyEnumerator is set; CommitChanges returns
    ''' early while it is Nothing.
    ''' </summary>
    Public Property ExpressionFunction As IExpressionFunctionProperty
    Public Property Grid As VisualHint.SmartPropertyGrid.PropertyGrid
#Region "Member data"

    Private m_PropertyEnumerator As PropertyEnumerator
    ''' <summary>
    ''' Flattened copy of m_MultiLineText, which is what the editor shows.
    ''' </summary>
    Private m_SingleLineText As String
    Private m_MultiLineText As String
    ''' <summary>
    ''' True when the dialog's text lost characters when flattened; the editor is then read-only, so
    ''' the flat copy cannot be typed over the real line breaks.
    ''' </summary>
    Private m_IsMultiLine As Boolean

    Private m_DisplayMode As ExpressionDisplayModes
    Friend m_FirstClick As Boolean
    ''' <summary>
    ''' Set while a property loads, and also when the control appears with the mouse over the Fx
    ''' button; the next Fx click or editor mouse-up only clears it.
    ''' </summary>
    Friend m_PropertyLoading As Boolean
    Friend m_DisplaySwitching As Boolean
    Private m_ExpressionChanged As Boolean
    Friend m_ValueChanged As Boolean

    Private m_CommitFromExpression As Boolean = False
    ''' <summary>
    ''' Expression text captured at load; a non-final commit (Escape) restores it.
    ''' </summary>
    Friend m_PreviousExpression As String = Nothing

#End Region

#Region "De/Constructor"

    Public Sub New()
        ' This call is required by the Window Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ownerGrid As VisualHint.SmartPropertyGrid.PropertyGrid)
        ' This call is required by the Window Form Designer.
        InitializeComponent()
        Me.Grid = ownerGrid
        ' Stays hidden until the grid shows it for a cell.
        Visible = False
    End Sub

#End Region

#Region "Methods"

    Private Sub ButtonFx_Click(sender As Object, e As EventArgs) Handles ButtonFx.Click
        ' Swallows the click that arrives while the loading flag is set, such as the one that made
        ' the control appear under the mouse.
        If m_PropertyLoading Then
            m_PropertyLoading = False
            Return
        End If

        Dim initialExpression As String
        If (m_IsMultiLine) Then
            ' The dialog gets LF-only line breaks, e.g. "a\r\nb" becomes "a\nb".
            initialExpression = m_MultiLineText.Replace(Microsoft.VisualBasic.vbCr, String.Empty)
        Else
            initialExpression = m_SingleLineText
        End If
        m_ExpressionChanged = False
        ' Sets the current text on the property before the dialog opens, because the dialog edits
        ' the property it is given.
        Me.ExpressionFunction.Expression = New ExpressionFx(initialExpression)
        ' Create an instance of the dialog which will edit our expression
        Using expressionDialog As DialogExpression = New DialogExpression(Me.ExpressionFunction)

            ' Set the texts which we would like to see in the dialog
            expressionDialog.Text = String.Format("{0} Event Script", Me.ExpressionFunction.Name)

            ' Display the dialog and retrieve possible user's modifications
            Select Case expressionDialog.ShowDialog(Me.FindForm)
                Case System.Windows.Forms.DialogResult.OK
                    m_MultiLineText = expressionDialog.Expression
                    m_SingleLineText = ToSingleLine(expressionDialog.Expression)
                    ' For example "a\n\tb" (4 chars) flattens to "ab" (2 chars), so it counts as
                    ' multi-line.
                    m_IsMultiLine = m_MultiLineText.Length > m_SingleLineText.Length
                    JavaScriptEditor1.ReadOnly = m_IsMultiLine
                    ' Stops TextChanged from overwriting m_MultiLineText with the flattened text.
                    m_DisplaySwitching = True
                    JavaScriptEditor1.Text = m_SingleLineText
                    m_DisplaySwitching = False

                    m_ExpressionChanged = True
                    m_PropertyLoading = False
                    ' The commit writes m_MultiLineText, not the flat copy shown in the editor.
                    CommitChanges(True)

                Case System.Windows.Forms.DialogResult.Cancel
                    ' Puts back the expression that was set before the dialog; empty text means no
                    ' expression.
                    If (initialExpression.Length > 0) Then
                        Me.ExpressionFunction.Expression = New ExpressionFx(initialExpression)
                    Else
                        Me.ExpressionFunction.Expression = Nothing
                    End If
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Despite its name, this handles MouseUp.
    ''' </summary>
    Private Sub JavaScriptEditor1_Click(sender As Object, e As MouseEventArgs) Handles JavaScriptEditor1.MouseUp
        If m_PropertyLoading Then
            JavaScriptEditor1.Editor.ActiveView.SelectedText = JavaScriptEditor1.Text
        End If
        m_PropertyLoading = False
    End Sub

    Private Sub JavaScriptEditor1_TextChanged(sender As Object, e As EventArgs) Handles JavaScriptEditor1.TextChanged
        If (m_PropertyLoading Or m_DisplaySwitching) Then Return

        ' Typed text replaces both forms with the same string, so any line breaks typed here
        ' survive in both.
        m_MultiLineText = JavaScriptEditor1.Text
        m_SingleLineText = m_MultiLineText
        m_ExpressionChanged = True
    End Sub

    Friend Sub UpdateControls()
        If Not IsNothing(Me.ExpressionFunction) Then
            If Me.ExpressionFunction.IsExpressionInError Then
                Me.PictureBoxError.Visible = True
                ToolTip1.SetToolTip(PictureBoxError, Me.ExpressionFunction.ExpressionException.Message)
            Else
                Me.PictureBoxError.Visible = False
            End If

            Me.PictureMode.BackgroundImage = My.Resources.HasExpression
            Me.PictureMode.Visible = True
            m_DisplaySwitching = True
            ' Shows the flat text only when the property has expression text; otherwise the editor
            ' is blanked.
            If Not IsNothing(Me.ExpressionFunction.Expression?.Text) Then
                JavaScriptEditor1.Text = m_SingleLineText
            Else
                JavaScriptEditor1.Text = String.Empty
            End If
            m_DisplaySwitching = False
        End If
    End Sub

    Private Function ToSingleLine(expression As String) As String
        ' Splitting on the three characters and joining with nothing removes every CR, LF and tab
        ' but keeps spaces, e.g. "x=1;\r\n\ty=2" becomes "x=1;y=2".
        Return String.Join(String.Empty, expression.Split(ControlChars.Cr, ControlChars.Lf, ControlChars.Tab))
    End Function

#End Region

#Region "IInPlaceControl Interface"

    Public Property OwnerPropertyEnumerator As PropertyEnumerator Implements IInPlaceControl.OwnerPropertyEnumerator
        Get
            Return (m_PropertyEnumerator)
        End Get
        Set
            ' Keeps the flag set for the whole load so that UpdateControls setting the text is not
            ' counted as an edit; Finally clears it even if the cast below throws.
            m_PropertyLoading = True
            Try
                m_PropertyEnumerator = Value
                Me.ExpressionFunction = CType(Value.Property.Value.GetValue, IExpressionFunctionProperty)
                If IsNothing(Me.ExpressionFunction.Expression) Then
                    m_PreviousExpression = Nothing
                    m_MultiLineText = String.Empty
                    m_SingleLineText = String.Empty
                Else
                    m_PreviousExpression = Me.ExpressionFunction.Expression.Text
                    m_MultiLineText = Me.ExpressionFunction.Expression.Text
                    m_SingleLineText = ToSingleLine(m_MultiLineText)
                End If
                UpdateControls()
            Finally
                m_PropertyLoading = False
            End Try
        End Set
    End Property

    Public Property RealtimeChange As Boolean Implements IInPlaceControl.RealTimeChange

    Public ReadOnly Property TextBox As TextBox Implements IInPlaceControl.TextBox
        Get
            Return Nothing
        End Get
    End Property

    Public Sub OnF4() Implements IInPlaceControl.OnF4

    End Sub

    Public Sub RepositionChildren() Implements IInPlaceControl.RepositionChildren

    End Sub

    Public Overridable Function CommitChanges(final As Boolean) As PropertyValue.ValueValidationResult Implements IInPlaceControl.CommitChanges
        ' The static local persists between calls, so a commit started while another is running
        ' returns at once.
        Static m_CommitDepth As Boolean

        If Me.ExpressionFunction Is Nothing Then Return CType(64, PropertyValue.ValueValidationResult)
        If m_CommitDepth Then Return CType(64, PropertyValue.ValueValidationResult)

        m_CommitDepth = True

        Try
            If final Then

                ' When this flag is set, one final commit is skipped and the flag is reset.
                If m_CommitFromExpression Then
                    m_CommitDepth = False
                    m_CommitFromExpression = False
                    Return CType(1, PropertyValue.ValueValidationResult)
                End If

                ' Trims CR, tab and LF only at the ends; text that is empty or whitespace-only
                ' removes the expression.
                Dim expression As String = m_MultiLineText.Trim(vbCr, vbTab, vbLf)
                If String.IsNullOrWhiteSpace(expression) Then
                    Me.ExpressionFunction.Expression = Nothing
                Else
                    Me.ExpressionFunction.Expression = New ExpressionFx(expression)
                End If
                Return CType(1, PropertyValue.ValueValidationResult)
            Else
                ' Reverts to the text captured when the property was loaded.
                Me.ExpressionFunction.Expression = New ExpressionFx(m_PreviousExpression)
                Return CType(2, PropertyValue.ValueValidationResult)
            End If
        Catch ex As Exception
            ' Any failure while building the expression makes the control visible and returns a
            ' separate result code.
            Me.Visible = True
            Return CType(124, PropertyValue.ValueValidationResult)
        Finally
            ' Finally runs after every Return above, including the skipped-commit path, so the
            ' guard is always released and the display and grid are refreshed.
            m_CommitDepth = False
            UpdateControls()
            m_PropertyEnumerator.Property.ParentGrid.Refresh()
        End Try
    End Function

    Public Overridable Function GetDropDownContainer() As Control Implements IInPlaceControl.GetDropDownContainer
        Return Nothing
    End Function

    Public Function GoToNextPropertyOnTab(forward As Boolean) As Boolean Implements IInPlaceControl.GoToNextPropertyOnTab
        Return True
    End Function

    Public Function OnParentKeyDown(e As System.Windows.Forms.KeyEventArgs) As Boolean Implements IInPlaceControl.OnParentKeyDown
        Return False
    End Function

    Public Function ScrollValueOnDoubleClick(forward As Boolean, source As ScrollValueOnDoubleClickSource) As Boolean Implements IInPlaceControl.ScrollValueOnDoubleClick
        Return False
    End Function

#End Region

    Private Sub JavaScriptEditor1_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles JavaScriptEditor1.PreviewKeyDown
        Select Case e.KeyValue
            ' Enter and Tab also commit again on KeyUp; the second commit writes the text again.
            Case Keys.Return, Keys.Tab
                CommitChanges(True)
            Case Keys.Escape
                CommitChanges(False)
        End Select
    End Sub

    Private Sub BaseExpressionControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If (Me.Visible) Then
            ' Remembers whether the control appeared under the mouse on the Fx button, so that
            ' click is not acted on.
            m_PropertyLoading = GetChildAtPoint(PointToClient(MousePosition)) Is ButtonFx
        End If
    End Sub

    Private Sub JavaScriptEditor1_KeyUp(sender As Object, e As KeyEventArgs) Handles JavaScriptEditor1.KeyUp
        Dim keysPressed As Keys = e.KeyCode
        Select Case keysPressed
            Case Keys.Tab
                CommitChanges(True)
                ' A multi-line editor stays open on Tab; Enter always hides the control.
                If JavaScriptEditor1.MultiLine Then
                    Exit Sub
                Else
                    Visible = False
                End If
            Case Keys.Enter
                CommitChanges(True)
                Visible = False
        End Select
    End Sub

    Private Sub JavaScriptEditor1_RequestEditor(sender As Object, e As EventArgs) Handles JavaScriptEditor1.RequestEditor
        ' Requesting the editor takes the same path as clicking Fx, including its loading-flag
        ' check.
        ButtonFx.PerformClick()
    End Sub
End Class
End Namespace
