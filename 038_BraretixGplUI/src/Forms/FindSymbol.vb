' Runs the Find/Replace dialog for objects in the open project and drives a SearchManager on a
' background task. The dialog builds SearchParameters from its controls, runs a search with
' PerformNewSearchAsync and keeps the result so that Find Next and Replace Next step through it.
' ResetSearch sets a flag that forces the next Next click to search again; text edits, option
' changes, a new project, a new active document and user selection changes can set it. Search
' events come from a worker thread and are marshalled back to the UI thread before they touch
' controls.
Imports System.Threading
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Instances
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinEditors

Namespace Forms
Public Class FindSymbol
    Inherits Win.Forms.ScalableForm

    ''' <summary>
    ''' Custom drawing for the regex helper popup. Each menu item is rebuilt as two text elements:
    ''' the regex pattern stored in the tool's Tag, and its description caption to the right.
    ''' </summary>
    Private Class FindSymbolToolbarCreationFiler
        Implements Infragistics.Win.IUIElementCreationFilter
        Private m_Manager As New UltraToolbarsManager

        Public ReadOnly Property Manager As UltraToolbarsManager
            Get
                Return m_Manager
            End Get
        End Property

        Public Sub New(ByVal manager As UltraToolbarsManager)
            m_Manager = manager
        End Sub

        ''' <summary>
        ''' Returning True tells the toolbar manager that this filter has built the children, so the
        ''' default caption layout is skipped. Other elements return False and keep their normal
        ''' layout. Every popup menu item under this manager is expected to be a ButtonTool whose
        ''' Tag holds a String, which the tools from AddRegexPatternTool satisfy.
        ''' </summary>
        Public Function BeforeCreateChildElements(parent As UIElement) As Boolean Implements IUIElementCreationFilter.BeforeCreateChildElements
            Dim popup As PopupMenuItemUIElement = TryCast(parent, PopupMenuItemUIElement)
            If popup Is Nothing Then Return False

            ' Get the bounds of the popup element.
            '
            Dim parentEleRect As Rectangle = popup.Rect

            ' Get the tool for the popup.
            '
            Dim tool As ButtonTool = CType(popup.GetContext(GetType(ToolBase)), ButtonTool)

            ' Clear all the child elements.
            '
            popup.ChildElements.Clear()

            ' Create a text element and add it to popup element.
            '
            Dim txtEle As New TextUIElement(parent, CType(tool.SharedProps.Tag, String))

            ' The pattern column takes x 30 to 80 and the description starts at x 80. Y and height
            ' are copied from the item so both texts centre on its row.
            Dim eleRect As New Rectangle()
            eleRect.X = 30
            eleRect.Y = parentEleRect.Y
            eleRect.Width = 50
            eleRect.Height = parentEleRect.Height

            txtEle.Rect = eleRect
            txtEle.TextVAlign = VAlign.Middle
            popup.ChildElements.Add(txtEle)

            Dim textEle As New TextUIElement(parent, tool.SharedProps.Caption)

            ' The same rectangle is reused with only X and Width changed, so the description keeps
            ' the row's Y and height.
            eleRect.X = 80
            eleRect.Width = 1000
            textEle.Rect = eleRect
            textEle.TextVAlign = VAlign.Middle
            popup.ChildElements.Add(textEle)

            Return True
        End Function

        Public Sub AfterCreateChildElements(parent As UIElement) Implements IUIElementCreationFilter.AfterCreateChildElements

        End Sub
    End Class

