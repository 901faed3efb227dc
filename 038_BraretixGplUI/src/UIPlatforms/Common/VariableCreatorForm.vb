' A dialog for naming a new variable or variable group and choosing the folder it goes in. On load
' it builds a tree of the variable manager's groups and hosts it in a hidden drop-down button on
' cboFolder, which the form opens itself on mouse or Alt+Down. Picking a hot-tracked node routes
' through OnSelectedNodeChanged, which updates the combo's text and image and records
' m_SelectedNode. SelectedVariableGroup reads that node. The folder link adds a new group straight
' into the model and the tree. OK validates the name before closing with DialogResult.OK.
Imports Braretix.Shared.Runtime
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Win.Forms
Imports Braretix.Shared.Collections
Imports Infragistics.Win.UltraWinEditors

Namespace UIPlatforms.Common
Public Class VariableCreatorForm

#Region " Fields & Properties "

  ''' <summary>
  ''' Defaults to Variable, so the caption reads "Variable" unless the caller sets VariableGroup
  ''' before the form loads.
  ''' </summary>
  Private m_VariableComponentType As Type = GetType(Variable)
  ''' <summary>
  ''' Hosts m_TreeView as its drop-down. It is never shown or enabled as a button, so the combo's
  ''' handlers are the only way it opens.
  ''' </summary>
  Private m_UnitDropDownButton As DropDownEditorButton
  Private WithEvents m_TreeView As UltraTree
  Private m_VariableManager As VariableManager
  ''' <summary>
  ''' Set only by OnSelectedNodeChanged. The first time is in FillUltraTree, and only when a manager
  ''' was given, so it stays Nothing until load.
  ''' </summary>
  Private m_SelectedNode As UltraTreeNode

  Public Property VariableComponentType() As Type
    Get
      Return m_VariableComponentType
    End Get
    Set(ByVal value As Type)
      m_VariableComponentType = value
    End Set
  End Property

  Public ReadOnly Property VariableComponentText() As String
    Get
      ' The test is type identity, so a subclass of VariableGroup still gets "Variable".
      If Me.VariableComponentType Is GetType(VariableGroup) Then
        Return "Variable Group"
      Else
        Return "Variable"
      End If
    End Get
  End Property

  Public Property VariableName() As String
    Get
      Return Me.txtName.Text
    End Get
    Set(ByVal value As String)
      Me.txtName.Text = value
    End Set
  End Property

  ''' <summary>
  ''' Shares txtName with VariableName, so both properties read and write the same text.
  ''' </summary>
  Public Property VariableGroupName() As String
    Get
      Return Me.txtName.Text
    End Get
    Set(ByVal value As String)
      Me.txtName.Text = value
    End Set
  End Property

  Public ReadOnly Property SelectedVariableGroup() As ITreeNodeContainer(Of IVariableComponent)
    Get
      ' The tag is the VariableManager for the root node and a VariableGroup for any other node
      ' kept in the tree.
      Return m_SelectedNode.Tag
    End Get
  End Property

#End Region

  Public Sub New(ByVal varManager As VariableManager)
    InitializeComponent()
    m_VariableManager = varManager
  End Sub

  Private Sub VariableCreatorForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    Me.Text = String.Format("Add {0}", Me.VariableComponentText)
    CustomizablePropertyManager.InvokeMethod("Window", Me)
    ' The order matters: the tree must exist before FillUltraTree adds nodes and before
    ' BuildUltraDropDownButton assigns it as the drop-down control.
    BuildUltraTree()
    FillUltraTree()
    BuildUltraDropDownButton()
  End Sub

#Region " cboFolder Events "

  ''' <summary>
  ''' A click toggles the hosted tree, closing it if open and otherwise opening it.
  ''' </summary>
  Private Sub cboFolder_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cboFolder.MouseDown
    If m_UnitDropDownButton.IsDroppedDown Then
      Me.cboFolder.CloseEditorButtonDropDowns()
      Exit Sub
    End If
    m_UnitDropDownButton.DropDown()
  End Sub

  Private Sub cboFolder_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboFolder.KeyDown
    If e.KeyCode = Keys.Down AndAlso e.Alt Then
      m_UnitDropDownButton.DropDown()
    End If
  End Sub

  Private Sub cboFolder_BeforeDropDown(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cboFolder.BeforeDropDown
    ' The combo's own list is always suppressed, so only the tree drop-down can appear.
    e.Cancel = True
  End Sub

#End Region

#Region " btn Events "

  Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
    If String.IsNullOrEmpty(Me.txtName.Text) Then
      System.Windows.Forms.MessageBox.Show(String.Format("{0} must have a name.", Me.VariableComponentText), Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Me.errProvider.SetError(Me.txtName, "must have a name")
      Exit Sub
    End If

    Try
      ' Groups are also checked against Variable's naming rule. The dialog stays open on failure,
      ' with the exception text shown on txtName.
      Variable.ValidateVariableName(Me.txtName.Text)
      Me.errProvider.SetError(Me.txtName, String.Empty)
      ' Setting DialogResult closes a form shown with ShowDialog, so no Close call is needed.
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Catch ex As Exception
      System.Windows.Forms.MessageBox.Show(String.Format("{0} name is invalid: {1}", Me.VariableComponentText, ex.Message), Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      errProvider.SetError(Me.txtName, ex.Message)
    End Try
  End Sub

  Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

#End Region

  Private Sub lnkNewFolder_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkNewFolder.LinkClicked
    Dim newFolderName As String = String.Empty
    ' The group is added to the model as soon as the input dialog returns true. Cancelling this
    ' form afterwards leaves the group in place.
    Dim vi = New VariableGroup

    Dim vComponent As IVariableComponent = TryCast(m_SelectedNode.Tag, IVariableComponent)
    Try
      If Global.Braretix.Win.Forms.InputDialog.GetData(Of String)("New Folder", String.Format("Enter the name of the new folder to create in '{0}':", Me.m_SelectedNode.Text), newFolderName, "NewGroup") Then
        vi.Name.Value = newFolderName
        ' A tag that does not cast to IVariableComponent puts the group at the manager's top
        ' level.
        If vComponent Is Nothing Then
          m_VariableManager.ChildNodes.Add(vi)
        Else
          vComponent.ChildNodes.Add(vi)
        End If

        ' try to insert node in the tree
        Dim newTreeNode As New UltraTreeNode()
        newTreeNode.Text = vi.Name.Value
        newTreeNode.LeftImages.Add(GplApplication.GetApplicationImage("Folder"))
        newTreeNode.Tag = vi

        ' The node is appended without the group filter used by InsertVariables, because it is
        ' known to be a VariableGroup.
        Me.m_SelectedNode.Nodes.Add(newTreeNode)
        Me.m_SelectedNode.Selected = False

        ' Makes the new folder the current choice, so SelectedVariableGroup returns it.
        Me.OnSelectedNodeChanged(newTreeNode)
        newTreeNode.Selected = True
        m_TreeView.ActiveNode = newTreeNode
        m_TreeView.HotTrackingNode = newTreeNode
      End If
    Catch ex As ArgumentException
      System.Windows.Forms.MessageBox.Show("Invalid variable group name.", Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

#Region " TreeView "

  Private Sub TreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_TreeView.MouseDown
    ' A right click only moves the visual selection and leaves m_SelectedNode unchanged. Clicking
    ' empty space clears the selection.
    If e.Button = System.Windows.Forms.MouseButtons.Right Then
      Dim nodeFromPoint As UltraTreeNode = m_TreeView.GetNodeFromPoint(e.Location)

      If nodeFromPoint Is Nothing Then
        m_TreeView.SelectedNodes.Clear()
        Exit Sub
      End If

      If Not nodeFromPoint.Selected Then
        m_TreeView.SelectedNodes.Clear()
      End If

      nodeFromPoint.Selected = True
      m_TreeView.ActiveNode = nodeFromPoint
      Exit Sub
    End If

    If e.Button = System.Windows.Forms.MouseButtons.Left Then
      Dim nodeFromPoint As UltraTreeNode = m_TreeView.GetNodeFromPoint(e.Location)

      If Not nodeFromPoint Is Nothing Then
        ' A left click changes the chosen folder only when the node under the pointer is
        ' hot-tracked.
        If nodeFromPoint.IsHotTracking Then
          If Not nodeFromPoint Is Nothing Then
            Me.OnSelectedNodeChanged(nodeFromPoint)
          End If
        End If
      End If
    End If
  End Sub

  Private Sub OnSelectedNodeChanged(ByVal selectedNode As UltraTreeNode)
    ' The root node's tag is not a VariableGroup, so it takes the else branch and shows its own
    ' image and the text "Variables".
    Dim newControl As IVariableComponent = TryCast(selectedNode.Tag, VariableGroup)
    If Not newControl Is Nothing Then
      Me.cboFolder.Appearance.Image = GplApplication.GetApplicationImage("Folder")
      Me.cboFolder.NullText = newControl.Name
    Else
      Me.cboFolder.Appearance.Image = selectedNode.LeftImages(0)
      Me.cboFolder.NullText = selectedNode.Text
    End If
    ' Closing the drop-down here makes a pick from the tree end the drop-down session.
    Me.cboFolder.CloseEditorButtonDropDowns()
    m_SelectedNode = selectedNode
  End Sub

  Private Sub BuildUltraDropDownButton()
    m_UnitDropDownButton = New DropDownEditorButton()
    m_UnitDropDownButton.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.VerticalResize
    m_UnitDropDownButton.Control = m_TreeView
    m_UnitDropDownButton.Enabled = False
    m_UnitDropDownButton.Visible = False
    cboFolder.ButtonsRight.Add(m_UnitDropDownButton)
  End Sub

  Private Sub BuildUltraTree()
    Dim treeOverride = New Infragistics.Win.UltraWinTree.Override()
    m_TreeView = New UltraTree()
    m_TreeView.Dock = DockStyle.Fill
    m_TreeView.HideSelection = False
    m_TreeView.DisplayStyle = Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle.WindowsVista
    m_TreeView.Location = New System.Drawing.Point(0, 0)
    m_TreeView.Name = "treeView"
    treeOverride.SelectionType = Infragistics.Win.UltraWinTree.SelectType.SingleAutoDrag
    treeOverride.Sort = Infragistics.Win.UltraWinTree.SortType.None
    m_TreeView.Override = treeOverride
    m_TreeView.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToLastItem
    ' Matches the combo's width at load. A later resize of the combo does not change it.
    m_TreeView.Width = cboFolder.Width
    m_TreeView.Height = 200
    m_TreeView.TabIndex = 0
  End Sub

#Region " Fill The TreeView with VariableManager "

  Private Sub FillUltraTree()
    If Not m_VariableManager Is Nothing Then

      Dim variableManagerNode As New UltraTreeNode()
      variableManagerNode.LeftImages.Add(GplApplication.GetApplicationImage("CodeLibrary"))
      variableManagerNode.Text = "Variables"
      variableManagerNode.Tag = m_VariableManager
      ' The root becomes the default choice before it is attached to the tree, so OK works without
      ' any pick.
      If m_SelectedNode Is Nothing Then
        Me.OnSelectedNodeChanged(variableManagerNode)
      End If

      m_TreeView.Nodes.AddRange(New UltraTreeNode() {variableManagerNode})
      m_TreeView.Nodes(0).Selected = True
      m_TreeView.ActiveNode = variableManagerNode

      ' The manager's top-level components go under the root node. With no manager the tree stays
      ' empty.
      Me.InsertVariables(m_VariableManager.ChildNodes, variableManagerNode)
    End If
  End Sub

  ''' <summary>
  ''' Each component is attached first, and its children are recursed into before InsertNode decides
  ''' whether to keep it. Only VariableGroup nodes survive, and removing a non-group drops any
  ''' subtree under it. For example, group A holding variable x and group B ends as A with only B
  ''' beneath it.
  ''' </summary>
  Private Sub InsertVariables(ByVal iTreeNodeCollection As ITreeNodeCollection(Of IVariableComponent), ByVal parentNode As UltraTreeNode)
    For Each vComponent As IVariableComponent In iTreeNodeCollection
      Dim newTreeNode As New UltraTreeNode()
      newTreeNode.Tag = vComponent

      If parentNode Is Nothing Then
        m_TreeView.Nodes.AddRange(New UltraTreeNode() {newTreeNode})
      Else
        parentNode.Nodes.AddRange(New UltraTreeNode() {newTreeNode})
      End If

      ' The leaf and non-leaf branches differ only in the recursion. Both apply the same
      ' keep-or-remove test.
      If vComponent.ChildNodes.Count = 0 Then
        If InsertNode(newTreeNode) = False Then
          newTreeNode.Remove()
        End If
      Else
        Me.InsertVariables(vComponent.ChildNodes, newTreeNode)
        If Me.InsertNode(newTreeNode) = False Then
          newTreeNode.Remove()
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Returns True and sets the text and folder image only when the tag is a VariableGroup. Any
  ''' other node keeps blank text and no image.
  ''' </summary>
  Private Function InsertNode(ByVal newNode As UltraTreeNode) As Boolean
    Dim bInsert As Boolean = False

    Dim currentParentGroup = TryCast(newNode.Tag, VariableGroup)

    If Not currentParentGroup Is Nothing Then
      newNode.Text = CType(newNode.Tag, VariableGroup).Name.Value
      newNode.LeftImages.Add(GplApplication.GetApplicationImage("Folder"))
      bInsert = True
    End If

    Return bInsert
  End Function

#End Region

#End Region

End Class
End Namespace
