' Presents a LogicalTreeFolder as a displayable tree object with rename, delete, cut, copy and
' paste actions. The constructor inserts these actions into the inherited action list, and each
' handler works on the wrapped folder. Cut and paste are wrapped in TreeManager batch-update
' notifications. Name changes go both ways: Rename writes the folder's Name property, and the
' folder's PropertyChanged event keeps the display name in step.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Commands

Public Class IPDisplayableLogicalTreeFolder
	Inherits IPDisplayableLogicalTreeNodeContainer

	''' <summary>
	''' Declared WithEvents so OnTreeNodePropertyChanged receives the folder's property changes.
	''' </summary>
	Private WithEvents m_TreeNode As LogicalTreeFolder

	''' <summary>
	''' Remove reference to tree node:
	''' </summary>
	''' <remarks></remarks>
	Public Overrides Sub Dispose()
		' Setting the WithEvents field to Nothing unhooks the PropertyChanged handler before base
		' disposal.
		m_TreeNode = Nothing

		MyBase.Dispose()
	End Sub

	''' <summary>
	''' Return reference to tree node:
	''' </summary>
	Public ReadOnly Property TreeNode() As LogicalTreeFolder
		Get
			Return m_TreeNode
		End Get
	End Property

	''' <summary>
	''' Constructor:
	''' </summary>
	''' <param name="parent"></param>
	''' <param name="treeResource"></param>
	Public Sub New(ByVal parent As IDisplayableObject, ByVal treeResource As LogicalTreeResource, ByVal treeNode As LogicalTreeFolder)
		MyBase.New(parent, treeNode.Name.Value, treeResource, treeNode)

		m_TreeNode = treeNode

		AllowRename = True

		' Setup the rename action:
		Actions(2).BeginGroup = True

		' Actions(2) above requires the base list to hold at least three actions; Delete goes
		' right after it at index 3.
		Actions.Insert(3, New DisplayableObjectAction("Delete", "Delete", GplApplication.GetApplicationImage("Delete"), AddressOf OnDelete))

		' Cut, Copy and Paste take indices 4 to 6 after Delete, with Cut starting a new menu
		' group.
		Actions.InsertRange(4, {New DisplayableObjectAction("Cut", "Cut", GplApplication.GetApplicationImage("Cut"), AddressOf OnCut) With {.BeginGroup = True}, New DisplayableObjectAction("Copy", "Copy", GplApplication.GetApplicationImage("Copy"), AddressOf OnCopy), New DisplayableObjectAction("Paste", "Paste", GplApplication.GetApplicationImage("Paste"), AddressOf OnPaste)})

	End Sub

	Private Sub OnDelete(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		'We ask the user confirmation that he wants really to delete
		'the current node, only if there is point mapped bellow this folder
		'Otherwise no confirmation is asked
		If TreeNode.ChildNodes.Count = 0 OrElse MessageBox.Show("Do you really want to remove this node from the tree?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

			'Suppression
			Dim parentObject As IDisplayableObject = obj.Parent
			' The parent was read before Remove so selection can move to it afterwards.
			m_TreeNode.Remove()

			'Suppression de la sélection
			If parentObject IsNot Nothing Then
				TreeManager.RequestSelection(New IDisplayableObject() {parentObject})
			End If

		End If
	End Sub

	''' <inheritdoc />
	Protected Overrides Sub OnRename(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		MyBase.OnRename(action, obj)

		' After the base rename handling, this folder is selected again.
		TreeManager.RequestSelection(New IDisplayableObject() {Me})
	End Sub

	''' <inheritdoc />
	Public Overrides Sub Rename(ByVal newName As String)
		' The displayed name follows through OnTreeNodePropertyChanged when the Name property
		' reports a changed value.
		m_TreeNode.Name.Value = newName
	End Sub

	''' <summary>
	''' Cut is a copy followed by removal inside one batch update, so the tree sees a single batch.
	''' </summary>
	Private Sub OnCut(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		Try
			TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)

			OnCopy(action, obj)
			TreeNode.Remove()
		Finally
			' Finished is sent only while a batch is open, so an exception from copy or removal
			' still closes the batch.
			If TreeManager.InBatchUpdate Then
				TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
			End If
		End Try
	End Sub

	''' <summary>
	''' The folder is wrapped in a placeholder holding one node, the same node-list format that
	''' OnPaste reads back.
	''' </summary>
	Private Sub OnCopy(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		Dim placeholder As New LogicalTreeNodeCopyPlaceHolder()
		placeholder.Nodes.Add(TreeNode)
		LogicalTreeNodeClipboardHelper.ToClipboard(placeholder)
	End Sub

	Private Sub OnPaste(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
		If LogicalTreeNodeClipboardHelper.InClipboard() Then
			Dim placeholder As LogicalTreeNodeCopyPlaceHolder = LogicalTreeNodeClipboardHelper.FromClipboard()

			If placeholder IsNot Nothing Then
				Try
					TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)

					' Each pasted node is added as a child of this folder in placeholder order; an
					' empty placeholder only opens and closes a batch.
					For Each n As ILogicalTreeNode In placeholder.Nodes
						TreeNode.ChildNodes.Add(n)
					Next
				Finally
					If TreeManager.InBatchUpdate Then
						TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
					End If
				End Try
			End If
		End If
	End Sub

	''' Propagate tree node propery changes:
	Private Sub OnTreeNodePropertyChanged(ByVal sender As Object, ByVal e As [Shared].Properties.PropertyValueChangedEventArgs) Handles m_TreeNode.PropertyChanged
		' Only Name changes whose old and new values differ update the display name; other
		' properties are ignored.
		If e.RootEvent.Property Is m_TreeNode.Name Then
			' Sync name change:
			If Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
				SetDisplayName(m_TreeNode.Name.Value)
			End If
		End If
	End Sub

End Class