#Region " Properties "
    ''' <summary>
    ''' WithEvents fields: assigning a new object moves the Handles subscriptions from the old
    ''' instance to the new one.
    ''' </summary>
    Private WithEvents m_Application As GplApplication
    Private WithEvents m_CurrentSearch As SearchManager
    Private m_CancellationToken As CancellationTokenSource
    Private WithEvents m_CurrentProject As ProjectManager
    Private WithEvents m_CurrentDocument As ISelectableObjects

    ''' <summary>
    ''' True when the cached m_CurrentSearch no longer matches the dialog's inputs; the next Find
    ''' Next or Replace Next then builds a new search first.
    ''' </summary>
    Private m_NeedToResetSearch As Boolean = True
    ''' <summary>
    ''' Set around FindNext and ReplaceNext so that selection changes made by the search itself do
    ''' not reset the search.
    ''' </summary>
    Private m_ChangingSelection As Boolean
    ''' <summary>
    ''' Guards utmMain_ToolClick against re-entry while it switches mode, because the setter of
    ''' ShowReplaceOptions selects a tool in the same option set.
    ''' </summary>
    Private m_ChangingFindReplaceOption As Boolean
    Public Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property
    Public Property ShowReplaceOptions As Boolean
        Get
            Return pnlReplaceText.Visible
        End Get
        Set(value As Boolean)
            ' Tracks whether layout was suspended, so the Finally block resumes it only in that
            ' case.
            Dim suspended As Boolean = False
            Try
                ' Workaround for weird layout bug that happens only in Win7 when changing the value of "Until Braretix.Win.ToolStripManager.ShowAllAcceleratorKeys" while 
                ' loading a project (with Window Maximized before stopping the debugger).   Suspending the layout when changing visible/enabled properties resolves
                ' this (very visual) problem ...
                If Environment.OSVersion.Version >= New Version(6, 2) Then
                    ' Call only if running Win8 or higher ...
                    Win.Controls.LayoutLogic.SuspendLayout(Me)
                    suspended = True
                End If

                ' Show or hide the replace text panel.
                '
                pnlReplaceText.Visible = value
                pnlReplaceButtons.Visible = value

                ' Object type and port options are hidden in replace mode; PerformNewSearchAsync
                ' also forces them off there.
                chkSearchInObjectType.Visible = Not value
                chkSearchInIOs.Visible = Not value

                tlpMain.PerformLayout()

                ' Change the text of the group box.
                '
                If value Then
                    grpSearchInOptions.Text = "Replace"
                    ' The group box gets a fixed scaled height of 41 in replace mode and 77 in
                    ' find mode. The form's client height is then set to the bottom of the last
                    ' visible panel, in form coordinates, plus 6 scaled pixels. For example, a
                    ' bottom edge at y=200 at 100% scale gives a client height of 206.
                    grpSearchInOptions.ClientSize = New Size(grpSearchInOptions.ClientSize.Width, ScalingHelper.ScaleHeight(41))
                    Me.ClientSize = New Size(Me.ClientSize.Width, Me.PointToClient(pnlReplaceButtons.PointToScreen(New Point(0, pnlReplaceButtons.Height))).Y + ScalingHelper.ScaleHeight(6))
                    AcceptButton = btnReplaceNext
                    Text = "Replace Object"
                    utmMain.OptionSets(0).SelectedTool = utmMain.Tools("ReplaceObject")
                Else
                    grpSearchInOptions.Text = "Search"
                    grpSearchInOptions.ClientSize = New Size(grpSearchInOptions.ClientSize.Width, ScalingHelper.ScaleHeight(77))
                    Me.ClientSize = New Size(Me.ClientSize.Width, Me.PointToClient(Panel4.PointToScreen(New Point(0, Panel4.Height))).Y + ScalingHelper.ScaleHeight(6))
                    AcceptButton = btnFindNext
                    Text = "Find Object"
                    utmMain.OptionSets(0).SelectedTool = utmMain.Tools("FindObject")
                End If

            Finally
                If suspended Then
                    Win.Controls.LayoutLogic.ResumeLayout(Me)
                End If
            End Try
        End Set
    End Property

#End Region

#Region " Form event handler "
    Private Sub FindSymbol_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set the help keyword.
        '
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
        ' The filter is attached before CreateRegexPatternList adds the regex tools, so those
        ' items are drawn with the pattern and description columns.
        utmMain.CreationFilter = New FindSymbolToolbarCreationFiler(utmMain)
        CreateRegexPatternList()

        ' Index 3 is the default search location; PerformNewSearchAsync casts this index straight
        ' to SearchLocation, so the item order in the combo must match that enum.
        cboLookIn.SelectedIndex = 3
    End Sub
    Private Sub FindSymbol_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Adapt the size of the form (must be done here, because at load time, neither the DPI factor nor the Scaling property 
        ' of the control would be set
        '
        ShowReplaceOptions = ShowReplaceOptions
    End Sub
    Private Sub FindSymbol_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' A user close only hides the form, so the same instance keeps its text history, options
        ' and current search for the next time it is shown. Other close reasons let the form
        ' close.
        If (e.CloseReason = CloseReason.UserClosing) Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
    Private Sub FindSymbol_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.H AndAlso e.Control) Then
            ShowReplaceOptions = True
        ElseIf (e.KeyCode = Keys.F AndAlso e.Control) Then
            ShowReplaceOptions = False
        ElseIf (e.KeyCode = Keys.Escape) Then
            Me.Close()
        End If
    End Sub

    Private Sub FindSymbol_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The application's toolbars are disabled only while this dialog is active; Deactivate
        ' turns them back on.
        Application.ToolBars.Enabled = False
    End Sub

    Private Sub FindSymbol_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Application.ToolBars.Enabled = True
    End Sub

