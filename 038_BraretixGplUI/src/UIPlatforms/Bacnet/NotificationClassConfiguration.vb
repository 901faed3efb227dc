' Lists the current project's BACnet notification class resources in a tree and lets the user
' rename them and manage each one's recipients (destinations) in a grid. Selecting a single tree
' node makes its resource current: it is bound to the property editor and its destinations fill
' the grid, and the recipient add, edit and delete handlers then work on that resource. OK saves
' every notification class resource, marks the project changed when one had pending changes, and
' sends the configuration to the device. Cancel calls Cancel on every one. The Application
' property must be set before the form loads, because loading reads the platform and project from
' it.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Win.Controls
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.Bacnet

Namespace UIPlatforms.Bacnet
Public Class NotificationClassConfiguration
    ''' <summary>
    ''' Set by the caller through the Application property. The Load, OK, Cancel and name-check code
    ''' all reach the project and device platform through it, so it must not be Nothing once the
    ''' form is shown.
    ''' </summary>
    Private m_Application As GplApplication
    ''' <summary>
    ''' Resource of the last single-node selection in the tree. It stays Nothing until a node is
    ''' selected, and adding a recipient does nothing while it is Nothing.
    ''' </summary>
    Private m_CurrentNotificationResource As BacnetNotificationClassResource

    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    ''' <summary>
    ''' The tree is filled before the images are customized. Selecting the first node waits for the
    ''' Shown event, once the tree exists.
    ''' </summary>
    Private Sub NotificationClassConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Set the help file namespace
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        InitializeView()
        UpdateImages()
    End Sub

    ''' <summary>
    ''' For the Rename tool, the Edit column and the Delete column, a customized image replaces the
    ''' current one only when one exists for that key. The replaced bitmaps are collected and
    ''' disposed together, only after every new image has been assigned.
    ''' </summary>
    Private Sub UpdateImages()
        Dim imagesToDispose As List(Of Bitmap) = New List(Of Bitmap)

        'Update context menu images.
        Dim tool As Infragistics.Win.UltraWinToolbars.ToolBase = Me.utmMain.Tools("Rename")
        If CustomizablePropertyManager.Exists(Me.GetType(), "Rename") Then
            If Not tool.SharedProps.AppearancesSmall.Appearance.Image Is Nothing Then
                imagesToDispose.Add(DirectCast(tool.SharedProps.AppearancesSmall.Appearance.Image, Bitmap))
            End If
            tool.SharedProps.AppearancesSmall.Appearance.Image = CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "Rename")
        End If

        'Update grid images
        If CustomizablePropertyManager.Exists(Me.GetType(), "Edit") Then
            If Not Me.Edit.Image Is Nothing Then
                imagesToDispose.Add(DirectCast(Me.Edit.Image, Bitmap))
            End If
            Edit.Image = CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "Edit")
        End If

        If CustomizablePropertyManager.Exists(Me.GetType(), "Delete") Then
            If Not Delete.Image Is Nothing Then
                imagesToDispose.Add(DirectCast(Delete.Image, Bitmap))
            End If
            Delete.Image = CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "Delete")
        End If

        'Dispose already used images
        CustomizablePropertyManager.DisposeImages(imagesToDispose.ToArray())

        'Customize window properties
        CustomizablePropertyManager.InvokeMethod("Window", Me)
    End Sub

    Private Sub InitializeView()
        ' The cast to BacnetPlatform throws if the application's device platform is of another
        ' type. Each returned resource becomes one tree node, sorted by name.
        Dim notificationResources As List(Of BacnetNotificationClassResource) = CType(Application.DevicePlatform, BacnetPlatform).GetNotificationObjectResources(Application.ProjectManager.Project.ResourceManager)

        For Each notificationResource As BacnetNotificationClassResource In notificationResources
            AddNotificationClassToView(notificationResource)
        Next
    End Sub

    ''' <summary>
    ''' Setting Selected on the first node raises AfterSelect, which binds that resource and fills
    ''' the recipient grid. With an empty tree nothing is bound.
    ''' </summary>
    Private Sub NotificationClassConfiguration_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If utvNotificationClass.Nodes.Count > 0 Then
            utvNotificationClass.Focus()
            utvNotificationClass.Nodes(0).Selected = True
        End If
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        'Save the notification class configuration
        If Not Me.ogbClassConfiguration.IsInError Then
            ' Every item returned is cast to BacnetNotificationClassResource by the For Each, so
            ' the list must hold only that type. All of them are processed, not only the one
            ' shown.
            Dim notificationResources As List(Of ResourceUsageInfo) = Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetNotificationClassResource), True)
            For Each resourceusage As BacnetNotificationClassResource In notificationResources
                ' Read before Save, so the project-changed notice depends on the state the
                ' resource had before saving.
                Dim hasChanged As Boolean = resourceusage.HasChanged()

                Try
                    Me.Cursor = Cursors.WaitCursor
                    resourceusage.Save()
                    'Mark the project dirty
                    If hasChanged Then
                        m_Application.ProjectManager.Project.NotifyProjectChanged()
                    End If
                    ' Called for each resource whether it changed or not. An exception from Save
                    ' or from this call is logged, and the loop moves on to the next resource.
                    resourceusage.ConfigureDeviceAsync(Application.DevicePlatform)
                Catch ex As Exception
                    ErrorManager.LogError(ex, "Unable to send the configuration data to the device. The error was: ")

                Finally
                    ' The wait cursor is restored after each resource, including when an exception
                    ' was logged.
                    Me.Cursor = Cursors.Default
                End Try
            Next

            'this dialogBox is modal. We have to set the DialogResult to make the window disappear
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        ' Cancel is called on each notification class resource, not only the selected one, before
        ' the dialog closes with a Cancel result.
        Dim notificationResources As List(Of ResourceUsageInfo) = Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetNotificationClassResource), True)
        For Each resourceusage As BacnetNotificationClassResource In notificationResources
            resourceusage.Cancel()
        Next

        'this dialogBox is modal. We have to set the DialogResult to make the window disappear
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub utvNotificationClass_AfterSelect(sender As Object, e As Infragistics.Win.UltraWinTree.SelectEventArgs) Handles utvNotificationClass.AfterSelect
        ' Only a single-node selection rebinds. An empty or multi-node selection leaves the
        ' previous resource bound and the grid unchanged.
        If e.NewSelections.Count = 1 Then
            m_CurrentNotificationResource = CType(e.NewSelections(0).Tag, BacnetNotificationClassResource)
            ' Layout stays suspended while the editor is rebound and the grid is rebuilt, and
            ' resumes once after the last row is added.
            LayoutLogic.SuspendLayout(Me)
            ogbClassConfiguration.ObjectToBind = m_CurrentNotificationResource

            dgvRecipient.Rows.Clear()

            For Each destination As BacnetDestinationProperty In m_CurrentNotificationResource.Destinations.Elements
                dgvRecipient.Rows.Add(destination.DestinationName.Value)
                ' The row's Tag keeps its destination, so the edit, delete and rename handlers
                ' find the model object from the row index alone.
                dgvRecipient.Rows(dgvRecipient.Rows.Count - 1).Tag = destination
            Next

            LayoutLogic.ResumeLayout(Me)
        End If
    End Sub

    Private Sub utvNotificationClass_MouseDown(sender As Object, e As MouseEventArgs) Handles utvNotificationClass.MouseDown
        Dim node As Infragistics.Win.UltraWinTree.UltraTreeNode = utvNotificationClass.GetNodeFromPoint(e.Location)

        ' A right-click on empty space clears the selection, so BeforeToolDropdown then cancels
        ' the context menu. A click on an unselected node selects only that node, while a click on
        ' an already selected node keeps a multi-selection.
        If node Is Nothing AndAlso e.Button = Windows.Forms.MouseButtons.Right Then
            ' Unselect all.
            utvNotificationClass.SelectedNodes.Clear()
        ElseIf (Not node Is Nothing) AndAlso Not (utvNotificationClass.SelectedNodes.Contains(node)) Then
            'Select clicked node.
            utvNotificationClass.SelectedNodes.Clear()
            node.Selected = True
        End If
    End Sub

    Private Sub utmMain_BeforeToolDropdown(sender As Object, e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles utmMain.BeforeToolDropdown
        ' Cancelling the dropdown suppresses the context menu entirely when no node is selected.
        If utvNotificationClass.SelectedNodes.Count = 0 Then
            e.Cancel = True
        Else
            ActivateOrDeactivateCommands()
        End If
    End Sub

    Private Sub ActivateOrDeactivateCommands()
        ' Rename is shown only when exactly one node is selected.
        Dim singleItemSelected = utvNotificationClass.SelectedNodes.Count = 1

        utmMain.Tools("Rename").SharedProps.Visible = singleItemSelected
    End Sub

    Private Sub utmMain_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmMain.ToolClick
        Dim buttonKey As String = e.Tool.Key

        If buttonKey = "Rename" Then
            If utvNotificationClass.SelectedNodes.Count > 0 Then
                ' Starts label editing on the first selected node. Validation and the actual
                ' rename happen in AfterLabelEdit.
                utvNotificationClass.SelectedNodes(0).BeginEdit()
            End If
        End If
    End Sub

    Private Sub utvNotificationClass_AfterLabelEdit(sender As Object, e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles utvNotificationClass.AfterLabelEdit
        ' Nodes without a resource in their Tag are ignored.
        If Not e.TreeNode.Tag Is Nothing Then
            Dim resource As BacnetNotificationClassResource = CType(e.TreeNode.Tag, BacnetNotificationClassResource)

            ' An empty label is rejected with a message, and the node text is reverted to the
            ' resource's current name.
            If String.IsNullOrEmpty(e.TreeNode.Text) Then
                MessageBox.Show("The object name cannot be empty.", CStr(ApplicationInformation.ApplicationName), MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.TreeNode.Text = resource.Name
            ElseIf Not String.Equals(e.TreeNode.Text, resource.Name, StringComparison.Ordinal) Then
                ' A case-only change, for example "NC1" to "nc1", skips the duplicate check.
                ' IsNameAlreadyInUse ignores case and would match the resource being renamed. Any
                ' other new name is checked against all notification class resources.
                If Not String.Equals(e.TreeNode.Text, resource.Name, StringComparison.InvariantCultureIgnoreCase) AndAlso IsNameAlreadyInUse(e.TreeNode.Text) Then
                    MessageBox.Show(String.Format("The object name '{0}' is already in use.", e.TreeNode.Text), CStr(ApplicationInformation.ApplicationName), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    e.TreeNode.Text = resource.Name
                Else
                    ' The new name is written to ObjectName, and the sibling nodes are re-sorted
                    ' so the tree stays alphabetical.
                    resource.ObjectName.Value = e.TreeNode.Text
                    SortTreeNodeCollection(e.TreeNode, Infragistics.Win.UltraWinTree.SortType.Ascending)
                End If
            End If
        End If
    End Sub

    Private Sub lnklAddRecipient_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnklAddRecipient.LinkClicked
        If m_CurrentNotificationResource Is Nothing Then
            Return
        End If

        ' With a maximum of 3 and 3 destinations already present, the user is warned and no
        ' destination is created.
        If m_CurrentNotificationResource.Destinations.Elements.Count >= m_CurrentNotificationResource.Destinations.MaximumNumberOfElements Then
            MessageBox.Show(String.Format("The maximum number of recipients for this object has been reached."), _
                            CStr(ApplicationInformation.ApplicationName), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            ' The destination gets the first free "Destination n" name, which is also used as its
            ' initial DestinationName. It is added to the resource only if the configuration
            ' dialog returns OK.
            Dim newDestination As New BacnetDestinationProperty(m_CurrentNotificationResource, GetNextAvailableDestinationName())
            newDestination.DestinationName.Value = newDestination.Name

            Using destinationConfiguration = New DestinationConfiguration()
                destinationConfiguration.Application = Application
                destinationConfiguration.Destination = newDestination
                destinationConfiguration.ShowDialog()

                If destinationConfiguration.DialogResult = Windows.Forms.DialogResult.OK Then
                    m_CurrentNotificationResource.Destinations.AddElement(newDestination)

                    dgvRecipient.Rows.Add(newDestination.Name)
                    dgvRecipient.Rows(dgvRecipient.Rows.Count - 1).Tag = newDestination
                End If
            End Using
        End If
    End Sub

    Private Sub dgvRecipient_CellMouseEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvRecipient.CellMouseEnter
        ' A row or column index of -1 means a header cell, which keeps whatever cursor was set
        ' last.
        If e.RowIndex <> -1 AndAlso e.ColumnIndex <> -1 Then
            If dgvRecipient.Columns(e.ColumnIndex).Name = "Edit" OrElse _
               dgvRecipient.Columns(e.ColumnIndex).Name = "Delete" Then
                dgvRecipient.Cursor = Cursors.Hand
            Else
                dgvRecipient.Cursor = Cursors.Default
            End If
        End If
    End Sub

    Private Sub dgvRecipient_CellMouseLeave(sender As Object, e As DataGridViewCellEventArgs) Handles dgvRecipient.CellMouseLeave
        dgvRecipient.Cursor = Cursors.Default
    End Sub

    Private Sub dgvRecipient_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvRecipient.CellClick
        If e.RowIndex <> -1 AndAlso e.ColumnIndex <> -1 Then
            ' The dialog edits the destination object stored in the row's Tag directly, and its
            ' dialog result is not examined here.
            If dgvRecipient.Columns(e.ColumnIndex).Name = "Edit" Then
                Using destinationConfiguration = New DestinationConfiguration()
                    destinationConfiguration.Application = Application
                    destinationConfiguration.Destination = CType(dgvRecipient.Rows(e.RowIndex).Tag, BacnetDestinationProperty)
                    destinationConfiguration.ShowDialog()
                End Using
            ElseIf dgvRecipient.Columns(e.ColumnIndex).Name = "Delete" Then
                ' No is the default button, so pressing Enter does not delete.
                Dim answer As DialogResult = MessageBox.Show("You are about to delete the selected destination." & Environment.NewLine & "Do you want to continue?", _
                                                             CStr(ApplicationInformation.ApplicationName), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)


                If answer = DialogResult.Yes Then
                    Dim CurrentDestination As BacnetDestinationProperty = CType(dgvRecipient.Rows(e.RowIndex).Tag, BacnetDestinationProperty)
                    ' The destination is taken from the row's Tag and removed from the model
                    ' first. The row is removed afterwards, which keeps the grid rows in the same
                    ' order as the remaining destinations.
                    m_CurrentNotificationResource.Destinations.RemoveElement(CurrentDestination)

                    dgvRecipient.Rows.RemoveAt(e.RowIndex)
                End If
            End If
        End If
    End Sub

    Private Sub dgvRecipient_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles dgvRecipient.CellBeginEdit
        If e.RowIndex <> -1 AndAlso e.ColumnIndex <> -1 Then
            'Backup the current value before editing the cell
            dgvRecipient.CurrentCell.Tag = dgvRecipient.CurrentCell.Value
        End If
    End Sub

    Private Sub dgvRecipient_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgvRecipient.CellEndEdit
        If e.RowIndex <> -1 AndAlso e.ColumnIndex <> -1 Then
            Dim newValue As String = CStr(dgvRecipient.CurrentCell.Value)

            ' A non-empty value is written to the destination's DestinationName. An empty value
            ' restores the backed-up text, so a name cannot be cleared through the grid.
            If Not String.IsNullOrEmpty(newValue) Then
                Dim CurrentDestination As BacnetDestinationProperty = CType(dgvRecipient.Rows(e.RowIndex).Tag, BacnetDestinationProperty)
                CurrentDestination.DestinationName.Value = newValue
            Else
                dgvRecipient.CurrentCell.Value = dgvRecipient.CurrentCell.Tag
            End If
        End If
    End Sub

    Private Sub AddNotificationClassToView(resource As BacnetNotificationClassResource)
        Dim resourceNode As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        ' The Tag holds the resource, which AfterSelect and AfterLabelEdit cast back from the
        ' node.
        resourceNode.Tag = resource
        resourceNode.Text = resource.Name
        utvNotificationClass.Nodes.Add(resourceNode)

        ' Sorting after each add keeps the nodes in ascending order as InitializeView adds them
        ' one at a time.
        SortTreeNodeCollection(resourceNode, Infragistics.Win.UltraWinTree.SortType.Ascending)
    End Sub

    Private Function IsNameAlreadyInUse(newName As String) As Boolean
        Dim notificationResources As List(Of ResourceUsageInfo) = Application.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetNotificationClassResource), True)
        For Each resource As BacnetNotificationClassResource In notificationResources
            ' Invariant, case-insensitive match against every notification class resource,
            ' including the one being renamed.
            If String.Equals(resource.Name, newName, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' BeginUpdate and EndUpdate wrap the sort so the tree repaints once. BringIntoView keeps the
    ''' node visible at its new position.
    ''' </summary>
    Private Sub SortTreeNodeCollection(node As Infragistics.Win.UltraWinTree.UltraTreeNode, sort As Infragistics.Win.UltraWinTree.SortType)
        utvNotificationClass.BeginUpdate()
        node.ParentNodesCollection.Override.Sort = sort
        utvNotificationClass.RefreshSort(node.ParentNodesCollection)
        node.BringIntoView()
        utvNotificationClass.EndUpdate()
    End Sub

    Private Function GetNextAvailableDestinationName() As String
        ' Tries "Destination 1" up to "Destination N", where N is the maximum number of elements,
        ' and returns the first name not used by an existing destination's Name. With "Destination
        ' 1" and "Destination 3" present, it returns "Destination 2".
        For destinationIndex As Integer = 1 To m_CurrentNotificationResource.Destinations.MaximumNumberOfElements
            Dim destinationNameAlreadyUsed As Boolean = False

            For Each destination As BacnetDestinationProperty In m_CurrentNotificationResource.Destinations.Elements
                If destination.Name = String.Format("Destination {0}", destinationIndex) Then
                    destinationNameAlreadyUsed = True
                    Exit For
                End If
            Next

            If Not destinationNameAlreadyUsed Then
                Return String.Format("Destination {0}", destinationIndex)
            End If
        Next

        ' Reached only when every name from 1 to the maximum is already taken.
        Return Nothing
    End Function
End Class
End Namespace
