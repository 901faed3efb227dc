' Provides a modal dialog for browsing enumeration managers in a tree view and editing their
' enumerations and members. Load sets up the member columns, loads the tree (filtered by
' AllowedEnumerationManagers when that list is non-empty), calls BackupState on each top-level
' manager node and starts a batch update on the batch-updatable ones. OK saves each manager's
' state, notifies the project once if any manager reported changes, then ends the batch update.
' Cancel restores the backed-up state and then ends the batch update. Selecting a tree node
' refreshes the toolbar commands and refills the member list, whose columns are chosen by lookup
' methods stored in the column Tags.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinToolbars

Namespace UIPlatforms
''' <summary>
''' Load tolerates a missing Application, but ButtonOK_Click dereferences m_Application whenever any
''' manager reports changes, so callers set Application before showing the dialog.
''' </summary>
Public Class ConfigureCustomEnumerations

    ''' <summary>
    '''  The GPL application in use.
    ''' </summary>
    Private m_Application As GplApplication = Nothing
    ''' <summary>
    ''' This <see cref="Enumeration"/> will be selected in the treeview
    ''' in the Load event. It can be Nothing if not needed, then any enumeration
    ''' can be selected at startup.
    ''' </summary>
    ''' <remarks>ByRef</remarks>
    Private m_SelectedEnumeration As Braretix.Gpl.Model.CustomEnumerations.Enumeration
    ''' <summary>
    ''' The name of previous enumeration name (before rename).
    ''' </summary>
    Private m_PreviousEnumerationName As String
    ''' <summary>
    ''' When True, the user must select an enumeration before clicking the OK button.
    ''' </summary>
    Private m_NeedEnumerationSelectedForOK As Boolean
    ''' <summary>
    ''' When Nothing, Load removes the alternate column. Otherwise the value is stored in that
    ''' column's Tag, and AddMemberIntoView uses it to decide what the column shows.
    ''' </summary>
    Private m_MemberAlternateValueMethod As EnumLookupMethod? = Nothing
    ''' <summary>
    ''' Filled by the caller through the read-only property before Load runs. An empty list makes
    ''' Load call the unfiltered LoadTreeView overload.
    ''' </summary>
    Private m_AllowedEnumerationManagers As New List(Of IEnumerationManager)


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub 'New

#End Region

    ''' <summary>
    ''' Load passes this to the tree and uses its UIPlatform to set up form features. OK uses its
    ''' project manager.
    ''' </summary>
    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal Value As GplApplication)
            m_Application = Value
        End Set
    End Property

    ''' <summary>
    ''' This <see cref="Enumeration"/> will be selected in the treeview
    ''' in the Load event. It can be Nothing if not needed, then any enumeration
    ''' can be selected at startup.
    ''' </summary>
    ''' <remarks>ByRef</remarks>
    Public Property SelectedEnumeration() As Enumeration
        Get
            Return Me.m_SelectedEnumeration
        End Get
        Set(ByVal Value As Enumeration)
            Me.m_SelectedEnumeration = Value
        End Set
    End Property

    ''' <summary>
    ''' True if the user must select an enumeration before clicking the 
    ''' OK button.
    ''' </summary>
    Public Property NeedEnumerationSelectedForOK() As Boolean
        Get
            Return m_NeedEnumerationSelectedForOK
        End Get
        Set(ByVal value As Boolean)
            m_NeedEnumerationSelectedForOK = value
        End Set
    End Property

    ''' <summary>
    ''' List of the enumeration managers that will be displayed in the 
    ''' selector. If there is no content in this list then all managers 
    ''' will be displayed. It is the responsability of the caller to remove
    ''' the enumeration managers that should not be displayed.
    ''' </summary>
    Public ReadOnly Property AllowedEnumerationManagers() As List(Of IEnumerationManager)
        Get
            Return m_AllowedEnumerationManagers
        End Get
    End Property

    ''' <summary>
    ''' Value here is the primary column header of the member list, so this reads and writes the
    ''' column caption.
    ''' </summary>
    Public Property MemberPrimaryValueDescription() As String
        Get
            Return Value.Text
        End Get
        Set(ByVal value As String)
            Me.Value.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Load stores this in the primary column Tag, so that column always shows each member's
    ''' value-range text.
    ''' </summary>
    Public ReadOnly Property MemberPrimaryValueMethod() As EnumLookupMethod
        Get
            Return EnumLookupMethod.Undefined
        End Get
    End Property

    ''' <summary>
    ''' Caption of the alternate column. It is only visible when MemberAlternateValueMethod is set,
    ''' because Load removes the column otherwise.
    ''' </summary>
    Public Property MemberAlternateValueDescription() As String
        Get
            Return AlternateValue.Text
        End Get
        Set(ByVal value As String)
            AlternateValue.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Must be assigned before the form loads, because Load reads it only once.
    ''' </summary>
    Public Property MemberAlternateValueMethod() As EnumLookupMethod?
        Get
            Return Me.m_MemberAlternateValueMethod
        End Get
        Set(ByVal value As EnumLookupMethod?)
            Me.m_MemberAlternateValueMethod = value
        End Set
    End Property

    ''' <summary>
    ''' Steps run in a set order: columns are configured before members are ever listed, the tree is
    ''' loaded before the optional preselection, and state is backed up before any edit so that
    ''' Cancel can return to it.
    ''' </summary>
    Private Sub ConfigureCustomEnumerations_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'save and restore the last size of the window
        If Application IsNot Nothing AndAlso Application.UIPlatform IsNot Nothing Then
            Application.UIPlatform.SetupFormFeatures(Me)
        End If

        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        ' Follows the system menu animation setting for the toolbar menus.
        If SystemInformation.IsMenuAnimationEnabled Then
            utmMain.MenuAnimationStyle = MenuAnimationStyle.Fade
        Else
            utmMain.MenuAnimationStyle = MenuAnimationStyle.None
        End If

        ' Column Tags carry the lookup method; AddMemberIntoView only fills columns whose Tag is
        ' an EnumLookupMethod.
        Value.Tag = MemberPrimaryValueMethod

        ' Boxing a Nullable that has no value yields Nothing, so the Is Nothing test below is true
        ' exactly when no alternate method was given.
        AlternateValue.Tag = MemberAlternateValueMethod

        ' Add or remove an additional column.
        If AlternateValue.Tag Is Nothing Then
            ' Remove alternate column from listview
            ListViewMembers.Columns.Remove(AlternateValue)
        Else
            ' Resize panel to display all columns
            Dim splitterDistance As Integer = SplitContainer1.SplitterDistance
            ' These sizes are captured before the form is widened and put back afterwards, so the
            ' widening leaves the splitter and existing columns unchanged.
            Dim textValueWidth As Integer = TextValue.Width
            Dim valueWidth As Integer = Value.Width
            Dim alternateValueWidth As Integer = AlternateValue.Width

            ' The form grows by exactly the alternate column's width, e.g. a 500 px form with an
            ' 80 px column becomes 580 px wide.
            Me.Width += AlternateValue.Width

            SplitContainer1.SplitterDistance = splitterDistance
            TextValue.Width = textValueWidth
            Value.Width = valueWidth
            AlternateValue.Width = alternateValueWidth
        End If

        ' Sorting uses column index 1, the first column after the member text at index 0.
        ListViewMembers.ItemSorter = New EnumMemberComparer
        ListViewMembers.SortColumn(1, Braretix.Win.Controls.ColumnSortOrder.Ascending, True)

        esTreeView.Application = Application

        ' A non-empty list restricts the tree to the listed managers, as documented on
        ' AllowedEnumerationManagers.
        If m_AllowedEnumerationManagers.Count > 0 Then
            'filter the allowed enumeration managers
            esTreeView.LoadTreeView(m_AllowedEnumerationManagers)
        Else
            esTreeView.LoadTreeView()
        End If

        If SelectedEnumeration IsNot Nothing Then
            esTreeView.FindAndLoadEnumerationInTreeView(SelectedEnumeration)
        End If

        ' Keeps the selected node highlighted while focus is in the member list or a toolbar menu.
        esTreeView.HideSelection = False

        'Backup the state 
        For Each enumerationManagerNode As UltraTreeNode In esTreeView.Nodes
            ' Only top-level nodes tagged with a manager are backed up; OK and Cancel walk the
            ' same top-level nodes.
            If TypeOf enumerationManagerNode.Tag Is IEnumerationManager Then
                DirectCast(enumerationManagerNode.Tag, IEnumerationManager).BackupState()
            End If
        Next

        ' Matched by BatchUpdateEnd in both the OK and Cancel handlers.
        BatchUpdateStart()

        Braretix.Shared.Runtime.CustomizablePropertyManager.InvokeMethod("Window", Me)
    End Sub

    ''' <summary>
    ''' Calls BeginUpdate on every top-level node Tag that implements IBatchUpdatable. Nested nodes
    ''' are not visited.
    ''' </summary>
    Private Sub BatchUpdateStart()
        For Each enumerationManagerNode As UltraTreeNode In esTreeView.Nodes
            If TypeOf enumerationManagerNode.Tag Is Braretix.Shared.Properties.IBatchUpdatable Then
                DirectCast(enumerationManagerNode.Tag, Braretix.Shared.Properties.IBatchUpdatable).BeginUpdate()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Counterpart of BatchUpdateStart over the same top-level nodes. It is called after SaveState
    ''' or RestoreState has run.
    ''' </summary>
    Private Sub BatchUpdateEnd()
        For Each enumerationManagerNode As UltraTreeNode In esTreeView.Nodes
            If TypeOf enumerationManagerNode.Tag Is Braretix.Shared.Properties.IBatchUpdatable Then
                DirectCast(enumerationManagerNode.Tag, Braretix.Shared.Properties.IBatchUpdatable).EndUpdate()
            End If
        Next
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        ' Equivalent to "selection not required, or an enumeration is selected".
        ' SelectedEnumeration keeps the last enumeration shown by FillMembers even after the tree
        ' selection moves to a non-enumeration node; only DeleteSelectedEnumeration clears it.
        If (NeedEnumerationSelectedForOK AndAlso SelectedEnumeration IsNot Nothing) OrElse Not NeedEnumerationSelectedForOK Then
            Me.DialogResult = DialogResult.OK
            Dim changesAreMade As Boolean = False
            For Each enumerationManagerNode As UltraTreeNode In esTreeView.Nodes
                If TypeOf enumerationManagerNode.Tag Is Braretix.Gpl.Model.CustomEnumerations.IEnumerationManager Then
                    Dim enumerationManager As Braretix.Gpl.Model.CustomEnumerations.IEnumerationManager = DirectCast(enumerationManagerNode.Tag, Braretix.Gpl.Model.CustomEnumerations.IEnumerationManager)
                    ' Or (not OrElse) evaluates HasChanges for every manager, and the flag stays
                    ' True once set. HasChanges is read before SaveState is called on the same
                    ' manager.
                    changesAreMade = changesAreMade Or enumerationManager.HasChanges
                    enumerationManager.SaveState()
                End If
            Next

            If changesAreMade Then
                ' Sent once, however many managers changed.
                m_Application.ProjectManager.Project.NotifyProjectChanged()
            End If

            BatchUpdateEnd()

            Me.Close()
        Else
            ' The dialog stays open so the user can pick an enumeration.
            MessageBox.Show("An enumeration must be selected.", Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = DialogResult.Cancel

        For Each enumerationManagerNode As UltraTreeNode In esTreeView.Nodes
            If TypeOf enumerationManagerNode.Tag Is Braretix.Gpl.Model.CustomEnumerations.IEnumerationManager Then
                Dim enumerationManager As Braretix.Gpl.Model.CustomEnumerations.IEnumerationManager = DirectCast(enumerationManagerNode.Tag, Braretix.Gpl.Model.CustomEnumerations.IEnumerationManager)
                ' Returns each manager to the state captured by BackupState in Load, discarding
                ' all edits made in the dialog.
                enumerationManager.RestoreState()
            End If
        Next

        BatchUpdateEnd()
        Me.Close()
    End Sub

    Private Sub ListViewMembers_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewMembers.DoubleClick
        If ListViewMembers.SelectedItems.Count > 0 Then
            ' Editing is allowed when there is no selected manager or when it is writable. The
            ' first selected item's Tag is the IEnumerationMember to edit.
            If esTreeView.SelectedEnumerationManager Is Nothing OrElse esTreeView.SelectedEnumerationManager.IsReadOnly = False Then
                EditMember(ListViewMembers.SelectedItems(0).Tag)
            End If
        End If
    End Sub

#Region " TreeView events "
    ''' <summary>
    ''' The new text is written to the model before validation because IsEnumNameValid compares
    ''' model Names, not node texts. Example: siblings "A" and "B"; renaming B to "A" fails
    ''' validation, so the node text and Name revert to "B". A blank or whitespace-only name fails
    ''' in the same way.
    ''' </summary>
    Private Sub esTreeView_AfterLabelEdit(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles esTreeView.AfterLabelEdit

        ' If the selected node is the one to edit
        If esTreeView.SelectedEnumeration IsNot Nothing AndAlso esTreeView.SelectedNode Is e.TreeNode Then
            ' First update the name of currently selected enumeration
            esTreeView.SelectedEnumeration.Name = e.TreeNode.Text

            ' If name is not valid, correct it and go back
            If Not Me.IsEnumNameValid(e.TreeNode) OrElse String.IsNullOrEmpty(e.TreeNode.Text.Trim) Then

                e.TreeNode.CancelUpdate()
                ' Restores the displayed text. When the stored name is Nothing or blank, the node
                ' is removed just below anyway.
                e.TreeNode.Text = m_PreviousEnumerationName

                ' m_PreviousEnumerationName is only set by the Rename command and is reset to
                ' empty after each edit. When it is Nothing or blank, the edit came from
                ' adding or duplicating, so an invalid name deletes the new enumeration instead of
                ' reverting it.
                If m_PreviousEnumerationName Is Nothing Then
                    ' Exiting here skips the reset at the end, so the field stays Nothing.
                    DeleteSelectedEnumeration()
                    Exit Sub
                ElseIf String.IsNullOrEmpty(m_PreviousEnumerationName.Trim) Then
                    DeleteSelectedEnumeration()
                Else
                    esTreeView.SelectedEnumeration.Name = Me.m_PreviousEnumerationName
                End If
                ' Update names collection
            Else
                If esTreeView.SelectedEnumeration IsNot Nothing Then
                    esTreeView.SelectedEnumeration.Name = e.TreeNode.Text
                    ' Refreshes the field read by the OK check so it refers to the renamed node's
                    ' object.
                    Me.m_SelectedEnumeration = e.TreeNode.Tag
                End If
            End If
            ' Marks that no Rename command is pending, so a later invalid edit that was not
            ' started by Rename deletes rather than reverts.
            m_PreviousEnumerationName = String.Empty

        Else
            e.TreeNode.CancelUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Runs on every tree selection change: the command states are refreshed first, then the member
    ''' list is rebuilt for the new selection.
    ''' </summary>
    Private Sub esTreeView_AfterSelect(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.SelectEventArgs) Handles esTreeView.AfterSelect
        ActivateOrDeactivateCommands()

        FillMembers()
    End Sub

#End Region


#Region " Toolbars event "

    ''' <summary>
    ''' When the tree has focus and exactly one enumeration is selected, the menu always opens.
    ''' Otherwise it is cancelled if the manager is missing or read-only, if no node is selected, or
    ''' if it is the "Member" menu without a single enumeration.
    ''' </summary>
    Private Sub utmMain_BeforeToolDropdown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles utmMain.BeforeToolDropdown
        ' True both when no manager is selected and when the selected manager is read-only.
        Dim isDeviceManagerNodeSelected As Boolean = esTreeView.SelectedEnumerationManager Is Nothing OrElse esTreeView.SelectedEnumerationManager.IsReadOnly

        Dim isEnumerationSelected As Boolean = esTreeView.SelectedNodes.Count = 1 AndAlso esTreeView.SelectedEnumeration IsNot Nothing

        ' If no enumeration is selected or enum selection has not the focus, 
        If esTreeView.SelectedEnumeration Is Nothing OrElse Not isEnumerationSelected OrElse Not esTreeView.Focused Then

            If isDeviceManagerNodeSelected OrElse esTreeView.SelectedNode Is Nothing OrElse (e.Tool.Key = "Member" AndAlso Not isEnumerationSelected) Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        ActivateOrDeactivateCommands()
    End Sub

    ''' <summary>
    ''' Duplicate and Export depend only on a single enumeration being selected, so they stay
    ''' available in read-only managers. Rename, DeleteEnumeration and AddMember also need a
    ''' writable manager. EditMember needs exactly one member selected, and DeleteMember needs at
    ''' least one.
    ''' </summary>
    Private Sub ActivateOrDeactivateCommands()
        Dim isEnumerationSelected As Boolean = esTreeView.SelectedNodes.Count = 1 AndAlso esTreeView.SelectedEnumeration IsNot Nothing
        ' AndAlso guards SelectedNode.Tag, so it is only read when exactly one node is selected.
        ' AddEnumeration is offered on manager and group nodes.
        Dim isEnumerationContainerSelected As Boolean = esTreeView.SelectedNodes.Count = 1 AndAlso (TypeOf esTreeView.SelectedNode.Tag Is IEnumerationManager Or TypeOf esTreeView.SelectedNode.Tag Is EnumerationGroup)

        Dim isMemberSelected As Boolean = isEnumerationSelected AndAlso ListViewMembers.SelectedItems.Count > 0
        Dim isSingleMemberSelected As Boolean = isEnumerationSelected AndAlso ListViewMembers.SelectedItems.Count = 1

        Dim isDeviceManagerNodeSelected As Boolean = esTreeView.SelectedEnumerationManager Is Nothing OrElse esTreeView.SelectedEnumerationManager.IsReadOnly

        ' flatten properties
        With utmMain.Tools
            .Item("Duplicate").SharedProps.Enabled = isEnumerationSelected
            .Item("Duplicate").SharedProps.Visible = isEnumerationSelected
            .Item("AddEnumeration").SharedProps.Enabled = isEnumerationContainerSelected
            .Item("AddEnumeration").SharedProps.Visible = isEnumerationContainerSelected
            .Item("Rename").SharedProps.Enabled = isEnumerationSelected AndAlso Not isDeviceManagerNodeSelected
            .Item("Rename").SharedProps.Visible = isEnumerationSelected AndAlso Not isDeviceManagerNodeSelected
            .Item("DeleteEnumeration").SharedProps.Enabled = isEnumerationSelected AndAlso Not isDeviceManagerNodeSelected
            .Item("DeleteEnumeration").SharedProps.Visible = isEnumerationSelected AndAlso Not isDeviceManagerNodeSelected
            .Item("AddMember").SharedProps.Enabled = isEnumerationSelected AndAlso Not isDeviceManagerNodeSelected
            .Item("AddMember").SharedProps.Visible = isEnumerationSelected AndAlso Not isDeviceManagerNodeSelected
            .Item("EditMember").SharedProps.Enabled = isSingleMemberSelected AndAlso Not isDeviceManagerNodeSelected
            .Item("EditMember").SharedProps.Visible = isSingleMemberSelected AndAlso Not isDeviceManagerNodeSelected
            .Item("DeleteMember").SharedProps.Enabled = isMemberSelected AndAlso Not isDeviceManagerNodeSelected
            .Item("DeleteMember").SharedProps.Visible = isMemberSelected AndAlso Not isDeviceManagerNodeSelected
            .Item("Export").SharedProps.Enabled = isEnumerationSelected
            .Item("Export").SharedProps.Visible = isEnumerationSelected
            ' Import only toggles Enabled; its visibility is left as it was. It needs a single
            ' manager or group node in a writable manager.
            .Item("Import").SharedProps.Enabled = If(isDeviceManagerNodeSelected = True, False, isEnumerationContainerSelected)
        End With
    End Sub


    Private Sub utmMain_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmMain.ToolClick
        Select Case e.Tool.Key
            Case "AddEnumeration"
                AddNewEnumeration()
            Case "Rename"
                ' The current name is stored before editing begins so AfterLabelEdit can revert to
                ' it when the new name is invalid.
                If TypeOf esTreeView.SelectedNode.Tag Is Enumeration Then
                    m_PreviousEnumerationName = DirectCast(esTreeView.SelectedNode.Tag, Enumeration).Name
                ElseIf TypeOf esTreeView.SelectedNode.Tag Is EnumerationGroup Then
                    m_PreviousEnumerationName = DirectCast(esTreeView.SelectedNode.Tag, EnumerationGroup).Name
                End If
                esTreeView.SelectedNodes(0).BeginEdit()
            Case "DeleteEnumeration"
                DeleteSelectedEnumeration()
            Case "AddMember"
                AddNewMember()
            Case "EditMember"
                ' Uses the first selected item; the command is only enabled when exactly one
                ' member is selected.
                EditMember(ListViewMembers.SelectedItems(0).Tag)
            Case "DeleteMember"
                DeleteMembers()
            Case "Import"
                ImportEnumeration()
            Case "Export"
                ExportEnumeration()
            Case "Duplicate"
                DuplicateSelectedEnumeration()
        End Select
    End Sub

