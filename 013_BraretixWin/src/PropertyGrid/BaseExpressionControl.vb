' An in-place editor for a property grid cell that holds either a script expression or a plain
' value. In Expression mode it shows a JavaScript editor and an fx button. In Value mode it shows
' a separate editor control, which it reads and writes by reflection through the property named in
' ValueMember. Assigning OwnerPropertyEnumerator loads the property, picks the mode and clears the
' change flags; typing sets those flags; CommitChanges writes the expression or the value back and
' refreshes the grid. The m_DisableUpdate flag keeps text set by code from counting as an edit,
' and m_FirstClick makes the buttons ignore the first click after a property is loaded.
Imports System.ComponentModel
Imports System.Reflection
Imports Braretix.Shared.Expressions
Imports Braretix.Shared.Properties
Imports Braretix.Win.JavaScript.Editor
Imports Braretix.Win.PropertyGrid.CustomEditors
Imports VisualHint.SmartPropertyGrid


Namespace PropertyGrid
Public Class BaseExpressionControl
    Implements IInPlaceControl

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' The editor control is assigned before ValueMember, so the ValueMember setter is the one that
    ''' resolves the Text property of TextValue.
    ''' </summary>
    Public Sub New(grid As VisualHint.SmartPropertyGrid.PropertyGrid)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Grid = grid
        Me.Visible = False
        EditorControl = TextValue
        ValueMember = "Text"
    End Sub

#Region "Events"
    Public Enum ExpressionDisplayModes
        Expression
        Value
    End Enum

