' Dialog that lets the user pick a new data type for a network variable and, optionally, apply it.
' Assigning NetworkVariables or NetworkVariable fills the name box and runs InitializeControls.
' That method reads the variable's length and current type, loads the type files into the combo
' box, and selects the file that matches the current type. Selecting a file fills the type list
' through FillTypes. OK or a double-click runs Save, which checks CanChangeType, builds a
' TypeFormatInfo from the selected row, applies it when PerformChangeType is True, and closes with
' DialogResult.OK. Set PerformChangeType before assigning the variable, because InitializeControls
' reads it.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Forms

Namespace Lon
Public Class ChangeType
    Inherits ScalableForm

#Region "Fields - Properties"
    ''' <summary>
    ''' InitializeControls always calls FillTypeFiles, which reads this field's ObjectServer
    ''' directly; with no variable set, that throws, and FillTypeFiles logs the exception.
    ''' </summary>
    Private m_NetworkVariable As NetworkVariable
    Private m_CurrentType As TypeFormatInfo
    ''' <summary>
    ''' Decides, through IsConvenientType, which nodes returned by the type file are listed.
    ''' </summary>
    Private m_Configuration As New ChangeTypeConfiguration()
    Private m_ExcludedTypes As New List(Of IObjectMemberEvaluator)()
    ''' <summary>
    ''' Upper size bound for the unfiltered list, and the length shown when there is no current type
    ''' or it has no root node.
    ''' </summary>
    Private m_MaxLength As Integer
    Private m_SelectedTypeFile As TypeFile
    ''' <summary>
    ''' Set only by CanChangeType when it returns False, and shown by Save in the error box.
    ''' </summary>
    Private m_ErrorMessage As String

    ''' <summary>
    ''' When False, ChangeTypeInternal leaves the variable untouched and only updates CurrentType,
    ''' so the caller reads the chosen type from CurrentType.
    ''' </summary>
    Private m_PerformChangeType As Boolean = True
#End Region ' Fields - Properties