#End Region

#Region " Control event handler "

    Private Sub cboSearchText_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSearchText.TextChanged
        Dim canSearch As Boolean = Not String.IsNullOrEmpty(cboSearchText.Text)
        btnFindAll.Enabled = canSearch
        ' Find Next and Replace Next stay disabled while the resource-property or resource-type
        ' search is checked, so only the All variants run in those modes. OnOptionChanged and
        ' OnSearchManagerFinished repeat the same rule.
        btnFindNext.Enabled = canSearch AndAlso Not chkSearchInResourceProperties.Checked AndAlso Not chkSearchInResourceType.Checked
        btnReplaceAll.Enabled = canSearch
        btnReplaceNext.Enabled = canSearch AndAlso Not chkSearchInResourceProperties.Checked AndAlso Not chkSearchInResourceType.Checked

        ' Any change to the search text makes the cached result stale.
        ResetSearch()
    End Sub

    Private Sub OnOptionChanged(sender As Object, e As EventArgs) Handles chkMatchCase.CheckedChanged, chkMatchWholeWord.CheckedChanged, chkRegularExpressions.CheckedChanged, chkSearchInIOs.CheckedChanged, chkSearchInObjectType.CheckedChanged, chkSearchInProperties.CheckedChanged, chkSearchInResourceProperties.CheckedChanged, chkSearchInResourceType.CheckStateChanged
        ResetSearch()

        ' The first right-side editor button opens the regex helper popup, so it is shown only
        ' when regular expressions are on.
        cboSearchText.ButtonsRight(0).Visible = chkRegularExpressions.Checked

        btnFindNext.Enabled = Not String.IsNullOrEmpty(cboSearchText.Text) AndAlso Not chkSearchInResourceProperties.Checked AndAlso Not chkSearchInResourceType.Checked
        btnReplaceNext.Enabled = Not String.IsNullOrEmpty(cboSearchText.Text) AndAlso Not chkSearchInResourceProperties.Checked AndAlso Not chkSearchInResourceType.Checked
    End Sub

    Private Sub cboLookIn_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboLookIn.SelectedIndexChanged
        ResetSearch()
    End Sub

    Private Sub utmMain_ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs) Handles utmMain.ToolClick
        ' If changing the selected find replace option, 
        ' change the search mode and do not run a search
        ' immediately. Instead wait for the user to click
        ' the Find Next/Replace button.
        '
        If Not m_ChangingFindReplaceOption Then
            m_ChangingFindReplaceOption = True

            Select Case True
                Case e.Tool.Key = "FindObject"
                    ShowReplaceOptions = False
                Case e.Tool.Key = "ReplaceObject"
                    ShowReplaceOptions = True
                ' Keys of this form come from AddRegexPatternTool. The Tag holds the pattern,
                ' which replaces the selected text in the search box, or is inserted at the caret
                ' when nothing is selected.
                Case e.Tool.Key.StartsWith("RegexPopupElement")
                    cboSearchText.SelectedText = CType(e.Tool.SharedProps.Tag, String)
            End Select

            m_ChangingFindReplaceOption = False
        End If

    End Sub

    Private Sub cboSearchText_EditorButtonClick(sender As Object, e As EditorButtonEventArgs) Handles cboSearchText.EditorButtonClick
        ' Opens the popup at the combo's top-right corner in screen coordinates.
        utmMain.ShowPopup("RegexPopup", cboSearchText.PointToScreen(New Point(cboSearchText.Width, 0)))
    End Sub

    Private Sub ResetSearch()
        ' The match count belongs to the old search, so it is hidden until a new search finishes.
        m_NeedToResetSearch = True
        lblCount.Visible = False
    End Sub

    Private Sub OnSearchManagerStarted(ByVal sender As Object, ByVal e As EventArgs) Handles m_CurrentSearch.SearchStarted
        ' PerformSearch runs on a thread-pool task, so these handlers may be raised off the UI
        ' thread and re-invoke themselves on it.
        If InvokeRequired Then
            Invoke(New Action(Of Object, EventArgs)(AddressOf OnSearchManagerStarted), sender, e)
            Return
        End If

        btnFindAll.Enabled = False
        btnFindNext.Enabled = False
        btnReplaceNext.Enabled = False
        btnReplaceAll.Enabled = False

        prgSearchProgress.Value = 0
    End Sub

    Private Sub OnSearchManagerProgress(ByVal sender As Object, ByVal e As SearchProgressEventArgs) Handles m_CurrentSearch.SearchProgress
        If InvokeRequired Then
            Invoke(New Action(Of Object, SearchProgressEventArgs)(AddressOf OnSearchManagerProgress), sender, e)
            Return
        End If

        prgSearchProgress.Maximum = e.TotalNumberOfObjects
        prgSearchProgress.Value = e.CurrentObjectIndex
        ' Once Find All is enabled again, which happens when it has turned into Cancel, the rest
        ' is skipped, so the switch to Cancel happens once per search.
        If btnFindAll.Enabled Then
            Return
        End If

        ' Searches that finish within 500 ms never show the progress bar or the Cancel button. A
        ' search still running at, say, 600 ms shows both on its next progress event.
        If m_CurrentSearch.SearchDuration.TotalMilliseconds > 500 Then
            prgSearchProgress.Visible = True
            btnFindAll.Text = "Cancel"
            btnFindAll.Enabled = True
        End If
    End Sub

    Private Sub OnSearchManagerFinished(ByVal sender As Object, ByVal e As EventArgs) Handles m_CurrentSearch.SearchFinished
        If InvokeRequired Then
            Invoke(New Action(Of Object, EventArgs)(AddressOf OnSearchManagerFinished), sender, e)
            Return
        End If

        btnFindAll.Text = "&Find All"

        btnFindAll.Enabled = True
        ' These buttons are re-enabled only when the search text is not empty.
        Dim canSearch As Boolean = Not String.IsNullOrEmpty(cboSearchText.Text)
        btnFindNext.Enabled = canSearch AndAlso Not chkSearchInResourceProperties.Checked AndAlso Not chkSearchInResourceType.Checked
        btnReplaceNext.Enabled = canSearch AndAlso Not chkSearchInResourceProperties.Checked AndAlso Not chkSearchInResourceType.Checked
        btnReplaceAll.Enabled = canSearch
        prgSearchProgress.Visible = False
    End Sub