#Region "Expression Button"

    ''' <summary>
    ''' If the current mode has uncommitted edits, they are committed before switching so the switch
    ''' does not drop them. The click that arrives while m_FirstClick is still set only clears the
    ''' flag, so the click that opened the cell does not flip the mode.
    ''' </summary>
    Private Sub PictureMode_Click(sender As Object, e As EventArgs) Handles PictureMode.Click

        If m_FirstClick Then
            m_FirstClick = False
            Return
        End If

        If DisplayMode = ExpressionDisplayModes.Expression And m_ExpressionChanged Then
            CommitChanges(True)
            m_ExpressionChanged = False
            m_ValueChanged = False

            DisplayMode = ExpressionDisplayModes.Value
        ElseIf DisplayMode = ExpressionDisplayModes.Value And m_ValueChanged Then
            CommitChanges(True)
            m_ExpressionChanged = False
            m_ValueChanged = False

            DisplayMode = ExpressionDisplayModes.Expression
        ElseIf DisplayMode = ExpressionDisplayModes.Expression Then
            DisplayMode = ExpressionDisplayModes.Value
        ElseIf DisplayMode = ExpressionDisplayModes.Value Then
            DisplayMode = ExpressionDisplayModes.Expression
        End If
    End Sub

    ''' <summary>
    ''' The property's value and the current expression text are saved first, because the expression
    ''' is written to the property before the dialog opens and Cancel has to put things back.
    ''' </summary>
    Private Sub ButtonFx_Click(sender As Object, e As EventArgs) Handles ButtonFx.Click
        If m_FirstClick Then
            m_FirstClick = False
            Return
        End If

        m_DisableUpdate = False

        Dim value = ExpressionProperty.Value
        Dim expression As String

        If m_IsMultiLine Then
            ' The multi-line text keeps its LF characters here and only CR is removed.
            expression = m_MultiLineText.Replace(vbCr, String.Empty)
        Else
            expression = m_SingleLineText
        End If

        m_ExpressionChanged = False

        ' The dialog is built from ExpressionProperty, so the text being edited is pushed into the
        ' property before the dialog is constructed.
        ExpressionProperty.Expression = New Expression(expression)

        Using dialog As New DialogExpression(ExpressionProperty)
            dialog.Text = String.Format("{0} Property Script", ExpressionProperty.Name)

            Select Case dialog.ShowDialog()
                Case DialogResult.OK
                    m_MultiLineText = dialog.Expression
                    m_SingleLineText = ToSingleLine(dialog.Expression)
                    ' ToSingleLine drops CR, LF and tab characters, so any such character makes
                    ' the multi-line text longer. For example, "a" CR LF "b" has length 4 against
                    ' 2 for "ab", so the text counts as multi-line and the inline editor becomes
                    ' read-only. A single tab has the same effect.
                    m_IsMultiLine = m_MultiLineText.Length > m_SingleLineText.Length
                    JavaScriptEditor1.ReadOnly = m_IsMultiLine

                    m_DisableUpdate = True
                    JavaScriptEditor1.Text = m_SingleLineText
                    m_DisableUpdate = False

                    ' The text is flagged as changed so that CommitChanges writes m_MultiLineText;
                    ' that write happens only while DisplayMode is Expression.
                    m_ExpressionChanged = True
                    CommitChanges(True)

                Case DialogResult.Cancel
                    ' On Cancel the saved expression is put back if there was one; otherwise the
                    ' saved value is.
                    If expression.Length > 0 Then
                        ExpressionProperty.Expression = New Expression(expression)
                    Else
                        ExpressionProperty.Value = value
                    End If
            End Select
        End Using
    End Sub

#End Region

#Region "JavaScriptEditor1 Click"

    ''' <summary>
    ''' While m_DisableUpdate is still set, the click writes the editor's full text into the active
    ''' view's selection. Either way the flag is then cleared, so later typing is tracked.
    ''' </summary>
    Private Sub JavaScriptEditor1_Click(sender As Object, e As MouseEventArgs) Handles JavaScriptEditor1.Click
        m_FirstClick = False

        If m_DisableUpdate Then
            JavaScriptEditor1.Editor.ActiveView.SelectedText = JavaScriptEditor1.Text
        End If

        m_DisableUpdate = False
    End Sub

    Private Sub m_EditorControl_Click(sender As Object, e As EventArgs) Handles m_EditorControl.Click
        m_FirstClick = False
        m_DisableUpdate = False
    End Sub

#End Region

    ''' <summary>
    ''' The parameterless constructor never assigns EditorControl, and UpdateControls needs it, so
    ''' resizing before then is skipped.
    ''' </summary>
    Private Sub BaseExpressionControl_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        If EditorControl IsNot Nothing Then UpdateControls()
    End Sub

    ''' <summary>
    ''' The inline editor holds a single line, so typed text replaces both copies and the expression
    ''' stops counting as multi-line. Text set by code is skipped so that loading a property does
    ''' not mark it as changed.
    ''' </summary>
    Private Sub JavaScriptEditor1_TextChanged(sender As Object, e As EventArgs) Handles JavaScriptEditor1.TextChanged
        If m_DisableUpdate Then Return

        m_SingleLineText = JavaScriptEditor1.Text
        m_MultiLineText = m_SingleLineText
        m_IsMultiLine = False
        m_ExpressionChanged = True
    End Sub

#End Region