#Region "Properties"
    Public Property NetworkVariable() As NetworkVariable
        Get
            Return m_NetworkVariable
        End Get

        Set(ByVal value As NetworkVariable)
            ' InitializeControls runs on every assignment, including Nothing, so each assignment
            ' reloads the type files and list.
            m_NetworkVariable = value
            If Not (value Is Nothing) Then
                TextBoxNetworkVariableName.Text = m_NetworkVariable.Name
            Else
                TextBoxNetworkVariableName.Text = String.Empty
            End If

            InitializeControls()
        End Set
    End Property

    ''' <summary>
    ''' The variables to change given as an array; the dialog edits the first one (callers pass
    ''' a single variable).
    ''' </summary>
    Public Property NetworkVariables() As INetworkVariable()
        Get
            Return m_NetworkVariables
        End Get
        Set(ByVal value As INetworkVariable())
            m_NetworkVariables = value
            If value IsNot Nothing AndAlso value.Length > 0 Then
                ' If the first element is not a NetworkVariable, TryCast yields Nothing and the
                ' dialog runs with no variable.
                NetworkVariable = TryCast(CObj(value(0)), NetworkVariable)
            Else
                NetworkVariable = Nothing
            End If
        End Set
    End Property
    Private m_NetworkVariables As INetworkVariable()

    Private Property MaxLength() As Integer
        Get
            Return m_MaxLength
        End Get

        Set(ByVal value As Integer)
            m_MaxLength = value
            ' With a current type set, the length box shows that type's size instead, so MaxLength
            ' only overwrites the box when there is no type.
            If CurrentType Is Nothing Then
                TextBoxCurrentTypeLength.Text = value.ToString()
            End If
        End Set
    End Property

    Private Property SelectedTypeFile() As TypeFile
        Get
            Return m_SelectedTypeFile
        End Get

        Set(ByVal value As TypeFile)
            m_SelectedTypeFile = value
        End Set
    End Property

    Public Property CurrentType() As TypeFormatInfo
        Get
            Return m_CurrentType
        End Get

        Set(ByVal value As TypeFormatInfo)
            m_CurrentType = value
            If Not (value Is Nothing) Then
                TextBoxCurrentType.Text = m_CurrentType.TypeName
                If Not (m_CurrentType.TypeRootNode Is Nothing) Then
                    ' Shows the type's own size, falling back to MaxLength when it has no root
                    ' node.
                    TextBoxCurrentTypeLength.Text = m_CurrentType.TypeRootNode.NodeInfo.Size.ToString()
                Else
                    TextBoxCurrentTypeLength.Text = MaxLength.ToString()
                End If
            Else
                ' Unchecking raises CheckedChanged when the box was checked, which refills the
                ' list for the selected file.
                CheckBoxTypeMatchingLength.Checked = False
                TextBoxCurrentType.Text = String.Empty
                TextBoxCurrentTypeLength.Text = MaxLength.ToString()
            End If
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            Return m_ErrorMessage
        End Get

        Private Set(ByVal value As String)
            m_ErrorMessage = value
        End Set
    End Property

    Public Property PerformChangeType() As Boolean
        Get
            Return m_PerformChangeType
        End Get
        Set(value As Boolean)
            m_PerformChangeType = value
        End Set
    End Property

    Public ReadOnly Property Configuration() As ChangeTypeConfiguration
        Get
            Return m_Configuration
        End Get
    End Property

    Public Property ShowVariableInformation() As Boolean
        Get
            ' Inverted mapping: showing the information means the first panel is not collapsed.
            Return Not SplitContainer1.Panel1Collapsed
        End Get

        Set(ByVal value As Boolean)
            SplitContainer1.Panel1Collapsed = Not value
        End Set
    End Property
#End Region ' Properties

#Region "Methods"
    Private Sub InitializeControls()
        Dim currentCursor As Cursor = Cursor
        Cursor = Cursors.WaitCursor
        Try
            If Not (NetworkVariable Is Nothing) Then
                ' MaxLength is set before CurrentType so that the CurrentType setter's fallback to
                ' MaxLength uses the new variable's value.
                MaxLength = NetworkVariable.MaxLength
                CurrentType = NetworkVariable.Type
            End If

            ' Selecting the combo item inside FillTypeFiles raises SelectedIndexChanged and fills
            ' the list. The list is then sorted by name, and the selection is scrolled back into
            ' view.
            FillTypeFiles()
            ListViewTypes.SortColumn(0, Braretix.Win.Controls.ColumnSortOrder.Ascending, True)
            EnsureVisible()
            ' In this mode the OK button reads "Info" and the pickers are disabled; pressing it
            ' makes Save show ErrorMessage.
            If PerformChangeType AndAlso Not CanChangeType() Then
                ButtonOK.Text = "Info"
                ComboBoxTypeFile.Enabled = False
                ListViewTypes.Enabled = False
                CheckBoxTypeMatchingLength.Enabled = False
                CheckBoxTypeMatchingLength.Checked = False
            End If

            ' Hidden and unchecked, so ChangeTypeInternal always passes False for this option.
            CheckBoxSISDData.Visible = False
            CheckBoxSISDData.Checked = False
        Catch ex As Exception
            ErrorManager.LogError(ex)
        Finally
            Cursor = currentCursor
        End Try

    End Sub

    Private Sub FillTypeFiles()
        Dim currentCursor As Cursor = Cursor
        Cursor = Cursors.WaitCursor
        Try
            Dim typesInServer As List(Of TypeFile) = DrfManager.GetAllFiles(Of TypeFile)(False)
            ComboBoxTypeFile.BeginUpdate()
            ComboBoxTypeFile.Items.Clear()
            ' Or evaluates both operands, so the right side guards its own cast with a null check.
            ' A variable without a server lists every file. One on a server that supports
            ' non-standard types also lists every file. Otherwise only standard-scope files are
            ' listed.
            If m_NetworkVariable.ObjectServer Is Nothing Or (Not (m_NetworkVariable.ObjectServer Is Nothing) AndAlso DirectCast(m_NetworkVariable.ObjectServer, LonObjectServer).IsFeatureSupported(ServerFeature.NetworkVariableChangeNonStandardType)) Then
                For Each file As TypeFile In typesInServer
                    ComboBoxTypeFile.Items.Add(file)
                Next
            Else
                For Each file As TypeFile In typesInServer
                    If file.Scope = FileScope.Standard Then
                        ComboBoxTypeFile.Items.Add(file)
                    End If
                Next
            End If

            ComboBoxTypeFile.EndUpdate()
            Dim typeFileToSelect As TypeFile
            ' Prefers the file matching the current type's scope and program id; otherwise it uses
            ' the standard file with an empty program id. If no combo item matches, the selection
            ' becomes Nothing and the list is cleared.
            If Not (CurrentType Is Nothing) AndAlso Not String.IsNullOrEmpty(CurrentType.TypeName) Then
                typeFileToSelect = GetTypeFile(CurrentType.Scope, CurrentType.ProgramId)
            Else
                typeFileToSelect = GetTypeFile(Drf.FileScope.Standard, ProgramIdInfo.Empty)
            End If

            ComboBoxTypeFile.SelectedItem = typeFileToSelect
        Catch ex As Exception
            ErrorManager.LogError(ex)
        Finally
            Cursor = currentCursor
        End Try
    End Sub

    Private Sub FillTypes(ByVal theTypeFile As TypeFile)
        If Not (theTypeFile Is Nothing) Then
            Dim currentCursor As Cursor = Cursor
            Cursor = Cursors.WaitCursor
            Try
                ListViewTypes.BeginUpdate()
                ListViewTypes.Items.Clear()
                Dim allTypes As List(Of TreeNodeBase)
                ' Unfiltered, the list holds types whose sizes GetTypes places between 1 and
                ' MaxLength; for example, with MaxLength 31, sizes up to 31 bytes.
                If CheckBoxTypeMatchingLength.Checked = False Then
                    allTypes = theTypeFile.Types(TypeTreeSource.NetworkVariable).GetTypes(1, MaxLength)
                Else
                    Dim thatLength As Integer = MaxLength
                    If Not (CurrentType Is Nothing) AndAlso Not String.IsNullOrEmpty(CurrentType.TypeName) AndAlso Not (CurrentType.TypeRootNode Is Nothing) Then
                        ' Filtered, the list shows only the exact length of the current type; for
                        ' example, a 2-byte current type yields only 2-byte types. MaxLength is
                        ' used when there is no named current type or it has no root node.
                        thatLength = CurrentType.TypeRootNode.NodeInfo.Size
                    End If

                    allTypes = theTypeFile.Types(TypeTreeSource.NetworkVariable).GetTypes(thatLength, thatLength)
                End If

                For Each typeNode As TreeNodeBase In allTypes
                    If IsConvenientType(typeNode) Then
                        Dim viewItem As New ListViewItem(typeNode.Name)
                        viewItem.SubItems.Add(typeNode.NodeInfo.Type.ToString())
                        ' The size is kept both as text and as the subitem's Tag. The item's Tag
                        ' holds the node that ChangeTypeInternal later reads.
                        viewItem.SubItems.Add(typeNode.NodeInfo.Size.ToString()).Tag = typeNode.NodeInfo.Size
                        viewItem.Tag = typeNode
                        ListViewTypes.Items.Add(viewItem)
                    End If
                Next

                ListViewTypes.EndUpdate()
                ' Reselects the current type by whole item text, without searching subitems. If
                ' the filter excluded that type, nothing is selected.
                If ListViewTypes.Items.Count > 0 AndAlso Not (CurrentType Is Nothing) AndAlso Not String.IsNullOrEmpty(CurrentType.TypeName) Then
                    Dim theItem As ListViewItem = ListViewTypes.FindItemWithText(CurrentType.TypeName, False, 0, False)
                    If Not (theItem Is Nothing) Then
                        theItem.Selected = True
                        EnsureVisible()
                    End If
                End If
            Catch ex As Exception
                ErrorManager.LogError(ex)
            Finally
                Cursor = currentCursor
            End Try
        Else
            ' No file selected: the list is emptied so no stale types remain selectable.
            If ListViewTypes.Items.Count > 0 Then
                ListViewTypes.Items.Clear()
            End If
        End If
    End Sub

    Private Function IsConvenientType(ByVal type As TreeNodeBase) As Boolean
        Return Configuration.IsConvenientType(type)
    End Function

    Private Sub EnsureVisible()
        ' Uses the first selected item, making it the focused item and scrolling the list to its
        ' index.
        If ListViewTypes.SelectedItems.Count > 0 Then
            Dim targetItem As ListViewItem = ListViewTypes.SelectedItems(0)
            ListViewTypes.FocusedItem = targetItem
            ListViewTypes.EnsureVisible(targetItem.Index)
        End If
    End Sub

    Private Function GetTypeFile(ByVal scope As Drf.FileScope, ByVal programId As ProgramIdInfo) As TypeFile
        ' Searches only the combo's items, so a file filtered out in FillTypeFiles yields Nothing
        ' even if it exists.
        For Each theTypeFile As Drf.TypeFile In ComboBoxTypeFile.Items
            If theTypeFile.Scope.Equals(scope) AndAlso theTypeFile.ProgramId.EqualsForScope(programId, scope) Then
                Return theTypeFile
            End If
        Next

        Return Nothing
    End Function

    Private Function ChangeTypeInternal() As Boolean
        Dim currentCursor As Cursor = Cursor
        Cursor = Cursors.WaitCursor
        Try
            If ListViewTypes.SelectedItems.Count > 0 AndAlso Not (ComboBoxTypeFile.SelectedItem Is Nothing) Then
                Dim typeFormat As TypeFormatInfo
                Dim theTypeFile As TypeFile = DirectCast(ComboBoxTypeFile.SelectedItem, TypeFile)
                Dim theType As TreeNodeBase = DirectCast(ListViewTypes.SelectedItems(0).Tag, TreeNodeBase)
                ' Built in two steps: first from the node's type index within the selected file,
                ' then rebuilt from the default format name of its converter with the same scope
                ' and program id. The second object is the one applied and stored.
                typeFormat = New TypeFormatInfo(theType.NodeInfo.TypeIndex, theTypeFile.Scope, theTypeFile.ProgramId, TypeTreeSource.NetworkVariable)
                typeFormat = New TypeFormatInfo(typeFormat.FormatConverter.DefaultFormat.FormatName, typeFormat.Scope, typeFormat.ProgramId)
                If PerformChangeType Then
                    NetworkVariable.ChangeType(typeFormat, CheckBoxSISDData.Checked)
                End If
                CurrentType = typeFormat
                Return True
            Else
                ' Save catches this and logs it, so the dialog stays open when no type or file is
                ' selected.
                Throw New ArgumentException("No type was selected.")
            End If
        Finally
            Cursor = currentCursor
        End Try
    End Function

    Private Sub Save()
        ' Static, so it persists across calls. A second OK or double-click while a save is running
        ' is ignored. It is cleared before Close and again in Finally.
        Static execInProgress As Boolean = False
        If execInProgress = False Then
            execInProgress = True
            Try
                ' Matches the "Info" mode set by InitializeControls: the reason is shown and
                ' nothing is changed.
                If PerformChangeType AndAlso Not CanChangeType() Then
                    MessageBox.Show(ErrorMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ElseIf ChangeTypeInternal() Then
                    DialogResult = Windows.Forms.DialogResult.OK
                    execInProgress = False
                    Close()
                End If
            Catch ex As Exception
                ErrorManager.LogError(ex)
            Finally
                execInProgress = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Checks in order: a missing variable, then a non-changeable type, then a binding. It returns
    ''' True only for a changeable, unbound variable and leaves ErrorMessage unchanged in that case.
    ''' </summary>
    Public Function CanChangeType() As Boolean
        If NetworkVariable Is Nothing Then
            ErrorMessage = "The network variable was not set!"
        ElseIf NetworkVariable.IsChangeableType Then
            If NetworkVariable.IsBound Then
                ErrorMessage = "The network variable is bound."
            Else
                Return True
            End If
        Else
            ErrorMessage = "The network variable's type is not changeable."
        End If

        Return False
    End Function
#End Region ' Methods

#Region "Events"
    Private Sub ComboBoxTypeFile_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxTypeFile.SelectedIndexChanged
        ' DirectCast of a Nothing selection gives Nothing, which makes FillTypes clear the list.
        SelectedTypeFile = DirectCast(ComboBoxTypeFile.SelectedItem, TypeFile)
        FillTypes(SelectedTypeFile)
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Save()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub ListViewTypes_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewTypes.DoubleClick
        If ListViewTypes.SelectedItems.Count > 0 Then
            Save()
        End If
    End Sub

    Private Sub CheckBoxTypeMatchingLength_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxTypeMatchingLength.CheckedChanged
        ' Rebuilds the list for the same file under the new length filter, reselecting the current
        ' type if it is still listed.
        FillTypes(SelectedTypeFile)
    End Sub

    Private Sub ChangeType_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Scales the designer splitter distance to the display scale each time Shown fires, then
        ' moves focus to the type list.
        SplitContainer1.SplitterDistance = ScalingHelper.ScaleY(SplitContainer1.SplitterDistance)
        ListViewTypes.Focus()
    End Sub

#End Region ' Events


End Class
End Namespace