#End Region

#Region " Application event handler "
    Private Sub m_Application_ProjectChanged(sender As Object, e As ProjectChangedEventArgs) Handles m_Application.ProjectChanged
        ' A running search is cancelled, and the loop waits for it to stop, before the project and
        ' document fields are replaced, so it does not keep raising events for the old project.
        If m_CurrentSearch IsNot Nothing AndAlso m_CurrentSearch.Running Then
            ' Cancel the search ...
            '
            m_CancellationToken.Cancel()

            ' And wait for the cancellation to be successful ... The search hands its events to this
            ' thread, so messages are processed while it ends.
            '
            Do While m_CurrentSearch.Running
                System.Windows.Forms.Application.DoEvents()
            Loop
        End If

        ResetSearch()

        ' Assigning the WithEvents fields moves the ActiveDocumentChanged and
        ' SelectedObjectsChanged subscriptions to the new project and document. A document that
        ' does not implement ISelectableObjects leaves no selection subscription.
        m_CurrentProject = e.NewProject
        If e.NewProject Is Nothing Then
            m_CurrentDocument = Nothing
        ElseIf TypeOf e.NewProject.ActiveDocument Is ISelectableObjects Then
            m_CurrentDocument = TryCast(e.NewProject.ActiveDocument, ISelectableObjects)
        Else
            m_CurrentDocument = Nothing
        End If

    End Sub

#End Region

