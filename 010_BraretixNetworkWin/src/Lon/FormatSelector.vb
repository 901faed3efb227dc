' Shows the formats defined in format files as a pickable list and tracks which one the user
' picks. On load, the file combo is filled, a file is chosen to match CurrentFormat (or the
' standard file), and the list is filled from that file. The list is filtered by display mode, a
' length range and an optional node-type filter, and the previous CurrentFormat is reselected. A
' change of file, display mode or the matching-length check box rebuilds the list. Selecting a row
' updates CurrentFormat, and double-clicking a selected row raises FormatSelected. The m_Loading
' flag keeps the file combo from triggering a refill while it is being populated.
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Runtime
Imports System.ComponentModel

Namespace Lon
Public Class FormatSelector

#Region "Public properties"

    ''' <summary>
    ''' Setting this does not touch the list; the value is used to pick the file and the row on the
    ''' next fill, and it is overwritten whenever the list selection changes.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property CurrentFormat() As TypeFormatInfo
        Get
            Return m_CurrentFormat
        End Get
        Set(ByVal value As TypeFormatInfo)
            m_CurrentFormat = value

        End Set
    End Property

    ''' <summary>
    ''' Like MaximumLength, this takes effect only on the next refill and is ignored while the
    ''' matching-length check box is checked.
    ''' </summary>
    <Category("Braretix")> _
    <Description("The minimum length of the formats to display.")> _
    <DefaultValue(0)> _
    Public Property MinimumLength() As Integer
        Get
            Return m_MinimumLength
        End Get
        Set(ByVal value As Integer)
            m_MinimumLength = value

        End Set
    End Property

    <Category("Braretix")> _
    <Description("The maximum length of the formats to display.")> _
    <DefaultValue(10000)> _
    Public Property MaximumLength() As Integer
        Get
            Return m_MaximumLength
        End Get
        Set(ByVal value As Integer)
            m_MaximumLength = value

        End Set
    End Property

    ''' <summary>
    ''' Setting this directly does not update the file combo or refill the list.
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SelectedFormatFile() As FormatFile
        Get
            Return m_SelectedFormatFile
        End Get
        Set(ByVal value As FormatFile)
            m_SelectedFormatFile = value

        End Set
    End Property

    ''' <summary>
    ''' The getter creates the list on first access, so the "no valid node types" branch in
    ''' FillFormats is reached only when this property was never read.
    ''' </summary>
    <Category("Braretix")> _
    <Description("The list of filtered node types to display. The filter is activated by the UseNodeTypeFilter property.")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    <DefaultValue(GetType(List(Of NodeType)), Nothing)> _
    Public ReadOnly Property ValidNodeTypes() As List(Of NodeType)
        Get
            If m_ValidNodeTypes Is Nothing Then
                m_ValidNodeTypes = New List(Of NodeType)()
            End If
            Return m_ValidNodeTypes
        End Get
    End Property

    <Category("Braretix")> _
    <Description("The type of formats to include in the list.")> _
    <DefaultValue(GetType(FormatDisplayMode), "NetworkVariables")> _
    Public Property DisplayMode() As FormatDisplayMode
        Get
            Return m_DisplayMode
        End Get
        Set(ByVal value As FormatDisplayMode)
            m_DisplayMode = value
            ' This assumes the combo index equals the enum value minus one. Changing the index
            ' raises cboDisplayMode_SelectedIndexChanged, which maps the index back to a mode and
            ' refills the list.
            cboDisplayMode.SelectedIndex = m_DisplayMode - 1
        End Set
    End Property

    <Category("Braretix")> _
    <Description("Whether to activate the node types filter. Valid node types can be configured using the ValidNodeTypes property.")> _
    <DefaultValue(False)> _
    Public Property UseNodeTypeFilter() As Boolean
        Get
            Return m_UseNodeTypeFilter
        End Get
        Set(ByVal value As Boolean)
            m_UseNodeTypeFilter = value

        End Set
    End Property

    ''' <summary>
    ''' This length is used as both the lower and upper bound when the matching-length check box is
    ''' checked.
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentLength() As Integer
        Get
            Return m_CurrentLength
        End Get
        Set(ByVal value As Integer)
            m_CurrentLength = value

        End Set
    End Property

    <Category("Braretix")> _
    <Description("Whether to show or hide the 'Show only the formats with the same length to the current' option.")> _
    <DefaultValue(True)> _
    Public Property ShowCurrentLengthOption() As Boolean
        Get
            Return m_ShowCurrentLengthOption
        End Get
        Set(ByVal value As Boolean)
            m_ShowCurrentLengthOption = value
            chkFormatMatchingLength.Visible = value

            ' Hiding the check box shrinks the group from 94 to 66 pixels (28 less) and moves the
            ' label and the display-mode combo up 24 pixels each, from 44 to 20 and from 60 to 36.
            If value Then
                grpOptions.Height = 94
                lblFormatsToDisplay.Top = 44
                cboDisplayMode.Top = 60
            Else
                grpOptions.Height = 66
                lblFormatsToDisplay.Top = 20
                cboDisplayMode.Top = 36
            End If

        End Set
    End Property

    ''' <summary>
    ''' When true, the list gets one row per type; when false, it gets one row per root format of
    ''' each type.
    ''' </summary>
    <Category("Braretix")> _
    <Description("Whether to show only the type names instead of expanding all the formats.")> _
    <DefaultValue(False)> _
    Public Property DisplayTypesOnly() As Boolean
        Get
            Return m_DisplayTypesOnly
        End Get
        Set(ByVal value As Boolean)
            m_DisplayTypesOnly = value
        End Set
    End Property