#Region "PropertySectionId"

    Private m_PropertyEnumerator As PropertyEnumerator
    ''' <summary>
    ''' m_SingleLineText is what the inline editor shows, and m_MultiLineText is what gets
    ''' committed; they differ only when line breaks or tabs were removed for display.
    ''' </summary>
    Private m_SingleLineText As String
    Private m_MultiLineText As String
    Private m_IsMultiLine As Boolean
    Friend m_FirstClick As Boolean
    Friend m_DisableUpdate As Boolean
    Private m_ExpressionChanged As Boolean

    ''' <summary>
    ''' The field is stored first because every later step reads the new property. DisplayMode is
    ''' assigned near the end, and the change flags are cleared last so that the load itself never
    ''' counts as an edit.
    ''' </summary>
    Public Property OwnerPropertyEnumerator As PropertyEnumerator Implements IInPlaceControl.OwnerPropertyEnumerator
        Get
            Return m_PropertyEnumerator
        End Get

        Set(ByVal value As PropertyEnumerator)
            m_DisableUpdate = True
            m_FirstClick = True

            m_PropertyEnumerator = value
            ' DirectCast throws if the grid property's value is not an IExpressionFormulaProperty.
            ExpressionProperty = DirectCast(value.Property.Value.GetValue, IExpressionFormulaProperty)

            ' This requires m_ValueMemberProp to be resolved already, which means EditorControl
            ' and ValueMember must both be set before any property is attached.
            m_ValueMemberProp.SetValue(m_EditorControl, GetValueForEditor)

            Dim newDisplayMode As ExpressionDisplayModes

            ' Expression text takes priority. A value without an expression opens in Value mode,
            ' and having neither opens an empty Expression editor.
            If ExpressionProperty.Expression IsNot Nothing AndAlso ExpressionProperty.Expression.Text IsNot Nothing Then
                newDisplayMode = ExpressionDisplayModes.Expression

                m_MultiLineText = ExpressionProperty.Expression.Text
                m_SingleLineText = ToSingleLine(ExpressionProperty.Expression.Text)
            ElseIf ExpressionProperty.Value IsNot Nothing Then
                newDisplayMode = ExpressionDisplayModes.Value

                m_MultiLineText = String.Empty
                m_SingleLineText = String.Empty
            Else
                newDisplayMode = ExpressionDisplayModes.Expression

                m_MultiLineText = String.Empty
                m_SingleLineText = String.Empty
            End If


            m_IsMultiLine = m_MultiLineText.Length > m_SingleLineText.Length
            JavaScriptEditor1.ReadOnly = m_IsMultiLine

            m_DisableUpdate = True
            JavaScriptEditor1.Text = m_SingleLineText
            m_DisableUpdate = False

            ValueInvalid = False

            ' This runs before newDisplayMode is applied, so it records the mode left over from
            ' the previously loaded property.
            m_PreviousDisplayMode = DisplayMode
            If ExpressionProperty.Expression Is Nothing Then
                m_PreviousExpression = String.Empty
            Else
                m_PreviousExpression = m_MultiLineText
            End If

            m_PreviousValue = ExpressionProperty.Value

            ' The variable list is rebuilt for each property so that completion in the editor
            ' offers only that property's handler parameters.
            JavaScriptEditor1.ExternalVariables.Clear()
            For Each variable In ExpressionProperty.ExpressionHandler.Parameters
                JavaScriptEditor1.ExternalVariables.Add(variable)
            Next

            DisplayMode = newDisplayMode

            m_ValueChanged = False
            m_ExpressionChanged = False
        End Set
    End Property

#End Region

#Region "IInPlaceControl Interface"

    Public Property RealtimeChange As Boolean Implements IInPlaceControl.RealtimeChange

    Public ReadOnly Property TextBox As TextBox Implements IInPlaceControl.TextBox
        Get
            Return Nothing
        End Get
    End Property

    Public Sub OnF4() Implements IInPlaceControl.OnF4

    End Sub

    Public Sub RepositionChildren() Implements IInPlaceControl.RepositionChildren

    End Sub

    Friend m_ValueChanged As Boolean
    ''' <summary>
    ''' Committing sets properties and refreshes the grid; a call that arrives while this is set
    ''' returns 64 and changes nothing.
    ''' </summary>
    Dim IsCommitting As Boolean

    ''' <summary>
    ''' With final False, nothing is written and the result is 8. With final True, the expression or
    ''' the value is written according to the mode and its change flag, and the result is 1. An
    ''' exception shows the control and yields 124. A missing property yields 64.
    ''' </summary>
    Public Overridable Function CommitChanges(final As Boolean) As PropertyValue.ValueValidationResult _
        Implements IInPlaceControl.CommitChanges
        Dim result As PropertyValue.ValueValidationResult

        If ExpressionProperty Is Nothing Then
            result = CType(64, PropertyValue.ValueValidationResult)

        ElseIf IsCommitting Then
            result = CType(64, PropertyValue.ValueValidationResult)

        Else
            IsCommitting = True
            Try
                If final Then
                    If DisplayMode = ExpressionDisplayModes.Expression And m_ExpressionChanged Then
                        ' Empty text removes the expression entirely. Otherwise only leading and
                        ' trailing CR, LF and tab characters are trimmed, so CR LF "x+1" tab is
                        ' stored as "x+1".
                        If m_MultiLineText.Length > 0 Then
                            ExpressionProperty.Expression =
                                New Expression(m_MultiLineText.Trim(vbCr, vbLf, vbTab))
                        Else
                            ExpressionProperty.Expression = Nothing
                        End If

                        m_DisableUpdate = True
                        ' The value editor is reloaded from the property's current value so that
                        ' switching to Value mode shows it.
                        m_ValueMemberProp.SetValue(m_EditorControl, GetValueForEditor)
                        m_DisableUpdate = False
                    ElseIf DisplayMode = ExpressionDisplayModes.Value And m_ValueChanged Then
                        ' Committing a value empties the expression text held by this control and
                        ' shown in the inline editor.
                        ExpressionProperty.Value = GetValueFromValueEditor()

                        m_MultiLineText = String.Empty
                        m_SingleLineText = String.Empty
                        m_IsMultiLine = False

                        m_DisableUpdate = True
                        JavaScriptEditor1.Text = m_SingleLineText
                        m_DisableUpdate = False
                    End If


                    ' The change flags are not cleared here; PictureMode_Click clears them after
                    ' its own commits.
                    result = CType(1, PropertyValue.ValueValidationResult)
                Else
                    result = CType(8, PropertyValue.ValueValidationResult)
                End If


            Catch ex As Exception
                Me.Visible = True
                result = CType(124, PropertyValue.ValueValidationResult)
            Finally
                ' These steps run even after an exception, so the guard is always released and the
                ' grid is redrawn; m_PropertyEnumerator must already be set.
                IsCommitting = False
                UpdateControls()
                m_PropertyEnumerator.Property.ParentGrid.Refresh()
            End Try
        End If
        Return result

    End Function

    ''' <summary>
    ''' The value member is read by reflection and converted to the type of the property's current
    ''' value; for example, a Text of "42" becomes the integer 42 when the current value is an
    ''' Integer.
    ''' </summary>
    Public Overridable Function GetValueFromValueEditor() As Object

        Dim value = m_ValueMemberProp.GetValue(m_EditorControl)

        If value Is Nothing Then Return Nothing

        Return Convert.ChangeType(value, ExpressionProperty.Value.GetType)
    End Function

    ''' <summary>
    ''' A string value is wrapped in double quotes (abc becomes "abc"), any other value uses its
    ''' string form, and Nothing gives an empty string.
    ''' </summary>
    Public Overridable Function GetExpressionFromValueEditor() As String

        If ExpressionProperty.Value IsNot Nothing AndAlso ExpressionProperty.Value.GetType = GetType(String) Then
            If ExpressionProperty.Value Is Nothing Then Return """"""
            Return $"""{ExpressionProperty.Value}"""
        Else
            If ExpressionProperty.Value Is Nothing Then Return String.Empty
            Return $"{ExpressionProperty.Value}"
        End If
    End Function

    Public Overridable Function GetDropDownContainer() As Control Implements IInPlaceControl.GetDropDownContainer
        Return Nothing
    End Function

    Public Function GoToNextPropertyOnTab(forward As Boolean) As Boolean Implements IInPlaceControl.GoToNextPropertyOnTab
        Return True
    End Function

    Public Function OnParentKeyDown(e As KeyEventArgs) As Boolean Implements IInPlaceControl.OnParentKeyDown
        Return False
    End Function

    Public Function ScrollValueOnDoubleClick(forward As Boolean,
                                             source As ScrollValueOnDoubleClickSource) _
        As Boolean Implements IInPlaceControl.ScrollValueOnDoubleClick
        Return False
    End Function

#End Region

#Region "Event Pass Through"

    ''' <summary>
    ''' This handles both editors. Enter commits, Tab commits unless the JavaScript completion list
    ''' is open so that Tab can accept a completion, and Escape calls CommitChanges(False), which
    ''' writes nothing.
    ''' </summary>
    Private Sub JavaScriptEditor1_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) _
        Handles JavaScriptEditor1.PreviewKeyDown,
                TextValue.PreviewKeyDown

        Select Case e.KeyValue
            Case Keys.Enter
                CommitChanges(True)

            Case Keys.Tab
                If sender IsNot JavaScriptEditor1 OrElse Not JavaScriptEditor1.CompletionSession.IsOpen Then
                    CommitChanges(True)
                End If

            Case Keys.Escape
                CommitChanges(False)
        End Select

    End Sub