#End Region

    Private Sub esTreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' F2 starts a label edit on the first selected node.
        If e.KeyCode = Keys.F2 AndAlso esTreeView.SelectedNodes.Count > 0 Then
            esTreeView.SelectedNodes(0).BeginEdit()
        End If
    End Sub

#Region " Add enumeration "
    ''' <summary>
    ''' When the selected node has no child nodes yet, its branch is expanded before the names of
    ''' its children are collected.
    ''' </summary>
    Private Sub AddNewEnumeration()
        If esTreeView.SelectedNode.HasNodes = False Then
            esTreeView.ExpandBranchOfTreeView(esTreeView.SelectedNode)
        End If

        ' The numbering starts at the child count plus 1. Example: children "Enumeration 1" and
        ' "Enumeration 3" start the search at 3, which is taken, so the result is "Enumeration 4".
        Dim enumerationName As String = GetNewEnumerationName(esTreeView.SelectedNode, "Enumeration ")
        Dim newEnumeration As New Enumeration(enumerationName)

        AddNewEnumeration(newEnumeration, True)
    End Sub

    ''' <summary>
    ''' The enumeration is added to the model container first and to the tree only if that Add
    ''' succeeds. An exception is shown to the user. With no selected container nothing happens. A
    ''' True beginEdit starts a label edit so AfterLabelEdit validates the name; import passes
    ''' False.
    ''' </summary>
    Private Sub AddNewEnumeration(ByVal importedEnumeration As Enumeration, ByVal beginEdit As Boolean)
        Dim enumerationContainer As IEnumerationContainer = esTreeView.SelectedEnumerationContainer

        If enumerationContainer IsNot Nothing Then
            Try
                enumerationContainer.Enumerations.Add(importedEnumeration)

                esTreeView.AddNewEnumerationToTreeView(importedEnumeration, esTreeView.SelectedNode, True)

                If beginEdit Then
                    esTreeView.SelectedNodes(0).BeginEdit()
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only the direct children of nodeManager are considered, and numbering starts one past their
    ''' count.
    ''' </summary>
    Private Function GetNewEnumerationName(ByVal nodeManager As UltraTreeNode, ByVal baseName As String) As String

        Dim currentNameList As New List(Of String)

        For Each node As UltraTreeNode In nodeManager.Nodes
            currentNameList.Add(node.Text)
        Next

        Return GetUniqueNameInCollection(currentNameList, baseName, currentNameList.Count + 1)
    End Function

    ''' <summary>
    ''' Collects enumeration names from the whole tree and starts numbering at 1. Used by
    ''' duplication with the clone's own name as base, so "Foo" becomes "Foo1", or "Foo2" when
    ''' "Foo1" already exists.
    ''' </summary>
    Private Function GetNewEnumerationName(ByVal baseName As String) As String
        Dim currentNameList As New List(Of String)

        For Each node As UltraTreeNode In esTreeView.Nodes
            AddEnumNames(node, currentNameList)
        Next

        Return GetUniqueNameInCollection(currentNameList, baseName, 1)
    End Function

    ''' <summary>
    ''' An enumeration node contributes its text and is not descended into; any other node is
    ''' searched recursively through its children.
    ''' </summary>
    Private Sub AddEnumNames(ByVal node As UltraTreeNode, ByVal items As List(Of String))
        If TypeOf node.Tag Is Enumeration Then
            items.Add(node.Text)
        Else
            If node.Nodes.Count > 0 Then
                For Each subNode As UltraTreeNode In node.Nodes
                    AddEnumNames(subNode, items)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the prefix followed by the first number, counting up from initialIndex, that does
    ''' not form a name already in items. The match is an exact string match through List.Contains.
    ''' </summary>
    Private Function GetUniqueNameInCollection(ByVal items As List(Of String), ByVal prefix As String, ByVal initialIndex As Integer) As String
        Dim i As Integer = initialIndex
        Dim index As String = i.ToString
        Dim retval As Integer = 0

        retval = isNameUnique(items, prefix, i)

        index = retval.ToString

        Return prefix & index
    End Function

    ''' <summary>
    ''' Despite the name, this returns the first free number rather than a Boolean. It recurses once
    ''' per taken number.
    ''' </summary>
    Private Function isNameUnique(ByVal items As List(Of String), ByVal prefix As String, ByVal extension As Integer) As Integer
        If (items.Contains(prefix & extension)) Then
            extension = extension + 1
            Return isNameUnique(items, prefix, extension)
        End If

        Return extension
    End Function

    ''' <summary>
    ''' Returns a two-element array: index 0 is a unique "Member N" name, and index 1 is one more
    ''' than the largest NumericValue or EndValue. Example: a fixed member 2 and a range 5–9 give
    ''' 10. With no numeric members the start value of -1 gives 0.
    ''' </summary>
    Private Function GetNewEnumMemberDefaultParameters(ByVal value As Enumeration) As Object()
        Dim result As Object() = New Object(1) {}

        Dim lastAvailableValue As Double = -1

        Dim membersName As New List(Of String)
        For Each existingMember As IEnumerationMember In value.Members
            ' Names are collected before the type test, so members of other types still count for
            ' uniqueness while being skipped for the value.
            membersName.Add(existingMember.TextValue)
            Dim maxValue As Double
            Select Case True
                Case TypeOf existingMember Is FixedValueEnumerationMember
                    maxValue = DirectCast(existingMember, FixedValueEnumerationMember).NumericValue
                Case TypeOf existingMember Is RangeEnumerationMember
                    maxValue = DirectCast(existingMember, RangeEnumerationMember).EndValue
                Case Else
                    Continue For
            End Select
            ' IIf returns Object, which is converted back to Double on assignment.
            lastAvailableValue = IIf(lastAvailableValue > maxValue, lastAvailableValue, maxValue)
        Next

        result(1) = lastAvailableValue + 1

        result(0) = GetUniqueNameInCollection(membersName, "Member ", membersName.Count + 1)

        Return result
    End Function