#End Region

#Region "Public events"

    ''' <summary>
    ''' This is raised only from a double-click on a selected row. Handlers read the choice from
    ''' CurrentFormat.
    ''' </summary>
    Public Delegate Sub FormatSelectedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Event FormatSelected As FormatSelectedEventHandler

#End Region

#Region "Private methods"

    Private Sub FormatSelector_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Skipping this in the designer avoids loading format files at design time.
        If Me.DesignMode = True Then
            Return
        End If

        Me.InitializeControls()

    End Sub

    Private Sub InitializeControls()

        Dim oldCursor As Cursor = Cursor
        Cursor = Cursors.WaitCursor

        Try

            Me.FillFormatFiles()
            Me.lvwFormats.SortColumn(0, Braretix.Win.Controls.ColumnSortOrder.Ascending, True)
            Me.EnsureVisible()
            ' Setting SelectedIndex to the value it already has raises no SelectedIndexChanged, so
            ' the list must be filled directly here. Otherwise the index change fills it through
            ' the combo handler.
            If Me.cboDisplayMode.SelectedIndex = m_DisplayMode - 1 Then
                Me.FillFormats(m_SelectedFormatFile)
            Else
                Me.cboDisplayMode.SelectedIndex = m_DisplayMode - 1
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = oldCursor
        End Try

    End Sub

    Private Sub FillFormatFiles()

        ' Clearing and refilling the combo and setting SelectedItem raise SelectedIndexChanged.
        ' The flag makes that handler return, so InitializeControls does the single fill
        ' afterwards.
        m_Loading = True
        Dim oldCursor As Cursor = Cursor
        Cursor = Cursors.WaitCursor

        Try
            Dim files As List(Of FormatFile) = DrfManager.GetAllFiles(Of FormatFile)(False)

            cboFormatFile.BeginUpdate()
            cboFormatFile.Items.Clear()

            For Each file As FormatFile In files
                cboFormatFile.Items.Add(file)
            Next

            cboFormatFile.EndUpdate()

            ' Select the correct file
            If CurrentFormat IsNot Nothing AndAlso String.IsNullOrEmpty(CurrentFormat.FormatName) = False Then
                ' GetFormatFile searches the combo items, so it must run after the combo is
                ' filled. If no file matches, the selection is cleared.
                m_SelectedFormatFile = Me.GetFormatFile(CurrentFormat.Scope, CurrentFormat.ProgramId)
            Else
                m_SelectedFormatFile = Me.GetFormatFile(FileScope.Standard, ProgramIdInfo.Empty)
            End If
            cboFormatFile.SelectedItem = m_SelectedFormatFile

        Catch ex As Exception
            MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = oldCursor
            m_Loading = False
        End Try

    End Sub

    Private Function GetFormatsOfFile(ByVal formatFile As FormatFile) As List(Of TypeFormatInfo)

        Dim types As New List(Of TypeFormatInfo)
        ' The mode is tested as bit flags. A mode that carries both flags adds configuration
        ' property types first, then network variable types.
        If (m_DisplayMode And FormatDisplayMode.ConfigurationProperties) = FormatDisplayMode.ConfigurationProperties Then
            If chkFormatMatchingLength.Checked Then
                ' With the check box checked, CurrentLength is passed as both bounds. For example,
                ' a CurrentLength of 2 gives GetTypes(2, 2) instead of the default GetTypes(0,
                ' 10000).
                types.AddRange(formatFile.ConfigurationPropertyTypes.GetTypes(m_CurrentLength, m_CurrentLength))
            Else
                types.AddRange(formatFile.ConfigurationPropertyTypes.GetTypes(m_MinimumLength, m_MaximumLength))
            End If
        End If

        If (m_DisplayMode And FormatDisplayMode.NetworkVariables) = FormatDisplayMode.NetworkVariables Then

            If chkFormatMatchingLength.Checked Then
                types.AddRange(formatFile.NetworkVariableTypes.GetTypes(m_CurrentLength, m_CurrentLength))
            Else
                types.AddRange(formatFile.NetworkVariableTypes.GetTypes(m_MinimumLength, m_MaximumLength))
            End If

        End If

        Return types

    End Function

    Private Sub FillFormats(ByVal formatFile As FormatFile, ByVal types As List(Of TypeFormatInfo))

        ' The second argument may be Nothing, in which case no rows are added.
        If types IsNot Nothing Then
            For Each info As TypeFormatInfo In types

                ' Apply the node types filter when it is activated
                If m_UseNodeTypeFilter = True Then
                    ' When the filter is on, a list that was never created excludes every type.
                    If m_ValidNodeTypes Is Nothing Then
                        Continue For 'No valid node types defined, don't add item
                    Else
                        If m_ValidNodeTypes.Contains(info.TypeRootNode.NodeInfo.Type) = False Then
                            Continue For 'Improper node type
                        End If
                    End If
                End If

                If m_DisplayTypesOnly Then
                    Dim lvi As New ListViewItem(info.TypeName)
                    lvi.SubItems.Add(info.TypeRootNode.NodeInfo.Type.ToString)
                    ' The numeric size is stored in the size sub-item's Tag, next to its text
                    ' form.
                    lvi.SubItems.Add(info.TypeRootNode.NodeInfo.Size.ToString).Tag = info.TypeRootNode.NodeInfo.Size
                    lvi.Tag = info
                    lvwFormats.Items.Add(lvi)
                Else
                    For Each rootFormat As RootFormatConversionInfo In info.FormatConverter.Formats.Values
                        Dim lvi As New ListViewItem(rootFormat.FormatName)
                        lvi.SubItems.Add(info.TypeRootNode.NodeInfo.Type.ToString)
                        lvi.SubItems.Add(info.TypeRootNode.NodeInfo.Size.ToString).Tag = info.TypeRootNode.NodeInfo.Size
                        ' Each row gets its own TypeFormatInfo for its root format, so reading the
                        ' selection's Tag yields that format's name with the type's scope and
                        ' program id.
                        lvi.Tag = New TypeFormatInfo(rootFormat.FormatName, info.Scope, info.ProgramId)

                        lvwFormats.Items.Add(lvi)
                    Next
                End If

            Next
        End If

    End Sub

    Private Sub FillFormats(ByVal formatFile As FormatFile)

        ' A Nothing file empties the list and adds nothing to it.
        If formatFile Is Nothing Then
            If lvwFormats.Items.Count > 0 Then
                lvwFormats.Items.Clear()
            End If
        Else
            Dim oldCursor As Cursor = Me.Cursor
            Me.Cursor = Cursors.WaitCursor

            Try
                With lvwFormats
                    .BeginUpdate()
                    Try
                        ' Items.Clear raises SelectedIndexChanged, and its handler sets
                        ' m_CurrentFormat to Nothing. Saving and restoring the value keeps it
                        ' available for SelectItem after the refill.
                        Dim previousFormat As TypeFormatInfo = m_CurrentFormat
                        .Items.Clear()
                        m_CurrentFormat = previousFormat
                        Me.FillFormats(formatFile, GetFormatsOfFile(formatFile))
                    Finally
                        .EndUpdate()
                    End Try
                End With
                ' This runs after EndUpdate, so selection and scrolling apply to the rebuilt list.
                Me.SelectItem()
            Catch ex As Exception
                MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Cursor = oldCursor
            End Try
        End If

    End Sub

    Private Sub SelectItem()

        If lvwFormats.Items.Count > 0 Then
            If CurrentFormat IsNot Nothing AndAlso String.IsNullOrEmpty(CurrentFormat.FormatName) = False Then
                ' This first looks for an exact match on the format name, then falls back to a
                ' prefix search on the type name.
                Dim lvi As ListViewItem = lvwFormats.FindItemWithText(CurrentFormat.FormatName, False, 0, False)

                If lvi Is Nothing Then
                    lvi = lvwFormats.FindItemWithText(CurrentFormat.TypeName, False, 0, True)
                End If

                If lvi IsNot Nothing Then
                    ' A row found only by the type-name fallback is left unselected unless its
                    ' text equals the format name exactly.
                    lvi.Selected = lvi.Text.Equals(CurrentFormat.FormatName)
                End If
                Me.EnsureVisible()
            End If
        End If

    End Sub

    Private Sub EnsureVisible()

        ' Only the first selected row is focused and scrolled into view; with nothing selected
        ' this does nothing.
        If lvwFormats.SelectedItems.Count > 0 Then
            Dim lvi As ListViewItem = lvwFormats.SelectedItems(0)

            lvwFormats.FocusedItem = lvi
            lvwFormats.EnsureVisible(lvi.Index)
        End If

    End Sub

    Private Function GetFormatFile(ByVal scope As FileScope, ByVal programId As ProgramIdInfo) As FormatFile

        ' This is a linear scan that returns the first file whose scope and program id both match,
        ' or Nothing.
        For Each file As FormatFile In cboFormatFile.Items

            If file.Scope.Equals(scope) AndAlso file.ProgramId.Equals(programId) Then

                Return file

            End If

        Next

        Return Nothing

    End Function

    Private Sub chkFormatMatchingLength_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFormatMatchingLength.CheckedChanged

        Me.FillFormats(m_SelectedFormatFile)

    End Sub

    Private Sub cboFormatFile_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFormatFile.SelectedIndexChanged

        ' Ensure we won't refill formats while the format files are being loaded.
        If m_Loading = True Then Return

        If cboFormatFile.SelectedItem IsNot Nothing Then
            m_SelectedFormatFile = CType(cboFormatFile.SelectedItem, FormatFile)
            Me.FillFormats(m_SelectedFormatFile)
        End If

    End Sub

    Private Sub lvwFormats_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwFormats.DoubleClick

        ' A double-click on empty space with no selection raises nothing.
        If Me.lvwFormats.SelectedItems.Count > 0 Then
            RaiseEvent FormatSelected(Me, EventArgs.Empty)
        End If

    End Sub

    Private Sub lvwFormats_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwFormats.SelectedIndexChanged

        If Me.lvwFormats.SelectedItems.Count = 0 Then
            m_CurrentFormat = Nothing
        Else
            ' Each row's Tag holds a TypeFormatInfo, set in FillFormats, so this cast matches
            ' whichever display style built the rows.
            m_CurrentFormat = CType(Me.lvwFormats.SelectedItems(0).Tag, TypeFormatInfo)
        End If
    End Sub

    Private Sub cboDisplayMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDisplayMode.SelectedIndexChanged
        ' An index outside 0 to 2, such as -1, leaves the mode unchanged but still refills the
        ' list.
        Select Case Me.cboDisplayMode.SelectedIndex
            Case 0
                m_DisplayMode = FormatDisplayMode.NetworkVariables
            Case 1
                m_DisplayMode = FormatDisplayMode.ConfigurationProperties
            Case 2
                m_DisplayMode = FormatDisplayMode.Both
        End Select

        FillFormats(m_SelectedFormatFile)

    End Sub

#End Region

#Region "Private variables"

    Private m_CurrentFormat As TypeFormatInfo
    Private m_MinimumLength As Integer = 0
    Private m_CurrentLength As Integer
    Private m_MaximumLength As Integer = 10000

    Private m_SelectedFormatFile As FormatFile

    Private m_ValidNodeTypes As List(Of NodeType)
    Private m_UseNodeTypeFilter As Boolean

    Private m_DisplayMode As FormatDisplayMode = FormatDisplayMode.NetworkVariables

    Private m_ShowCurrentLengthOption As Boolean = True
    Private m_DisplayTypesOnly As Boolean
    ''' <summary>
    ''' This is true only while FillFormatFiles repopulates the file combo.
    ''' </summary>
    Private m_Loading As Boolean

#End Region

End Class
End Namespace