#Region " Project event handler "
    Private Sub OnProjectActiveDocumentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_CurrentProject.ActiveDocumentChanged

        ' If searching the current document or all open documents, then invalidate the previous
        ' search since we just selected a new current document.
        '
        If cboLookIn.SelectedIndex <= 1 Then
            ResetSearch()
        End If

        ' The new active document is read from the application's ProjectManager rather than from
        ' the sender.
        If TypeOf Application.ProjectManager.ActiveDocument Is ISelectableObjects Then
            m_CurrentDocument = TryCast(Application.ProjectManager.ActiveDocument, ISelectableObjects)
        Else
            m_CurrentDocument = Nothing
        End If
    End Sub
#End Region

#Region " Current selectable document event handler "
    Private Sub OnDocumentSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_CurrentDocument.SelectedObjectsChanged
        ' Reset the search if searching only the current selection.
        '
        If cboLookIn.SelectedIndex = 0 AndAlso Not m_ChangingSelection Then
            ResetSearch()
        End If

    End Sub

#End Region

#Region " Functions/Subroutines "
    Private Sub CreateRegexPatternList()
        ' Two non-breaking spaces (U+00A0); five copies add ten of them to one caption below.
        Const PADDING_SPACE As String = ChrW(&HA0) & ChrW(&HA0)
        AddRegexPatternTool(".", "Match any character one time", False)
        AddRegexPatternTool(".*", "Match any character zero or more times", False)
        AddRegexPatternTool(".+", "Match any character one or more times", False)
        AddRegexPatternTool("[abc]", "Match any single character in the set 'abc'", False)
        AddRegexPatternTool("[^abc]", "Match any single character NOT in the set 'abc'" & PADDING_SPACE & PADDING_SPACE & PADDING_SPACE & PADDING_SPACE & PADDING_SPACE, False)
        AddRegexPatternTool("[a-f]", "Match any single character in range 'a' to 'f'", False)
        AddRegexPatternTool("\w", "Match any word character", False)
        AddRegexPatternTool("\d", "Match any digital digit", False)
        AddRegexPatternTool("\s", "Match any whitespace character", False)
        ' True starts a new group, so separators appear before the quantifier group and before the
        ' anchor group.
        AddRegexPatternTool("c?", "Match character 'c' zero or one time", True)
        AddRegexPatternTool("c*", "Match character 'c' zero or more times", False)
        AddRegexPatternTool("c+", "Match character 'c' one or more times", False)
        AddRegexPatternTool("\d{3}", "Match three consecutive decimal digits", False)
        AddRegexPatternTool("\b", "Match at beginning or end of word", True)
        AddRegexPatternTool("^", "Match at beginning of line", False)
        AddRegexPatternTool("$", "Match at end of line", False)
    End Sub

    Private Sub AddRegexPatternTool(pattern As String, description As String, beginGroup As Boolean)
        Dim tool = CType(utmMain.Tools("RegexPopup"), PopupMenuTool)

        ' The key gets a suffix from the popup's current tool count, giving RegexPopupElement0,
        ' RegexPopupElement1 and so on; utmMain_ToolClick matches the prefix. The list is built
        ' once from Load, so the keys do not repeat.
        Dim populated As New ButtonTool("RegexPopupElement" & tool.Tools.Count)
        populated.SharedProps.Caption = description
        populated.SharedProps.Tag = pattern
        ' The tool is added to the manager's root collection first, because the popup adds an
        ' instance by key. ToolInstances(0) is the instance in the popup, which gets the group
        ' flag.
        utmMain.Tools.Add(populated)
        tool.Tools.AddTool(populated.Key)
        populated.SharedProps.ToolInstances(0).InstanceProps.IsFirstInGroup = beginGroup
    End Sub