#End Region

#Region " Delete enumeration "
    ''' <summary>
    ''' The enumeration is removed from the model container and then from the tree. The field is
    ''' cleared in every case, so an OK that requires a selection needs a new enumeration to be
    ''' shown first.
    ''' </summary>
    Private Sub DeleteSelectedEnumeration()
        Dim editionSetContainer As IEnumerationContainer = esTreeView.SelectedEnumerationContainer
        Dim selectedEnumerationSet As Enumeration = esTreeView.SelectedEnumeration

        If editionSetContainer IsNot Nothing AndAlso selectedEnumerationSet IsNot Nothing Then
            editionSetContainer.Enumerations.Remove(selectedEnumerationSet)

            esTreeView.SelectedNode.Remove()
        End If

        Me.m_SelectedEnumeration = Nothing
    End Sub
#End Region


#Region " Duplicate Enum "
    ''' <summary>
    ''' The clone goes into the container node returned by GetCustomEnumerationContainer, not
    ''' SelectedEnumerationContainer, which add and delete use. Its name is made unique across the
    ''' whole tree, and a label edit starts at once.
    ''' </summary>
    Private Sub DuplicateSelectedEnumeration()
        Dim manager As UltraTreeNode = esTreeView.GetCustomEnumerationContainer()

        Dim editionSetContainer As IEnumerationContainer = DirectCast(manager.Tag, IEnumerationContainer)
        Dim selectedEnumerationSet As Enumeration = esTreeView.SelectedEnumeration

        If editionSetContainer IsNot Nothing AndAlso selectedEnumerationSet IsNot Nothing Then

            ' The clone is renamed before it is added so the container never holds two
            ' enumerations with the same name.
            Dim newNode As Enumeration = selectedEnumerationSet.Clone()
            newNode.Name = GetNewEnumerationName(newNode.Name)
            Try
                editionSetContainer.Enumerations.Add(newNode)

                esTreeView.AddNewEnumerationToTreeView(newNode, manager, True)

                esTreeView.SelectedNodes(0).BeginEdit()
            Catch ex As Exception
                MessageBox.Show(ex.Message, Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub
#End Region

    ''' <summary>
    ''' For an enumeration tag this returns False when another sibling enumeration has the same
    ''' model Name; the node itself is excluded from the comparison. A tag that is neither an
    ''' enumeration nor a group is always valid. enumNode must have a Parent.
    ''' </summary>
    Private Function IsEnumNameValid(ByVal enumNode As UltraTreeNode) As Boolean

        If TypeOf enumNode.Tag Is Braretix.Gpl.Model.CustomEnumerations.Enumeration Then
            For Each node As UltraTreeNode In enumNode.Parent.Nodes
                If TypeOf node.Tag Is Braretix.Gpl.Model.CustomEnumerations.Enumeration Then
                    If DirectCast(node.Tag, Braretix.Gpl.Model.CustomEnumerations.Enumeration).Name = DirectCast(enumNode.Tag, Braretix.Gpl.Model.CustomEnumerations.Enumeration).Name AndAlso Not node Is enumNode Then
                        Return False
                    End If
                End If
            Next
        ElseIf TypeOf enumNode.Tag Is Braretix.Gpl.Model.CustomEnumerations.EnumerationGroup Then
            For Each node As UltraTreeNode In enumNode.Parent.Nodes
                If TypeOf node.Tag Is Braretix.Gpl.Model.CustomEnumerations.EnumerationGroup Then
                    If DirectCast(node.Tag, Braretix.Gpl.Model.CustomEnumerations.EnumerationGroup).Name = DirectCast(enumNode.Tag, Braretix.Gpl.Model.CustomEnumerations.EnumerationGroup).Name Then
                        Return False
                    End If
                End If
            Next
        End If

        Return True
    End Function

#Region " Enumeration members management "

    ''' <summary>
    ''' The default value depends on the manager: when values must be consecutive it comes from
    ''' GetNextValue starting at MinValue; otherwise it is one more than the highest existing value.
    ''' The member only joins the enumeration when the editor returns OK.
    ''' </summary>
    Private Sub AddNewMember()

        If esTreeView.SelectedEnumeration IsNot Nothing Then

            Dim defaultMember As Object() = GetNewEnumMemberDefaultParameters(esTreeView.SelectedEnumeration)

            Dim newMember As FixedValueEnumerationMember
            If esTreeView.SelectedEnumerationManager.MemberValuesMustBeConsecutive Then
                ' CInt rounds to the nearest integer, with ties going to even.
                Dim lastAvailableValue As Integer = CInt(esTreeView.SelectedEnumeration.GetNextValue(esTreeView.SelectedEnumerationManager.MinValue))
                newMember = New FixedValueEnumerationMember(CStr(defaultMember(0)), lastAvailableValue)
            Else
                newMember = New FixedValueEnumerationMember(CStr(defaultMember(0)), CDbl(defaultMember(1)))
            End If

            Using editor As New EnumerationMemberEditor
                editor.EnumerationManager = esTreeView.SelectedEnumerationManager
                editor.Enumeration = esTreeView.SelectedEnumeration
                editor.EnumerationMember = newMember
                editor.ShowDialog()

                If editor.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' Adds whatever member the editor hands back, which is then found again by
                    ' reference in SelectMember.
                    esTreeView.SelectedEnumeration.Members.Add(editor.EnumerationMember)

                    ' Sorting before the refill keeps the list order the same as the model order,
                    ' which DeleteMembers relies on when renumbering.
                    esTreeView.SelectedEnumeration.Members.SortByValue()
                    FillMembers()

                    SelectMember(editor.EnumerationMember, True)
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Column 0 shows the member text. Each further column is filled according to the lookup method
    ''' in its Tag. Columns without such a Tag, and methods other than the three handled below, get
    ''' no subitem.
    ''' </summary>
    Private Sub AddMemberIntoView(ByVal member As IEnumerationMember)
        Dim lvi As New ListViewItem(member.TextValue)
        ' Each subitem's Tag holds the raw value next to its displayed text.
        lvi.SubItems(0).Tag = member.TextValue

        For i As Integer = 1 To ListViewMembers.Columns.Count - 1
            Dim columnHeader As ColumnHeader = ListViewMembers.Columns(i)
            If TypeOf columnHeader.Tag Is EnumLookupMethod Then
                Dim lookupMethod As EnumLookupMethod = CType(columnHeader.Tag, EnumLookupMethod)

                Dim lvsi As ListViewItem.ListViewSubItem
                Select Case lookupMethod
                    Case EnumLookupMethod.Undefined
                        lvsi = lvi.SubItems.Add(member.GetTextValueRange())

                        If TypeOf member Is FixedValueEnumerationMember Then
                            ' Range members use their StartValue as the raw value.
                            lvsi.Tag = DirectCast(member, FixedValueEnumerationMember).NumericValue
                        ElseIf TypeOf member Is RangeEnumerationMember Then
                            lvsi.Tag = DirectCast(member, RangeEnumerationMember).StartValue
                        End If
                    Case EnumLookupMethod.Index
                        ' The item count before adding gives a zero-based position. Example: the
                        ' third member gets Index 2 here and Default 3 below.
                        Dim index As Integer = ListViewMembers.Items.Count
                        lvsi = lvi.SubItems.Add(index)
                        lvsi.Tag = index
                    Case EnumLookupMethod.Default
                        Dim defaultValue As Integer = ListViewMembers.Items.Count + 1
                        lvsi = lvi.SubItems.Add(defaultValue)
                        lvsi.Tag = defaultValue
                End Select
            End If
        Next

        lvi.Tag = member
        ListViewMembers.Items.Add(lvi)
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the selected enumeration's members inside BeginUpdate/EndUpdate. It
    ''' records that enumeration as the dialog's selection but never clears the field.
    ''' </summary>
    Private Sub FillMembers()

        If esTreeView.SelectedEnumeration Is Nothing Then
            ' Fix the member list to empty
            ListViewMembers.Items.Clear()
        End If

        ListViewMembers.BeginUpdate()

        ListViewMembers.Items.Clear()

        ' If there is a node selected
        If esTreeView.SelectedEnumeration IsNot Nothing Then

            For Each member As IEnumerationMember In esTreeView.SelectedEnumeration.Members
                AddMemberIntoView(member)
            Next

            Me.m_SelectedEnumeration = esTreeView.SelectedEnumeration
        End If

        ListViewMembers.EndUpdate()
    End Sub

    ''' <summary>
    ''' On OK, each slot in the collection that holds the original object, matched by reference, is
    ''' replaced with the editor's member. The list is then re-sorted and rebuilt, which drops the
    ''' list selection.
    ''' </summary>
    Private Sub EditMember(ByVal value As IEnumerationMember)
        If value IsNot Nothing Then
            Using editor As New EnumerationMemberEditor
                editor.EnumerationManager = esTreeView.SelectedEnumerationManager
                editor.Enumeration = esTreeView.SelectedEnumeration
                editor.EnumerationMember = value
                editor.ShowDialog()

                If editor.DialogResult = Windows.Forms.DialogResult.OK Then

                    For i As Integer = 0 To esTreeView.SelectedEnumeration.Members.Count - 1
                        If esTreeView.SelectedEnumeration.Members(i) Is value Then
                            esTreeView.SelectedEnumeration.Members(i) = editor.EnumerationMember
                        End If
                    Next

                    esTreeView.SelectedEnumeration.Members.SortByValue()

                    FillMembers()
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Selects the first list item whose Tag is the given member, matched by reference.
    ''' </summary>
    Private Sub SelectMember(ByVal member As IEnumerationMember, ByVal ensureVisible As Boolean)
        For Each lvi As ListViewItem In ListViewMembers.Items
            If lvi.Tag Is member Then
                lvi.Selected = True
                If ensureVisible Then
                    lvi.EnsureVisible()
                End If

                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Selected items are removed from the last index to the first because each removal shrinks
    ''' SelectedItems.
    ''' </summary>
    Private Sub DeleteMembers()
        ' If there is a member selected
        If DirectCast(ListViewMembers.SelectedItems(0).Tag, IEnumerationMember) IsNot Nothing Then
            For i As Integer = ListViewMembers.SelectedItems.Count - 1 To 0 Step -1
                Dim member As IEnumerationMember = DirectCast(ListViewMembers.SelectedItems(i).Tag, IEnumerationMember)
                esTreeView.SelectedEnumeration.Members.Remove(member)

                ListViewMembers.SelectedItems(i).Remove()
            Next

            'reorganized numeric enumeration member if necessary
            Dim managerNode As IEnumerationManager = DirectCast(esTreeView.SelectedNode.RootNode.Tag, IEnumerationManager)
            If (managerNode.MemberValuesMustBeConsecutive = True) Then
                Dim value As Double = esTreeView.SelectedEnumerationManager.MinValue
                For j As Integer = 0 To ListViewMembers.Items.Count - 1
                    DirectCast(esTreeView.SelectedEnumeration.Members(j), Braretix.Gpl.Model.CustomEnumerations.FixedValueEnumerationMember).NumericValue = value
                    value += 1
                Next
                FillMembers()
            End If
        End If
    End Sub
#End Region

#Region " Import/export "
    ''' <summary>
    ''' A failure to create the default directory is ignored; the dialog then opens at whatever
    ''' location results. Several files can be chosen, and each is loaded, renamed if needed, added
    ''' to the selected node, and copied into the default directory when no file exists for it
    ''' there.
    ''' </summary>
    Private Sub ImportEnumeration()
        Dim enumerationDirectoryNameDefault As String = CustomEnumerationManager.GetCustomEnumDirectoryPath()

        If Not System.IO.Directory.Exists(enumerationDirectoryNameDefault) Then
            Try
                System.IO.Directory.CreateDirectory(enumerationDirectoryNameDefault)
            Catch ex As Exception
                ' Directory cannot be created
            End Try
        End If

        Dim enumerationFileNames() As String

        Using ofdOpen As New System.Windows.Forms.OpenFileDialog
            ofdOpen.Filter = "Enumeration files (*.enum)|*.enum"
            ofdOpen.InitialDirectory = enumerationDirectoryNameDefault
            ofdOpen.Multiselect = True

            If ofdOpen.ShowDialog <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            enumerationFileNames = ofdOpen.FileNames
        End Using

        ' The name clash check uses the root manager of the selected node.
        Dim enumerationManager As IEnumerationManager = DirectCast(esTreeView.SelectedNode.RootNode.Tag, IEnumerationManager)

        For Each enumerationFileName As String In enumerationFileNames
            Dim importedEnumeration As Enumeration = CustomEnumerationManager.LoadEnumFile(enumerationFileName)

            ' Only has an effect on the first file; after an import the node has children.
            If esTreeView.SelectedNode.HasNodes = False Then
                esTreeView.ExpandBranchOfTreeView(esTreeView.SelectedNode)
            End If

            ' On a name clash, both Key and Name are replaced with a new "Enumeration N" name that
            ' is unique among the selected node's children.
            If enumerationManager.GetEnumerationFromName(importedEnumeration.Name) IsNot Nothing Then
                Dim enumerationName As String = GetNewEnumerationName(esTreeView.SelectedNode, "Enumeration ")
                importedEnumeration.Key = enumerationName
                importedEnumeration.Name = enumerationName
            End If

            AddNewEnumeration(importedEnumeration, False)

            If Not CustomEnumerationManager.IsEnumFileExists(importedEnumeration) Then
                ' The copy keeps the file name the user picked.
                importedEnumeration.SaveToXmlFile(IO.Path.Combine(CustomEnumerationManager.GetCustomEnumDirectoryPath(), IO.Path.GetFileName(enumerationFileName)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the selected enumeration as XML to the path chosen in a save dialog. The
    ''' enumeration's name is suggested as the file name, and the default directory is created first
    ''' if possible.
    ''' </summary>
    Private Sub ExportEnumeration()
        Dim enumerationDirectoryNameDefault As String = CustomEnumerationManager.GetCustomEnumDirectoryPath()

        If Not System.IO.Directory.Exists(enumerationDirectoryNameDefault) Then
            Try
                System.IO.Directory.CreateDirectory(enumerationDirectoryNameDefault)
            Catch ex As Exception
                ' Directory cannot be created
            End Try
        End If

        Dim enumerationFileName As String

        Using ofdSave As New System.Windows.Forms.SaveFileDialog
            ofdSave.Filter = "Enumeration files (*.enum)|*.enum"
            ofdSave.InitialDirectory = enumerationDirectoryNameDefault
            ofdSave.FileName = DirectCast(esTreeView.SelectedNode.Tag, Enumeration).Name

            If ofdSave.ShowDialog <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            enumerationFileName = ofdSave.FileName
        End Using

        DirectCast(esTreeView.SelectedNode.Tag, Enumeration).SaveToXmlFile(enumerationFileName)
    End Sub


#End Region


End Class
End Namespace