#End Region

#Region "Public Members"

#Region "DisplayMode"

    Private m_DisplayMode As ExpressionDisplayModes

    ''' <summary>
    ''' Every assignment reruns UpdateControls, so the visible editor always follows the mode.
    ''' </summary>
    Public Overridable Property DisplayMode As ExpressionDisplayModes
        Get
            Return m_DisplayMode
        End Get

        Set(ByVal value As ExpressionDisplayModes)
            m_DisplayMode = value
            UpdateControls()
        End Set
    End Property

#End Region

#Region "EditorControl"

    ''' <summary>
    ''' Declared WithEvents so that the Click and KeyUp handlers follow whichever control is
    ''' assigned.
    ''' </summary>
    Private WithEvents m_EditorControl As Control

    ''' <summary>
    ''' The property's value is converted to the value member's type; for example, the integer 42
    ''' becomes "42" for the Text property of TextValue.
    ''' </summary>
    Public Overridable Function GetValueForEditor() As Object
        If ExpressionProperty.Value Is Nothing Then Return Nothing

        Return Convert.ChangeType(ExpressionProperty.Value, m_ValueMemberProp.PropertyType)
    End Function

    ''' <summary>
    ''' The value member is looked up by exact name among public instance properties; FirstOrDefault
    ''' leaves Nothing when there is no match. The ValueMember setter does the same lookup, so the
    ''' two can be set in either order.
    ''' </summary>
    Public Property EditorControl As Control
        Get
            Return m_EditorControl
        End Get

        Set(ByVal value As Control)
            m_EditorControl = value
            If m_ValueMemberName <> String.Empty Then
                m_ValueMemberProp =
                    (From p As PropertyInfo In m_EditorControl.GetType.GetProperties(BindingFlags.Instance _
                                                                                            Or BindingFlags.Public)
                     Where p.Name = m_ValueMemberName).FirstOrDefault()
            End If
        End Set
    End Property

    ''' <summary>
    ''' In the value editor, Enter commits and Escape discards. Both hide the control and mark the
    ''' key as handled.
    ''' </summary>
    Protected Friend Overridable Sub m_EditorControl_KeyUp(sender As Object, e As KeyEventArgs) _
        Handles m_EditorControl.KeyUp
        Select Case e.KeyCode
            Case Keys.Enter
                CommitChanges(True)
                Me.Visible = False
                e.Handled = True
            Case Keys.Escape
                CommitChanges(False)
                Me.Visible = False
                e.Handled = True
        End Select
    End Sub

