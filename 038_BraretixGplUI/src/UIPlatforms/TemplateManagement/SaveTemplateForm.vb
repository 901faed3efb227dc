' A dialog that asks for a template name and a destination folder, then exposes the resulting
' TemplateFile to the caller once it closes with DialogResult OK. On load it builds an UltraTree
' of the template library's subdirectories and hosts that tree as the drop-down of the cboFolder
' editor, whose own list is always cancelled. Left-clicking a tree node goes through
' OnSelectedNodeChanged, which stores the node in m_SelectedNode; that node's Tag is the folder
' that TemplateFolder returns. The OK handler validates the name, builds the file from folder and
' name, and asks before replacing an existing template. The new-folder link only adds a tree node
' under the current selection.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Forms
Imports System.ComponentModel
Imports System.IO
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinEditors

Namespace UIPlatforms.TemplateManagement

    Public Class SaveTemplateForm

#Region "#Controls"

        ''' <summary>
        ''' Track mouse click to expand the combobox dropdown.
        ''' </summary>
        Private m_UnitDropDownButton As DropDownEditorButton

        ''' <summary>
        ''' Created in BuildUltraTree rather than by the designer; because it is declared
        ''' WithEvents, TreeView_MouseDown is attached when the field is assigned there.
        ''' </summary>
        Private WithEvents m_TreeView As UltraTree
        ''' <summary>
        ''' Nothing until FillUltraTree runs during Load, so TemplateFolder,
        ''' lnkNewFolder_LinkClicked and CreateFolderNode all rely on the form having loaded.
        ''' </summary>
        Private m_SelectedNode As UltraTreeNode

#End Region

#Region "#Properties"

        Private m_TemplateManager As Model.Configuration.TemplateFileManager
        Private m_TemplateFile As TemplateFile
        Private m_CustomFormTitle As String = String.Empty

#End Region

#Region "#Protected Properties"

        Public ReadOnly Property TemplateManager() As Model.Configuration.TemplateFileManager
            Get
                Return m_TemplateManager
            End Get
        End Property

        Public Property TemplateName() As String
            Get
                Return txtName.Text
            End Get
            Set(ByVal value As String)
                txtName.Text = value
            End Set
        End Property

        Private ReadOnly Property TemplateFolder() As String
            Get
                ' The Tag is the library path for the root node, GetTemplateRelativePath's result
                ' for scanned folders, or the parent Tag combined with the name for folders added
                ' through the link.
                Return CStr(m_SelectedNode.Tag)
            End Get
        End Property

        Public ReadOnly Property TemplateFile() As Model.Configuration.TemplateFile
            Get
                Return m_TemplateFile
            End Get
        End Property

        Public Property CustomFormTitle() As String
            Get
                Return m_CustomFormTitle
            End Get
            Set(ByVal value As String)
                m_CustomFormTitle = value
            End Set
        End Property

#End Region

#Region "#Constructors"

        ''' <summary>
        ''' The manager is read during Load for the title, library name, path and folder scan, so it
        ''' must be set before the form is shown.
        ''' </summary>
        Public Sub New(ByVal manager As Model.Configuration.TemplateFileManager)

            ' Cet appel est requis par le concepteur.
            InitializeComponent()

            ' Ajoutez toutes initialisations après l'appel InitializeComponent().
            m_TemplateManager = manager

        End Sub

#End Region

#Region "#Protected Methods"

        ''' <summary>
        ''' Order matters: the tree must exist before it is filled, and before the drop-down button
        ''' is built, because the button's Control is m_TreeView.
        ''' </summary>
        Protected Overridable Sub SaveTemplateForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

            If String.IsNullOrEmpty(CustomFormTitle) Then
                Me.Text = String.Format("Save {0} template", TemplateManager.TemplateName)
            Else
                Me.Text = CustomFormTitle
            End If

            BuildUltraTree()
            FillUltraTree()

            BuildUltraDropDownButton()

            CustomizablePropertyManager.InvokeMethod("Window", Me)
        End Sub


        ''' <summary>
        ''' Clicking anywhere on the combo toggles the tree drop-down, so the user never has to hit
        ''' the hidden button.
        ''' </summary>
        Private Sub cboFolder_MouseDown(sender As Object, e As MouseEventArgs) Handles cboFolder.MouseDown
            If m_UnitDropDownButton.IsDroppedDown Then
                Me.cboFolder.CloseEditorButtonDropDowns()
            Else
                m_UnitDropDownButton.DropDown()
            End If
        End Sub

        Private Sub cboFolder_KeyDown(sender As Object, e As KeyEventArgs) Handles cboFolder.KeyDown
            ' Alt+Down is the keyboard route to the same tree drop-down.
            If e.KeyCode = Keys.Down AndAlso e.Alt Then
                m_UnitDropDownButton.DropDown()
            End If
        End Sub

        ''' <summary>
        ''' Cancelling the editor's own list leaves the tree as the only drop-down content.
        ''' </summary>
        Private Sub cboFolder_BeforeDropDown(sender As Object, e As CancelEventArgs) Handles cboFolder.BeforeDropDown
            e.Cancel = True
        End Sub

        ''' <summary>
        ''' DialogResult is set to OK only on success. A "No" answer or any exception leaves the
        ''' form open with the message shown beside the name box.
        ''' </summary>
        Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

            Try

                TemplateManager.ValidateTemplateName(Me.TemplateName)

                ' For example, a folder Tag of "Reports" and a name "Monthly" give the path
                ' "Reports\Monthly".
                Dim templateFile As TemplateFile = TemplateManager.CreateTemplate(Path.Combine(Me.TemplateFolder, Me.TemplateName))

                If templateFile.IsTemplateExists() Then

                    Dim replace As String = "Do you want to replace it?"
                    Dim errorMessage As String = $"Template '{TemplateName}' already exists"

                    Dim dialogResult As DialogResult = MessageBox.Show($"{errorMessage}{Environment.NewLine}{replace}", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If dialogResult = Windows.Forms.DialogResult.Yes Then
                        m_TemplateFile = templateFile
                        ' Clears any error left by an earlier failed attempt before the dialog
                        ' closes.
                        errProvider.SetError(Me.txtName, String.Empty)

                        Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Else
                        errProvider.SetError(Me.txtName, errorMessage)
                    End If
                Else
                    m_TemplateFile = templateFile
                    errProvider.SetError(Me.txtName, String.Empty)

                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                End If

            Catch ex As Exception
                ' Catches every exception, including validation failures from
                ' ValidateTemplateName, and shows the message both in a box and on the error
                ' provider.
                MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                errProvider.SetError(Me.txtName, ex.Message)
            End Try

        End Sub

        Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

        ''' <summary>
        ''' Adds a child folder node under the current folder and makes it the new save folder.
        ''' </summary>
        Private Sub lnkNewFolder_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkNewFolder.LinkClicked

            Dim folderName As String = "New Folder"

            Try

                ' folderName is both the suggested text and the variable that receives the answer;
                ' if GetData returns False, nothing changes.
                If InputDialog.GetData(Of String)(folderName, String.Format("Enter the name of the new folder to create in '{0}':", m_SelectedNode.Text), folderName, folderName) Then

                    ' Intersect yields the distinct characters the name shares with the invalid
                    ' file-name set. This set includes path separators, so a nested name such as
                    ' "a\b" is rejected as well.
                    Dim invalidCharacters As IEnumerable(Of Char) = folderName.Intersect(Path.GetInvalidFileNameChars())
                    If invalidCharacters.Any() Then
                        Throw New ArgumentException($"Invalid folder name: {folderName}")
                    End If

                    ' Reuses an existing child whose Text matches exactly, with an ordinal,
                    ' case-sensitive comparison, so repeating a name does not add a duplicate
                    ' node.
                    Dim node As UltraTreeNode = GetFolderNode(folderName, m_SelectedNode)

                    ' The old node is deselected first so only the new node shows as selected
                    ' under single selection.
                    m_SelectedNode.Selected = False
                    OnSelectedNodeChanged(node)
                    node.Selected = True

                    m_TreeView.ActiveNode = node
                    m_TreeView.HotTrackingNode = node

                End If

            Catch ex As ArgumentException
                ' Only ArgumentException is caught here; any other exception propagates out of the
                ' handler.
                MessageBox.Show(ex.Message, Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' A right-click only selects the node visually and never changes m_SelectedNode. A
        ''' left-click commits a node only when it is hot-tracked, that is, under the mouse in the
        ''' drop-down.
        ''' </summary>
        Private Sub TreeView_MouseDown(sender As Object, e As MouseEventArgs) Handles m_TreeView.MouseDown

            If e.Button = Windows.Forms.MouseButtons.Right Then

                Dim node As UltraTreeNode = m_TreeView.GetNodeFromPoint(e.Location)
                If node Is Nothing Then
                    ' Right-clicking empty space clears the selection and leaves the save folder
                    ' unchanged.
                    m_TreeView.SelectedNodes.Clear()
                    Exit Sub
                End If

                If Not node.Selected Then
                    m_TreeView.SelectedNodes.Clear()
                End If

                node.Selected = True
                m_TreeView.ActiveNode = node

            ElseIf e.Button = Windows.Forms.MouseButtons.Left Then

                Dim node As UltraTreeNode = m_TreeView.GetNodeFromPoint(e.Location)
                If node IsNot Nothing AndAlso node.IsHotTracking Then
                    If node IsNot Nothing Then
                        OnSelectedNodeChanged(node)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' The combo holds no value, so NullText and the appearance image are what display the
        ''' chosen folder on its face; the drop-down is then closed.
        ''' </summary>
        Private Sub OnSelectedNodeChanged(selectedNode As UltraTreeNode)

            ' Assumes each node has at least one left image; FillUltraTree, InsertNode and
            ' CreateFolderNode each add one.
            Me.cboFolder.Appearance.Image = selectedNode.LeftImages(0)
            Me.cboFolder.NullText = selectedNode.Text
            Me.cboFolder.CloseEditorButtonDropDowns()

            m_SelectedNode = selectedNode

        End Sub

#End Region

#Region "#Private Methods"

        ''' <summary>
        ''' The button is added hidden and disabled, so it does not draw on the combo; the combo's
        ''' mouse and key handlers call DropDown on it instead.
        ''' </summary>
        Private Sub BuildUltraDropDownButton()

            m_UnitDropDownButton = New Infragistics.Win.UltraWinEditors.DropDownEditorButton()
            m_UnitDropDownButton.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.DiagonalResize
            m_UnitDropDownButton.Control = Me.m_TreeView

            Me.m_UnitDropDownButton.Enabled = False
            Me.m_UnitDropDownButton.Visible = False

            Me.cboFolder.ButtonsRight.Add(m_UnitDropDownButton)

        End Sub

        Private Sub BuildUltraTree()

            Dim treeOverride As New Override()

            m_TreeView = New UltraTree
            m_TreeView.Dock = DockStyle.Fill

            m_TreeView.HideSelection = False

            m_TreeView.DisplayStyle = Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle.WindowsVista

            Me.m_TreeView.Location = New System.Drawing.Point(0, 0)
            Me.m_TreeView.Name = "treeView"

            treeOverride.SelectionType = Infragistics.Win.UltraWinTree.SelectType.SingleAutoDrag
            ' Ascending sort keeps sibling folders alphabetical, including ones added later
            ' through the link.
            treeOverride.Sort = Infragistics.Win.UltraWinTree.SortType.Ascending
            Me.m_TreeView.Override = treeOverride

            Me.m_TreeView.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToFill
            ' The width is copied from the combo once, at build time.
            Me.m_TreeView.Width = Me.cboFolder.Width
            Me.m_TreeView.Height = 200
            Me.m_TreeView.TabIndex = 0

        End Sub

        ''' <summary>
        ''' The root node stands for the library itself and carries its full path as Tag. Because
        ''' m_SelectedNode is still Nothing on first load, the root becomes the initial save folder.
        ''' </summary>
        Private Sub FillUltraTree()

            Dim parentNode As New UltraTreeNode
            parentNode.LeftImages.Add(GplApplication.GetApplicationImage("CodeLibrary"))
            parentNode.Text = TemplateManager.MyTemplatesLibraryName
            parentNode.Tag = TemplateManager.MyTemplatesLibraryPath
            If m_SelectedNode Is Nothing Then
                OnSelectedNodeChanged(parentNode)
            End If

            m_TreeView.Nodes.AddRange(New UltraTreeNode() {parentNode})
            m_TreeView.Nodes(0).Selected = True
            Me.m_TreeView.ActiveNode = parentNode

            'Insert Templates Groups
            InsertTemplatesGroups(TemplateManager.MyTemplatesLibraryPath, Directory.EnumerateDirectories(TemplateManager.MyTemplatesLibraryPath).ToList(), parentNode)
        End Sub

        ''' <summary>
        ''' Depth-first walk: each directory gets a node tagged with its relative path and attached
        ''' to parentNode, or to the tree root when parentNode is Nothing. Subdirectories are filled
        ''' before the node's text and icon are set.
        ''' </summary>
        Private Sub InsertTemplatesGroups(templatesBasePath As String, templatesDirectories As List(Of String), parentNode As UltraTreeNode)

            For Each templateDirectory As String In templatesDirectories

                Dim newNode As New UltraTreeNode             'Create node
                newNode.Tag = TemplateManager.GetTemplateRelativePath(templateDirectory)
                If parentNode Is Nothing Then
                    m_TreeView.Nodes.AddRange(New UltraTreeNode() {newNode})
                Else
                    parentNode.Nodes.AddRange(New UltraTreeNode() {newNode})
                End If

                ' Leaf folders are labelled directly; folders with subfolders recurse first and
                ' are labelled afterwards. Both paths end in InsertNode.
                If Directory.EnumerateDirectories(templateDirectory).Count() = 0 Then
                    InsertNode(newNode)
                Else
                    Dim templatePath As String = System.IO.Path.Combine(templatesBasePath, templateDirectory)

                    InsertTemplatesGroups(templatePath, Directory.EnumerateDirectories(templateDirectory).ToList(), newNode) 'Call recursive
                    InsertNode(newNode)
                End If

            Next

        End Sub

        Private Sub InsertNode(newNode As UltraTreeNode)

            ' The label is the last segment of the Tag; for example, "Reports\Monthly" shows as
            ' "Monthly".
            newNode.Text = IO.Path.GetFileName(CStr(newNode.Tag))
            newNode.LeftImages.Add(GplApplication.GetApplicationImage("Folder"))

        End Sub

        ''' <summary>
        ''' Get-or-create: returns the direct child named nodeName, or creates it and appends it to
        ''' parentNode.
        ''' </summary>
        Private Function GetFolderNode(nodeName As String, parentNode As UltraTreeNode) As UltraTreeNode

            Dim newNode As UltraTreeNode = FindNode(nodeName, parentNode)
            If newNode IsNot Nothing Then
                Return newNode
            Else
                newNode = CreateFolderNode(nodeName)
                parentNode.Nodes.Add(newNode)
                Return newNode
            End If

        End Function

        ''' <summary>
        ''' Searches only the immediate children of parentNode, not deeper levels, and returns
        ''' Nothing when none match.
        ''' </summary>
        Private Function FindNode(nodename As String, parentNode As UltraTreeNode) As UltraTreeNode

            For Each treeNode As UltraTreeNode In parentNode.Nodes
                If String.Equals(nodename, treeNode.Text) Then
                    Return treeNode
                End If
            Next

            Return Nothing

        End Function

        Private Function CreateFolderNode(nodeName As String) As UltraTreeNode

            Dim Node As New UltraTreeNode
            Node.Text = nodeName
            ' Built from m_SelectedNode.Tag, which is the same node the only caller passes as the
            ' parent, so the new folder's path is the parent path plus the name.
            Node.Tag = Path.Combine(CStr(m_SelectedNode.Tag), nodeName)
            Node.LeftImages.Add(GplApplication.GetApplicationImage("Folder"))

            Return Node

        End Function

#End Region

    End Class

End Namespace
