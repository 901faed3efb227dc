' Base for tree nodes that display an ITreeNodeContainer of logical tree nodes beneath a
' LogicalTreeResource. The constructor puts Add Folder and Add Reference(s) at the top of the
' action list and Remove Unknown References at the end. Each action changes the underlying
' container, and additions go through ChildNodes.Add. Bulk changes are wrapped in the tree
' manager's batch notifications. While a batch is running the sort comparison treats every pair as
' equal; otherwise it puts groups before other items and orders by display name. The sort assumes
' the tree manager is a DisplayableResourceManager.
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Runtime

Public MustInherit Class IPDisplayableLogicalTreeNodeContainer
    Inherits DisplayableObjectGroup
    Implements IDisplayableLogicalTreeObject, IDisplayableObjectSortComparisonProvider, IDisposable

#Region "Private Members"

    Private m_TreeResource As LogicalTreeResource
    ''' <summary>
    ''' Declared WithEvents so the container's events can be handled, and cleared in Dispose.
    ''' </summary>
    Private WithEvents m_TreeNodeContainer As Braretix.Shared.Collections.ITreeNodeContainer(Of ILogicalTreeNode)

#End Region

#Region "Public Properties"

    Public ReadOnly Property TreeResource() As Braretix.Gpl.Model.Configuration.IP.LogicalTreeResource Implements IDisplayableLogicalTreeObject.TreeResource
        Get
            Return m_TreeResource
        End Get
    End Property


    Public ReadOnly Property TreeNodeContainer() As Braretix.Shared.Collections.ITreeNodeContainer(Of ILogicalTreeNode)
        Get
            Return m_TreeNodeContainer
        End Get
    End Property

#End Region

#Region "Constructor And Dispose"

    Public Sub New(ByVal parent As IDisplayableObject, ByVal displayName As String, ByVal treeResource As LogicalTreeResource, ByVal treeNodeContainer As Braretix.Shared.Collections.ITreeNodeContainer(Of ILogicalTreeNode))
        MyBase.New(parent, displayName)
        m_TreeResource = treeResource
        m_TreeNodeContainer = treeNodeContainer
        ' Inserting at indexes 0 and 1 places these two actions ahead of any actions the base
        ' group already added, in this order.
        Actions.Insert(0, New DisplayableObjectAction("NewFolder", "Add Folder", GplApplication.GetApplicationImage("NewFolder"), AddressOf OnNewFolder) With {.BeginGroup = True})
        Actions.Insert(1, New DisplayableObjectAction("NewReference", "Add Reference(s)...", GplApplication.GetApplicationImage("Plus"), AddressOf OnNewReference))
        Actions.Add(New DisplayableObjectAction("RemoveUnknownReferences", "Remove Unknown References", GplApplication.GetApplicationImage("Delete"), AddressOf OnRemoveMissingReferences) With {.BeginGroup = True})
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        m_TreeNodeContainer = Nothing
    End Sub

#End Region

#Region "Protected Methods"

    Protected Overridable Sub OnNewFolder(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        Dim folder As New LogicalTreeFolder
        folder.Name.Value = "New folder"
        ' The folder goes into the model container first. Its displayable counterpart is then
        ' searched for among the children by matching TreeNode.
        m_TreeNodeContainer.ChildNodes.Add(folder)
        Dim displayableFolder As IDisplayableObject = DisplayableObjects.FirstOrDefault(Function(o) TypeOf o Is IPDisplayableLogicalTreeFolder AndAlso CType(o, IPDisplayableLogicalTreeFolder).TreeNode Is folder)
        ' Only when a displayable for the new folder is found is it selected and put into rename
        ' mode. Otherwise the folder is added without either step.
        If Not displayableFolder Is Nothing Then
            TreeManager.RequestSelection(New IDisplayableObject() {displayableFolder})
            TreeManager.NotifyRenameRequested(CType(displayableFolder, DisplayableObject))
        End If
    End Sub

    Protected Overridable Sub OnNewReference(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        Using selectionForm As New BacnetIPResourceSelectionForm
            ' The direct cast requires the tree resource to also be a ResourceUsageInfo, since its
            ' resource manager feeds the selection form.
            selectionForm.ResourceManager = DirectCast(TreeResource, ResourceUsageInfo).ResourceManager
            selectionForm.MultipleSelect = True
            ' Only resource types that the binding helper says can be bound are offered for
            ' selection.
            selectionForm.SelectableTypes.AddRange(TreeResource.ResourceBindingHelper.BindableResourceTypes)
            selectionForm.SelectionCallback = Sub(resources As List(Of ResourceUsageInfo))

                                                  Try
                                                      ' A batch is opened only for more than one resource,
                                                      ' so a single pick updates the tree immediately.
                                                      If resources.Count > 1 Then TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)
                                                      For Each resource In resources
                                                          Dim node As ILogicalTreeNode = LogicalTreeNodeResourceBindingHelper.CreateResourceNode(resource)
                                                          ' Resources for which CreateResourceNode returns
                                                          ' Nothing are skipped silently.
                                                          If Not node Is Nothing Then m_TreeNodeContainer.ChildNodes.Add(node)
                                                      Next
                                                  Finally
                                                      ' The Finally block closes the batch whenever the
                                                      ' manager reports one is open, including when node
                                                      ' creation throws partway through.
                                                      If TreeManager.InBatchUpdate Then TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
                                                  End Try

                                              End Sub
            selectionForm.ShowDialog(Form.ActiveForm)
        End Using
    End Sub

    Protected Overridable Sub OnRemoveMissingReferences(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        If MessageBox.Show("Do you really want to remove all the unknown references from this node?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
            Try
                TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)
                ' All nodes whose resource can no longer be found are removed inside one batch.
                ' This runs only after the user answers Yes.
                TreeResource.ResourceBindingHelper.RemoveNodesWithMissingResourceReferences(TreeNodeContainer)
            Finally
                TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Private so the comparison is reached only through the
    ''' IDisplayableObjectSortComparisonProvider interface.
    ''' </summary>
    Private ReadOnly Property IDisplayableObjectSortComparisonProvider_Comparison() As System.Comparison(Of Braretix.Network.Win.ObjectTree.IDisplayableObject) Implements Braretix.Network.Win.ObjectTree.IDisplayableObjectSortComparisonProvider.Comparison
        Get
            Return New Comparison(Of IDisplayableObject)(AddressOf CompareDisplayableObjects)
        End Get
    End Property

    Protected Overridable Function CompareDisplayableObjects(ByVal obj1 As IDisplayableObject, ByVal obj2 As IDisplayableObject) As Integer
        If TreeManager.InBatchUpdate Then
            ' Returning 0 makes every pair compare equal, so sorting imposes no order while a
            ' batch update is in progress.
            Return 0
        Else
            Return CompareDisplayableTreeNodeObjects(obj1, obj2)
        End If
    End Function

    Protected Overridable Function CompareDisplayableTreeNodeObjects(ByVal obj1 As IDisplayableObject, ByVal obj2 As IDisplayableObject) As Integer
        If (TypeOf obj1 Is DisplayableObjectGroup) <> (TypeOf obj2 Is DisplayableObjectGroup) Then
            ' Boolean comparison ranks True above False, and the sign flip reverses that. For
            ' example, a group against a non-group gives Compare(True, False) = 1, which becomes
            ' -1, so groups come first.
            Return -1 * System.Collections.Comparer.Default.Compare(TypeOf obj1 Is DisplayableObjectGroup, TypeOf obj2 Is DisplayableObjectGroup)
        Else
            Dim c As Integer = System.Collections.Comparer.Default.Compare(obj1.DisplayName, obj2.DisplayName)
            ' Descending order flips only the name comparison, so groups still stay ahead of other
            ' items. The cast throws if the tree manager is not a DisplayableResourceManager.
            If CType(TreeManager, Common.Configuration.ObjectTree.DisplayableResourceManager).SortOrder = SortOrder.Descending Then
                c = c * -1
            End If
            Return c
        End If
    End Function

#End Region

End Class