#End Region

    Private Async Sub btnFindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFindNext.Click
        ' The existing SearchManager is reused while the flag is clear, so repeated clicks advance
        ' through the same result instead of starting over.
        If (m_NeedToResetSearch) Then
            Await PerformNewSearchAsync()
        End If

        m_ChangingSelection = True
        m_CurrentSearch.FindNext()
        m_ChangingSelection = False

        If Not Focused Then
            Focus()
        End If


    End Sub
    Private Async Sub btnFindAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFindAll.Click
        ' While a search runs, this button is labelled Cancel, so a click cancels the search
        ' instead of starting one.
        If (m_CurrentSearch IsNot Nothing AndAlso m_CurrentSearch.Running) Then
            ' Cancel the running search task ...
            '
            m_CancellationToken.Cancel(throwOnFirstException:=False)

            ResetSearch()
        Else
            Await PerformNewSearchAsync()

            ' Perform the search
            '
            m_CurrentSearch.FindAll()

            ' Since the task may have been canceled, we need to check this before actually closing the dialog ...
            '
            If Not m_CancellationToken.IsCancellationRequested Then
                Close()
            End If
        End If

    End Sub

    Private Async Sub btnReplaceNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReplaceNext.Click
        If (m_NeedToResetSearch) Then
            Await PerformNewSearchAsync()
        End If

        m_ChangingSelection = True
        m_CurrentSearch.ReplaceNext(cboReplaceText.Text)
        m_ChangingSelection = False

        Focus()
    End Sub

    Private Async Sub btnReplaceAll_Click(sender As Object, e As EventArgs) Handles btnReplaceAll.Click
        ' Replace All always builds a fresh search. It resets afterwards because the replacements
        ' change the content the result was built from. The dialog stays open if the search was
        ' cancelled or ReplaceFailed is set.
        Await PerformNewSearchAsync()
        m_CurrentSearch.ReplaceAll(cboReplaceText.Text)
        ResetSearch()
        If Not m_CancellationToken.IsCancellationRequested AndAlso Not m_CurrentSearch.ReplaceFailed Then
            Close()
        End If
    End Sub

    Private Async Function PerformNewSearchAsync() As Task
        ' Initialize the parameters of the active search
        '
        Dim searchParameters As New SearchParameters()
        ' The combo index is cast directly to SearchLocation; for example the default index 3
        ' becomes the enum value 3.
        searchParameters.Location = CType(cboLookIn.SelectedIndex, SearchLocation)
        searchParameters.MatchCase = chkMatchCase.Checked
        searchParameters.MatchWholeWord = chkMatchWholeWord.Checked
        searchParameters.UseRegularExpressions = chkRegularExpressions.Checked
        searchParameters.SearchInProperties = chkSearchInProperties.Checked
        searchParameters.SearchInResourceProperties = chkSearchInResourceProperties.Checked
        If Not ShowReplaceOptions Then
            ' If showing the full find options, then initialize the object type search option
            ' and ports search option
            '
            searchParameters.SearchInObjectType = chkSearchInObjectType.Checked
            searchParameters.SearchInPorts = chkSearchInIOs.Checked
        Else
            ' If showing the replace options, then we cannot search in the object type if
            ' we are changing the resource model and we cannot search in the ports since
            ' searching and replacing in ports is not implemented in either the interface
            ' or the project manager.
            '
            searchParameters.SearchInObjectType = False
            searchParameters.SearchInPorts = False
        End If

        ' Both combos keep a history of used texts; a text that is already listed is not added
        ' again.
        If Not cboSearchText.IsItemInList(cboSearchText.Text) Then
            ' If the search text isn't in the list, then
            ' add it to the list the combo.
            '
            cboSearchText.Items.Add(cboSearchText.Text)
        End If

        If Not cboReplaceText.Items.Contains(cboReplaceText.Text) Then
            ' If the replace text isn't in the list, then
            ' add it to the list the combo.
            '
            cboReplaceText.Items.Add(cboReplaceText.Text)
        End If

        ' Refresh the current search.
        '
        m_CancellationToken = New CancellationTokenSource()
        m_CurrentSearch = New SearchManager(Application, cboSearchText.Text, searchParameters, m_CancellationToken.Token)

        ' The search runs on the thread pool. After the Await, execution returns to the UI thread,
        ' so the label can be updated directly.
        Await Task.Run(AddressOf m_CurrentSearch.PerformSearch, m_CancellationToken.Token)

        m_CancellationToken.Dispose()

        lblCount.Visible = True
        ' Pluralises the count: 1 gives "1 match", while 0 or 3 give "0 matches" and "3 matches".
        lblCount.Text = m_CurrentSearch.SearchResult.Count & " match" & If(m_CurrentSearch.SearchResult.Count <> 1, "es", String.Empty)

        ' The flag is cleared last, so an exception earlier in this method leaves it set and the
        ' next click searches again.
        m_NeedToResetSearch = False

    End Function
End Class
End Namespace