#End Region

#Region "ValueMember"

    Dim m_ValueMemberName As String
    Private m_ValueMemberProp As PropertyInfo

    Public Property ValueMember As String
        Set(ByVal value As String)
            m_ValueMemberName = value
            If IsNothing(m_EditorControl) = False Then
                m_ValueMemberProp =
                    (From p As PropertyInfo In m_EditorControl.GetType.GetProperties(BindingFlags.Instance _
                                                                                            Or BindingFlags.Public)
                     Where p.Name = m_ValueMemberName).FirstOrDefault()
            End If
        End Set

        Get
            Return m_ValueMemberName
        End Get
    End Property

#End Region

#Region "Grid"

    Public Property Grid As VisualHint.SmartPropertyGrid.PropertyGrid

#End Region

#End Region

    Public Property ExpressionProperty As IExpressionFormulaProperty

    ''' <summary>
    ''' Splitting and joining with an empty separator removes every CR, LF and tab without inserting
    ''' spaces, so "a" LF "b" becomes "ab".
    ''' </summary>
    Private Function ToSingleLine(expression As String) As String
        'do not parse the string
        Dim eol As Char() = {vbCr, vbLf, vbTab}
        Dim lines = expression.Split(eol)

        Return String.Join(String.Empty, lines)
    End Function

    ''' <summary>
    ''' These are snapshots of the property as loaded, taken in the OwnerPropertyEnumerator setter.
    ''' </summary>
    Friend m_PreviousExpression As String = Nothing
    Friend m_PreviousValue As Object = Nothing
    Friend m_PreviousDisplayMode As ExpressionDisplayModes

    Private _ValueInvalid As Boolean

    Public Overridable Property ValueInvalid As Boolean
        Get
            Return _ValueInvalid
        End Get
        Set(value As Boolean)
            _ValueInvalid = value

        End Set
    End Property

    ''' <summary>
    ''' This returns early until a property is loaded. The error icon and its tooltip appear only
    ''' when an expression exists and is flagged in error. The two editors are then swapped, with
    ''' the visible one docked to fill the control.
    ''' </summary>
    Friend Sub UpdateControls()
        If IsNothing(ExpressionProperty) Then Return

        If ExpressionProperty.Expression IsNot Nothing Then
            PictureBoxError.Visible = ExpressionProperty.IsExpressionInError
            If ExpressionProperty.IsExpressionInError Then _
                ToolTip1.SetToolTip(PictureBoxError, ExpressionProperty.ExpressionException.Message)
        Else
            PictureBoxError.Visible = False
        End If

        If DisplayMode = ExpressionDisplayModes.Expression Then
            PictureMode.BackgroundImage = My.Resources.HasExpression
            m_EditorControl.Visible = False
            ButtonFx.Visible = True
            JavaScriptEditor1.Visible = True
            JavaScriptEditor1.BringToFront()
            JavaScriptEditor1.Dock = DockStyle.Fill
        Else
            PictureMode.BackgroundImage = My.Resources.HasValue
            JavaScriptEditor1.Visible = False
            ButtonFx.Visible = False
            EditorControl.Visible = True
            EditorControl.BringToFront()
            EditorControl.Dock = DockStyle.Fill
        End If
    End Sub

    ''' <summary>
    ''' Enter commits and hides the control; Tab does the same only when no completion list is open.
    ''' </summary>
    Private Sub JavaScriptEditor1_KeyUp(sender As Object, e As KeyEventArgs) Handles JavaScriptEditor1.KeyUp

        Select Case e.KeyCode
            Case Keys.Enter
                CommitChanges(True)
                Me.Visible = False
            Case Keys.Tab
                If Not JavaScriptEditor1.CompletionSession.IsOpen Then
                    CommitChanges(True)
                    Me.Visible = False
                End If
        End Select
    End Sub

#Region "Toogle between editors"

    ''' <summary>
    ''' PerformClick goes through ButtonFx_Click, so the dialog opens only once m_FirstClick has
    ''' been cleared.
    ''' </summary>
    Private Sub JavaScriptEditor1_RequestEditor(sender As Object, e As EventArgs) _
        Handles JavaScriptEditor1.RequestEditor
        ButtonFx.PerformClick()
    End Sub

    ''' <summary>
    ''' Entering either editor clears m_FirstClick, so the next button click takes effect.
    ''' </summary>
    Private Sub JavaScriptEditor1_EditorClicked(sender As Object, e As EventArgs) Handles JavaScriptEditor1.EditorEntered
        m_FirstClick = False
    End Sub

    Private Sub TextValue_Click(sender As Object, e As EventArgs) Handles TextValue.Click
        m_FirstClick = False
    End Sub

#End Region

End Class
End Namespace
