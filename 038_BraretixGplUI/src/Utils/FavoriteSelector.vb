' A dialog that lists the current project's favorite groups in a tree, optionally with each
' group's favorites as child nodes, and hands back the item the user picks. The caller sets
' Application and SelectionMode and may preset SelectedObject to highlight an existing group or
' favorite. On OK the chosen node's tag replaces SelectedObject, and on Cancel it becomes Nothing.
' Groups can also be created here and renamed by editing their labels, and both changes go
' straight into the project's favorites. GetFavoriteGroupSelection wraps this whole sequence for
' picking a group only.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Runtime
Imports Infragistics.Win.UltraWinTree

Namespace Utils
Public Class FavoriteSelector

#Region " Fields "

    Private m_Application As GplApplication
    Private m_SelectedObject As Object
    ''' <summary>
    ''' The default lists groups only; FavoriteGroupsAndFavorites adds each group's favorites as
    ''' child nodes.
    ''' </summary>
    Private m_SelectionMode As FavoriteSelectionMode = FavoriteSelectionMode.FavoriteGroupsOnly

#End Region

#Region " Event Handlers "

    Private Sub FavoriteSelector_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Favorites Group Selection"

        ' Application must be set before the form loads, or this line throws a null reference
        ' error.
        For Each group As FavoriteGroup In m_Application.ProjectManager.Project.ResourceManager.Favorites.Groups
            Dim node As UltraTreeNode = Me.utwFavorites.Nodes.Add("", group.Name.Value)
            node.Tag = group
            ' Preselection compares by reference, so SelectedObject must be the same group or
            ' favorite instance held by the project.
            If group Is Me.m_SelectedObject Then
                node.Selected = True
                Me.utwFavorites.ActiveNode = node
            End If

            If m_SelectionMode = FavoriteSelectionMode.FavoriteGroupsAndFavorites Then
                For Each favorite As Favorite In group.Favorites
                    Dim newFavoriteNode As UltraTreeNode = node.Nodes.Add("", favorite.Resource.Name)
                    newFavoriteNode.Tag = favorite

                    If favorite Is Me.m_SelectedObject Then
                        newFavoriteNode.Selected = True
                        Me.utwFavorites.ActiveNode = newFavoriteNode
                    End If
                Next
            End If
        Next

        ' If nothing matched the preset object, the first group is selected so that OK has a
        ' default.
        If Me.utwFavorites.SelectedNodes.Count = 0 Then
            If Me.utwFavorites.Nodes.Count > 0 Then
                Me.utwFavorites.Nodes(0).Selected = True
                Me.utwFavorites.ActiveNode = Me.utwFavorites.Nodes(0)
            End If
        End If

        CustomizablePropertyManager.InvokeMethod("Window", Me)
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Me.utwFavorites.SelectedNodes.Count = 0 Then
            MessageBox.Show("No selection has been made.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' Only the first selected node counts; its tag is a FavoriteGroup or, in the combined
        ' mode, possibly a Favorite.
        m_SelectedObject = Me.utwFavorites.SelectedNodes(0).Tag

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        m_SelectedObject = Nothing
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnCreateGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateGroup.Click
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim newGroup As New FavoriteGroup
            ' The group joins the project at once, before it is named, and it stays there even if
            ' the dialog is later cancelled.
            Application.ProjectManager.Project.ResourceManager.Favorites.Groups.Add(newGroup)

            Dim node As UltraTreeNode = Me.utwFavorites.Nodes.Add("", newGroup.Name.Value)
            node.Tag = newGroup
            Me.utwFavorites.ActiveNode = node
            node.Selected = True
            ' This opens the label for editing; the new name is stored by the AfterLabelEdit
            ' handler.
            node.BeginEdit()
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub utwFavorites_AfterLabelEdit(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles utwFavorites.AfterLabelEdit
        If TypeOf e.TreeNode.Tag Is FavoriteGroup Then
            Try
                ' Only group nodes are renamed; if the name is rejected, the error is shown and
                ' the label reverts to the group's current name.
                DirectCast(e.TreeNode.Tag, FavoriteGroup).Name.Value = e.TreeNode.Text
            Catch ex As Exception
                MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.TreeNode.Text = DirectCast(e.TreeNode.Tag, FavoriteGroup).Name.Value
            End Try
        End If
    End Sub

    Private Sub utwFavorites_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles utwFavorites.MouseDoubleClick
        If Me.utwFavorites.GetNodeFromPoint(e.Location) IsNot Nothing Then
            ' A double-click accepts only when it lands on a node and exactly one node is
            ' selected.
            If utwFavorites.SelectedNodes.Count = 1 Then
                OK_Button.PerformClick()
            End If
        End If
    End Sub

#End Region

#Region " Public Properties "

    Public Property Application() As GplApplication
        Get
            Return Me.m_Application
        End Get
        Set(ByVal value As GplApplication)
            Me.m_Application = value
        End Set
    End Property

    Public Property SelectedObject() As Object
        Get
            Return Me.m_SelectedObject
        End Get
        Set(ByVal value As Object)
            Me.m_SelectedObject = value
        End Set
    End Property

    Public Property SelectionMode() As FavoriteSelectionMode
        Get
            Return Me.m_SelectionMode
        End Get
        Set(ByVal value As FavoriteSelectionMode)
            Me.m_SelectionMode = value
        End Set
    End Property

#End Region

#Region " Shared Methods "

    ''' <summary>
    ''' Show a dialog where the user will chooose a group of favorites
    ''' </summary>
    Public Shared Function GetFavoriteGroupSelection(ByVal application As GplApplication) As FavoriteGroup
        Using selector As New FavoriteSelector
            selector.Application = application
            selector.SelectionMode = FavoriteSelectionMode.FavoriteGroupsOnly
            selector.ShowDialog()
            ' In group-only mode every tag is a FavoriteGroup, so the cast holds; a cancelled
            ' dialog yields Nothing.
            Return DirectCast(selector.SelectedObject, FavoriteGroup)
        End Using
    End Function

#End Region

End Class
End Namespace
