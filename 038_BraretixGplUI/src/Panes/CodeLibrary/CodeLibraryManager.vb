Imports System.ComponentModel
Imports System.IO
Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Documents.Views
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Win.Controls
Imports Braretix.Win.Graphics.Image
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Gpl.UI.My.Resources

Namespace Panes.CodeLibrary
Public Class CodeLibraryManager

#Region " Private Classes "

   ''' <summary>
   ''' <para>Code libraries treeView comparer.</para>
   ''' </summary>
   ''' <remarks></remarks>
   Private Class TreeViewSortComparer
      Implements IComparer

      ''' <summary>
      ''' Folders sort before every other node. Nodes of the same kind sort by their text with
      ''' String.Compare, which uses the current culture.
      ''' </summary>
      Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
         Dim node1 As CodeLibraryNode = CType(CType(x, UltraWinTree.UltraTreeNode).Tag, CodeLibraryNode)
         Dim node2 As CodeLibraryNode = CType(CType(y, UltraWinTree.UltraTreeNode).Tag, CodeLibraryNode)

         If TypeOf node1 Is CodeLibraryFolder AndAlso Not TypeOf node2 Is CodeLibraryFolder Then
            Return -1
         ElseIf Not TypeOf node1 Is CodeLibraryFolder AndAlso TypeOf node2 Is CodeLibraryFolder Then
            Return 1
         Else
            Return String.Compare(CType(x, UltraWinTree.UltraTreeNode).Text, CType(y, UltraWinTree.UltraTreeNode).Text)
         End If
      End Function
   End Class

#End Region

#Region " Declarations "
   ''' <summary>
   ''' Searchtext box place holder txt.
   ''' </summary>
   ''' <remarks></remarks>
   Private Const SearchTextboxPlaceHolderText As String = "Search In All Libraries"
   ''' <summary>The application object.</summary>
   Private m_Application As GplApplication

   Private WithEvents m_DrawFilter As Utils.TreeViewDrawFilter = New Braretix.Gpl.UI.Utils.TreeViewDrawFilter
   Private m_DisplayLockedLibraries As Boolean = True
   Private m_ShowFoldersOnly As Boolean
   Private m_IsLoaded As Boolean

   Private m_LatestNodeAdded As UltraWinTree.UltraTreeNode
   Private m_WatchFileForChange As Boolean = True
   Private m_MaximumHeight As Integer = 200

   ''' <summary>
   ''' Libraries whose NodeAdded and NodeRemoved events this control handles.
   ''' </summary>
   Private m_LoadedLibraries As New List(Of Model.CodeLibrary.CodeLibrary)

   ''' <summary>The dragged items during a drag and drop operation.</summary>
   Private m_CodeLibraryDragInfo As List(Of CodeLibraryDragInfo)

   ''' <summary>
   ''' Builds the drag cursors. It is disposed with the control.
   ''' </summary>
   Private m_CursorManager As New CursorGenerator

   ''' <summary>
   ''' The WithEvents handlers for this field take effect only when Load assigns searchTextBox to
   ''' it, so no search runs in the designer.
   ''' </summary>
   Private WithEvents m_SearchTextBox As UltraWinEditors.UltraTextEditor

   ''' <summary>
   ''' <para>Gets the value of treeView's 'Extended' property.</para>
   ''' </summary>
   ''' <value></value>
   ''' <remarks></remarks>
   Public Property MultiSelect() As Boolean
      Get
         ' Both extended modes count as multiple selection.
         Select Case treeView.Override.SelectionType
            Case SelectType.Extended, SelectType.ExtendedAutoDrag
               Return True

            Case Else
               Return False
         End Select
      End Get
      Set(ByVal value As Boolean)
         If value Then
            ' Setting True restores ExtendedAutoDrag, the mode set in the designer, under which
            ' selection drags start.
            treeView.Override.SelectionType = SelectType.ExtendedAutoDrag
         Else
            treeView.Override.SelectionType = SelectType.[Single]
         End If

      End Set
   End Property

   ''' <summary>
   ''' <para>Gets the code library node selected in the treeView.</para>
   ''' </summary>
   ''' <value> The code library node. </value>
   ''' <remarks></remarks>
   Public ReadOnly Property SelectedLibraryNode() As CodeLibraryNode
      Get
         ' Only the first selected node is returned. Returns Nothing when nothing is selected.
         If treeView.SelectedNodes.Count > 0 AndAlso TypeOf treeView.SelectedNodes(0).Tag Is CodeLibraryNode Then
            Return CType(treeView.SelectedNodes(0).Tag, CodeLibraryNode)
         End If

         Return Nothing
      End Get
   End Property

#End Region

#Region " Form Events "

   ''' <summary>
   ''' Called on form load.
   ''' </summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   Private Sub CodeLibraryManager_Load(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.Load
      ' The designer also raises Load, and this runtime setup is skipped there.
      If DesignMode = False Then
         ' Menus follow the system menu-animation setting.
         If SystemInformation.IsMenuAnimationEnabled = True Then
            utmMain.MenuAnimationStyle = MenuAnimationStyle.Fade
         Else
            utmMain.MenuAnimationStyle = MenuAnimationStyle.None
         End If
         ' Tools start disabled and are enabled only when the control gains focus.
         EnableOrDisableTools(False)

         treeView.DrawFilter = Me.m_DrawFilter
         treeView.DisplayStyle = UltraTreeDisplayStyle.WindowsAtLeastXP

         ' Sorting changed to sort alphabetically and brings folder to the top.
         treeView.Override.SortComparer = New TreeViewSortComparer


         treeView.BringToFront()

         'Add handling of search text box
         Me.m_SearchTextBox = searchTextBox
      End If
   End Sub

   ''' <summary>
   ''' <para>Enables the treeView toolbar when it gains focus from the app.</para>
   ''' </summary>
   ''' <param name="sender"></param>
   ''' <param name="e"></param>
   ''' <remarks></remarks>
   Private Sub CodeLibraryManager_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
      EnableOrDisableTools(True)
   End Sub

   ''' <summary>
   ''' <para>Disables the treeView toolbar when it loses focus from the app.</para>
   ''' </summary>
   ''' <param name="sender"></param>
   ''' <param name="e"></param>
   ''' <remarks></remarks>
   Private Sub CodeLibraryManager_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
      EnableOrDisableTools(False)
   End Sub

   ''' <summary>
   ''' Enables or disables the tools of the treeview toolbar manager.
   ''' </summary>
   ''' <param name="enable">True to enable the tools, false to disable it.</param>
   ''' <remarks></remarks>
   Private Sub EnableOrDisableTools(ByVal enable As Boolean)
      ' This covers every tool, including the popup menus themselves.
      For Each tool As UltraWinToolbars.ToolBase In utmMain.Tools
         tool.SharedProps.Enabled = enable
      Next
   End Sub

#End Region

#Region " Toolbar Events "

   ''' <summary>Called before a tool drop down is displayed.</summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   Private Sub utmMain_BeforeToolDropdown(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles utmMain.BeforeToolDropdown
      If e.Tool.Key = "CodeLibraryPopup" Then
         Dim hasASelectedNode As Boolean = Me.treeView.SelectedNodes.Count > 0
         Dim multipleNodesSelected As Boolean = Me.treeView.SelectedNodes.Count > 1
         ' Apart from the multiple-selection checks, every flag looks only at the first selected
         ' node, so a mixed selection is judged by that node's type.
         Dim isLibrarySelected As Boolean = hasASelectedNode AndAlso TypeOf Me.treeView.SelectedNodes(0).Tag Is Model.CodeLibrary.CodeLibrary
         Dim isLibraryCompatibleNodeSelected As Boolean = hasASelectedNode AndAlso (TypeOf Me.treeView.SelectedNodes(0).Tag Is CodeLibraryFolder OrElse isLibrarySelected)
         Dim isProjectSelected As Boolean = hasASelectedNode AndAlso TypeOf Me.treeView.SelectedNodes(0).Tag Is CodeLibraryProject
         Dim isSnippetSelected As Boolean = hasASelectedNode AndAlso TypeOf Me.treeView.SelectedNodes(0).Tag Is CodeLibrarySnippet
         ' A library root is also a CodeLibraryNode, so its own Locked flag decides here.
         Dim isNodeLocked As Boolean = hasASelectedNode AndAlso CType(Me.treeView.SelectedNodes(0).Tag, CodeLibraryNode).CodeLibrary.Locked
         Dim debugActive As Boolean = Me.Application.DebugActive

         Me.utmMain.Tools("AddPopup").SharedProps.Visible = isLibraryCompatibleNodeSelected AndAlso Not isNodeLocked AndAlso Not multipleNodesSelected
         Me.utmMain.Tools("OpenProject").SharedProps.Visible = isProjectSelected AndAlso Not multipleNodesSelected
         ' OpenProject stays visible but cannot be clicked while debugging is active.
         Me.utmMain.Tools("OpenProject").SharedProps.Enabled = Not debugActive
         Me.utmMain.Tools("ExportToFile").SharedProps.Visible = isLibraryCompatibleNodeSelected Or isProjectSelected Or isSnippetSelected
         Me.utmMain.Tools("RefreshLibrary").SharedProps.Visible = isLibrarySelected
         Me.utmMain.Tools("ExpandAll").SharedProps.Visible = isLibrarySelected Or isLibraryCompatibleNodeSelected
         Me.utmMain.Tools("CollapseAll").SharedProps.Visible = isLibrarySelected Or isLibraryCompatibleNodeSelected
         Me.utmMain.Tools("Delete").SharedProps.Visible = hasASelectedNode AndAlso Not isLibrarySelected AndAlso Not isNodeLocked
         Me.utmMain.Tools("Rename").SharedProps.Visible = hasASelectedNode AndAlso Not isLibrarySelected AndAlso Not isNodeLocked AndAlso Not multipleNodesSelected
         Me.utmMain.Tools("OpenContainingFolder").SharedProps.Visible = hasASelectedNode AndAlso Not multipleNodesSelected

         ' Do not show popup at all if items are disabled
         Dim visibleToolFound As Boolean
         ' If no item is visible, the popup is cancelled so an empty menu never opens.
         For Each tool As UltraWinToolbars.ToolBase In CType(e.Tool, UltraWinToolbars.PopupMenuTool).Tools
            If tool.SharedProps.Visible Then
               visibleToolFound = True
               Exit For
            End If
         Next

         e.Cancel = Not visibleToolFound
      End If
   End Sub

   ''' <summary>Called when a tool was clicked.</summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   Private Sub utmMain_ToolClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmMain.ToolClick
      Select Case e.Tool.Key
         Case "AddFolder"
            AddFolder()

         Case "AddProjectFromFile"
            AddProjectFromFile()

         Case "AddCodeSnippetFromFile"
            AddCodeSnippetFromFile()

         Case "Delete"
            DeleteSelectedNodes()

         Case "Rename"
            RenameSelectedNode()

         Case "OpenProject"
            OpenSelectedProject()

         Case "ExportToFile"
            ExportToFile()

         Case "RefreshLibrary"
            RefreshLibrary()

         Case "OpenContainingFolder"
            OpenContainingFolder()

         Case "CollapseAll"
            CollapseAll()

         Case "ExpandAll"
            ExpandAll()

      End Select
   End Sub

   ''' <summary>
   ''' Renames the selected node.
   ''' </summary>
   Private Sub RenameSelectedNode()
      If Me.treeView.SelectedNodes.Count = 0 Then
         Exit Sub
      End If


      Me.treeView.SelectedNodes(0).BeginEdit()
   End Sub

   ''' <summary>
   ''' Opens the selected project.
   ''' </summary>
   Private Sub OpenSelectedProject()
      If Me.treeView.SelectedNodes.Count = 0 OrElse Not TypeOf Me.treeView.SelectedNodes(0).Tag Is CodeLibraryProject Then
         Exit Sub
      End If

      Try
         ' If the user cancels at the save prompt, nothing is opened.
         If Me.Application.AskToSaveProject() Then
            Cursor.Current = Cursors.WaitCursor
            Me.Application.OpenProject(CType(Me.treeView.SelectedNodes(0).Tag, CodeLibraryProject).Project, False)
            Me.Application.ProjectManager.Project.NotifyProjectChanged()
         End If
      Finally
         ' Finally restores the cursor even when opening the project throws.
         Cursor.Current = Cursors.Default
      End Try

   End Sub

   ''' <summary>
   ''' Deletes the selected nodes.
   ''' </summary>
   Private Sub DeleteSelectedNodes()
      ' No is the default button, so pressing Enter does not delete.
      If Me.treeView.SelectedNodes.Count = 0 OrElse MessageBox.Show(UI_Strings.CodeLibraryManager_DeleteSelectedNode_ConfirmDelete, ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then
         Exit Sub
      End If

      ' Removing a model node removes its tree node through OnCodeLibraryNodeRemoved, which
      ' changes SelectedNodes. The selection is therefore copied into this list before anything is
      ' removed.
      Dim nodesToDelete As New List(Of CodeLibraryNode)

      For Each node As UltraWinTree.UltraTreeNode In Me.treeView.SelectedNodes
         nodesToDelete.Add(CType(node.Tag, CodeLibraryNode))
      Next

      For Each node As CodeLibraryNode In nodesToDelete
         node.Remove()
      Next
   End Sub

   ''' <summary>Adds a folder.</summary>
   Private Sub AddFolder()
      ' The Add menu is visible only when exactly one unlocked library or folder is selected, so
      ' SelectedNodes(0) is expected to exist.
      Dim parent As CodeLibraryNodeCollection = CType(Me.treeView.SelectedNodes(0).Tag, CodeLibraryNode).Nodes
      Dim name As String = UI_Strings.CodeLibraryManager_AddFolder_NewFolderName

      ' Each pass that finds the name taken tries the next numbered candidate. With N children
      ' there are N + 1 distinct candidates and at most N taken names, so the final name is free.
      ' Example: with "New Folder" and "New Folder1" present, pass 1 gives "New Folder1" and pass
      ' 2 gives "New Folder2".
      Dim count As Integer = 1
      For Each node As CodeLibraryNode In parent
         If parent.Contains(name) Then
            name = UI_Strings.CodeLibraryManager_AddFolder_NewFolderName & count
            count += 1
         End If
      Next

      Dim folder As New CodeLibraryFolder(name)
      parent.Add(folder)
      Try
         Dim newTreeNode As UltraWinTree.UltraTreeNode = Me.m_LatestNodeAdded
         Me.treeView.SelectedNodes.Clear()
         If Not newTreeNode Is Nothing Then
            'Making the label editable right away is using BeginEdittext.
            ' But because of the first character that was being inserted from the keyboard and the new char,
            ' we need to force the treeview to not consider the BeginEdit as an edit, so we force an endEdit()
            ' before calling BeginEdit.
            newTreeNode.Selected = True
            Me.treeView.ActiveNode = newTreeNode
            newTreeNode.BeginEdit()
            newTreeNode.EndEdit(False)
            newTreeNode.BeginEdit()
         End If
      Catch ex As Exception
         ' On failure the folder is removed from the model, so no unnamed or half-made folder
         ' remains.
         MessageBox.Show(String.Format(UI_Strings.CodeLibraryManager_AddFolder_UnexpectedError, Environment.NewLine & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
         folder.Remove()
      End Try
   End Sub

   ''' <summary>
   ''' Collapses all the tree nodes.
   ''' </summary>
   Private Sub CollapseAll()
      For Each node As UltraWinTree.UltraTreeNode In Me.treeView.SelectedNodes
         node.CollapseAll()
      Next
   End Sub

   ''' <summary>
   ''' Expands all the tree nodes.
   ''' </summary>
   Private Sub ExpandAll()
      For Each node As UltraWinTree.UltraTreeNode In Me.treeView.SelectedNodes
         node.ExpandAll()
      Next
   End Sub

   ''' <summary>Adds a new folder.</summary>
   ''' <param name="name">The name.</param>
   ''' <param name="parentNode">The parent node.</param>
   ''' <param name="selectNewNode">Whether to open the edit mode of the new node.</param>
   Public Sub AddFolder(ByVal name As String, ByVal parentNode As CodeLibraryNode, ByVal selectNewNode As Boolean)
      Dim parent As CodeLibraryNodeCollection = parentNode.Nodes
      Dim newName As String = name

      ' Same numbering as the parameterless AddFolder, with the caller's name as the base. With
      ' "Pumps" and "Pumps1" present, the result is "Pumps2".
      Dim count As Integer = 1
      For Each node As CodeLibraryNode In parent
         If parent.Contains(newName) Then
            newName = name & count
            count += 1
         End If
      Next

      Dim folder As New CodeLibraryFolder(newName)
      parent.Add(folder)
      Try
         folder.Rename(newName)
         If selectNewNode Then
            treeView.SelectedNodes.Clear()
            Me.m_LatestNodeAdded.Selected = True 'selected, not active
            Me.m_LatestNodeAdded.BringIntoView()
            Me.OnSelectedNodeChanged(New CodeLibraryNodeEventArgs(folder, folder.Parent, folder.CodeLibrary))
         End If
      Catch ex As Exception
         MessageBox.Show(String.Format(UI_Strings.CodeLibraryManager_AddFolder_UnexpectedError, Environment.NewLine & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
         folder.Remove()
      End Try

   End Sub

   ''' <summary>
   ''' Exports the selected nodes in files.
   ''' </summary>
   Private Sub ExportToFile()
      If Me.treeView.SelectedNodes.Count = 0 Then
         Exit Sub
      End If

      ' NOTE:
      ' Even though folder are for display only, it is decided that by exporting folders, it will create a ZIP file
      ' That way, the folder info will not be lost by the export
      ' Note that we doesn't do any unzip while importing
      If Me.treeView.SelectedNodes.Count > 1 OrElse
         TypeOf Me.treeView.SelectedNodes(0).Tag Is CodeLibraryFolder OrElse
         TypeOf Me.treeView.SelectedNodes(0).Tag Is Model.CodeLibrary.CodeLibrary Then

         ' Several nodes, a folder or a library are exported as one ZIP of their paths. A single
         ' project or snippet is exported as a plain copy.
         ExportMultipleLibraryNodesToFile()
      Else
         ExportSingleLibraryNodeToFile()
      End If
   End Sub

   ''' <summary>
   ''' Exports the selected node to a file.
   ''' </summary>
   Private Sub ExportSingleLibraryNodeToFile()
      Dim node As CodeLibraryNode = CType(Me.treeView.SelectedNodes(0).Tag, CodeLibraryNode)

      If TypeOf node Is CodeLibraryProject Then
         Me.sfdExport.Filter = Info.Odm.OdmInfo.ProductName & " Projects |" & "*" & Info.Odm.OdmInfo.ProjectSaveExtension
         Me.sfdExport.FileName = node.Name
      ElseIf TypeOf node Is CodeLibrarySnippet Then
         Me.sfdExport.Filter = Info.Odm.OdmInfo.CodeSnippetName & " |" & "*" & Info.Odm.OdmInfo.CodeSnippetSaveExtensions
         Me.sfdExport.FileName = node.Name
      End If

      If Me.sfdExport.ShowDialog() = DialogResult.OK Then
         ' Only link nodes have a file to copy. Overwrite is allowed because the save dialog asks
         ' the user before replacing an existing file.
         If TypeOf node Is CodeLibraryProjectLink Then
            File.Copy(CType(node, CodeLibraryProjectLink).Path, Me.sfdExport.FileName, True)
         ElseIf TypeOf node Is CodeLibrarySnippetLink Then
            File.Copy(CType(node, CodeLibrarySnippetLink).Path, Me.sfdExport.FileName, True)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Exports the selected tree menu into a ZIP file
   ''' </summary>
   Private Sub ExportMultipleLibraryNodesToFile()
      Dim filesToExport As New List(Of String)

      For Each tree As UltraTreeNode In treeView.SelectedNodes
         filesToExport.Add(CType(tree.Tag, CodeLibraryNode).Path)
      Next

      ' Change type of file that can be saved
      Me.sfdExport.Filter = "Zip Files|*.zip"
      ' Filter and default name are reset each time because the single-node export changes both on
      ' the same dialog.
      Me.sfdExport.FileName = "Files.zip"

      ' Open file dialog
      If Me.sfdExport.ShowDialog() = DialogResult.OK Then

         ' Add files in the zip
         ZipCompressionTools.ZipFiles(Me.sfdExport.FileName, filesToExport.ToArray)
      End If
   End Sub

   ''' <summary>
   ''' Adds a Project from a file.
   ''' </summary>
   Private Sub AddProjectFromFile()
      Me.ofdBrowse.Filter = Info.Odm.OdmInfo.ProductName & " Projects |" & FileExtensionsManager.Instance.GetFormattedProjectOpenExtensions
      Me.ofdBrowse.FileName = String.Empty
      Me.ofdBrowse.Multiselect = True

      If Me.ofdBrowse.ShowDialog() = DialogResult.OK Then
         ' Every chosen file goes into the first selected node.
         Dim nodes As CodeLibraryNodeCollection = CType(Me.treeView.SelectedNodes(0).Tag, CodeLibraryNode).Nodes

         For Each fileName As String In Me.ofdBrowse.FileNames
            AddProjectFromFile(fileName, nodes, True)
         Next
      End If

   End Sub

   ''' <summary>
   ''' Adds a project from a file.
   ''' </summary>
   ''' <param name="fileName">The filename of the project.</param>
   ''' <param name="nodes">The nodes where to add it.</param>
   ''' <param name="showAlreadyExistMessage">Whether to display a warning that the title already exists.</param>
   Private Sub AddProjectFromFile(ByVal fileName As String, ByVal nodes As CodeLibraryNodeCollection, ByVal showAlreadyExistMessage As Boolean)
      Dim newNode As New CodeLibraryProjectLink(fileName)

      ' Duplicate names are judged by the name derived from the file. Callers importing in bulk
      ' pass False to skip duplicates silently.
      If nodes.Contains(newNode.Name) Then
         If showAlreadyExistMessage Then
            MessageBox.Show(String.Format(UI_Strings.CodeLibraryManager_AddProjectFromFile_NodeAlreadyExists, newNode.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
         End If
         Exit Sub
      End If

      ' The node joins the collection before the file is copied. If the copy fails, it is removed
      ' again so the tree never shows an item whose file could not be stored.
      nodes.Add(newNode)
      Try
         ' A file already at the node's path is kept, not overwritten.
         If Not File.Exists(newNode.Path) Then
            File.Copy(fileName, newNode.Path)
         End If
      Catch ex As Exception
         newNode.Remove()
         MessageBox.Show(String.Format(UI_Strings.CodeLibraryManager_AddProjectFromFile_UnexpectedError, Environment.NewLine & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
   End Sub

   ''' <summary>
   ''' Adds a code snippet from a file.
   ''' </summary>
   Private Sub AddCodeSnippetFromFile()
      Me.ofdBrowse.Filter = Info.Odm.OdmInfo.CodeSnippetName & " |" & FileExtensionsManager.Instance.GetFormattedCodeSnippetOpenExtensions

      Me.ofdBrowse.FileName = String.Empty
      Me.ofdBrowse.Multiselect = True

      ' open file open dialog and wait for the user input
      If Me.ofdBrowse.ShowDialog() = DialogResult.OK Then
         ' get selected node collection
         Dim nodes As CodeLibraryNodeCollection = CType(Me.treeView.SelectedNodes(0).Tag, CodeLibraryNode).Nodes

         For Each fileName As String In Me.ofdBrowse.FileNames
            AddCodeSnippetFromFile(fileName, nodes, True)
         Next
      End If
   End Sub

   ''' <summary>
   ''' Adds a code snippet from a file.
   ''' </summary>
   ''' <param name="fileName">The filename of the code snippet project.</param>
   ''' <param name="nodes">The nodes.</param>
   ''' <param name="showAlreadyExistMessage">Whether to display a warning that the title already exists.</param>
   Private Sub AddCodeSnippetFromFile(ByVal fileName As String, ByVal nodes As CodeLibraryNodeCollection, ByVal showAlreadyExistMessage As Boolean)
      Dim newNode As New Model.CodeLibrary.CodeLibrarySnippetLink(fileName)

      If nodes.Contains(newNode.Name) Then
         If showAlreadyExistMessage Then
            MessageBox.Show(String.Format(UI_Strings.CodeLibraryManager_AddCodeSnippetFromFile_NodeAlreadyExists, newNode.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
         End If
         Exit Sub
      End If

      ' add node to the node list
      nodes.Add(newNode)


      Try
         ' Copy the file if necessary
         If Not File.Exists(newNode.Path) Then
            File.Copy(fileName, newNode.Path)
         End If
      Catch ex As Exception
         newNode.Remove()
         MessageBox.Show(String.Format(UI_Strings.CodeLibraryManager_AddCodeSnippetFromFile_UnexpectedError, Environment.NewLine & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
   End Sub

   ''' <summary>
   ''' Refreshes the library.
   ''' </summary>
   Private Sub RefreshLibrary()
      ' The menu shows RefreshLibrary only when a library root is selected, so this cast expects
      ' one.
      Dim library As Model.CodeLibrary.CodeLibrary = CType(Me.treeView.SelectedNodes(0).Tag, Model.CodeLibrary.CodeLibrary)

      ' Refresh can raise many add and remove events. BeginUpdate holds repainting until the end,
      ' and Finally guarantees EndUpdate even if Refresh throws.
      Me.treeView.BeginUpdate()

      Try
         library.Refresh()
      Finally
         Me.treeView.EndUpdate()
      End Try
   End Sub

   ''' <summary>
   ''' Opens the containing folder in Windows Explorer.
   ''' </summary>
   Private Sub OpenContainingFolder()
      Dim node As CodeLibraryNode = CType(Me.treeView.SelectedNodes(0).Tag, CodeLibraryNode)
      ' The /select switch opens the parent folder in Explorer with the item highlighted. The
      ' quotes keep paths containing spaces as one argument.
      Dim args As String = "/select,""" & node.Path & """"

      Process.Start("explorer.exe", args)
   End Sub

   ''' <summary>Called when a code library node has been added.</summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   Private Sub OnCodeLibraryNodeAdded(ByVal sender As System.Object, ByVal e As Braretix.Gpl.Model.CodeLibrary.CodeLibraryNodeEventArgs)
      ' A node with no parent is added at the top level of the tree.
      If e.ParentNode Is Nothing Then
         Me.LoadNode(e.Node, Me.treeView.Nodes)
      Else
         Dim parentTreeNode As UltraWinTree.UltraTreeNode = GetTreeNodeFromLibraryNode(e.ParentNode, Me.treeView.Nodes)
         ' A parent with no tree node means the parent is not displayed, for example because of
         ' folders-only mode. The new node is then not shown.
         If Not parentTreeNode Is Nothing Then
            Me.LoadNode(e.Node, parentTreeNode.Nodes)
         End If
      End If
   End Sub

   ''' <summary>Called when a code library node has been removed.</summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   Private Sub OnCodeLibraryNodeRemoved(ByVal sender As System.Object, ByVal e As Braretix.Gpl.Model.CodeLibrary.CodeLibraryNodeEventArgs)
      Dim nodeToRemove As UltraWinTree.UltraTreeNode = GetTreeNodeFromLibraryNode(e.Node, Me.treeView.Nodes)

      If Not nodeToRemove Is Nothing Then
         nodeToRemove.Remove()
      End If
   End Sub

#End Region

#Region " Control Methods "
   ''' <summary>
   ''' Loads the code libraries in the view.
   ''' </summary>
   Public Sub LoadCodeLibraries()
      Me.m_LoadedLibraries.Clear()

      Me.treeView.BeginUpdate()
      Me.treeView.Nodes.Clear()

      For Each library As Model.CodeLibrary.CodeLibrary In Me.Application.CodeLibraries
         ' Locked libraries are skipped when DisplayLockedLibraries is False, and only the
         ' libraries shown are recorded.
         If Me.DisplayLockedLibraries OrElse Not library.Locked Then
            Dim newNode As UltraWinTree.UltraTreeNode = Nothing

            newNode = New UltraWinTree.UltraTreeNode(String.Empty, library.Name) With {.Tag = library}
            newNode.LeftImages.Add(GplApplication.GetApplicationImage("CodeLibrary"))

            Me.treeView.Nodes.Add(newNode)

            For Each node As CodeLibraryNode In library.Nodes
               LoadNode(node, newNode.Nodes)
            Next

            ' Dispose unsubscribes from exactly the libraries in this list.
            Me.m_LoadedLibraries.Add(library)
         End If
      Next

      Me.treeView.EndUpdate()

      ' The first library is selected, and SelectedNodeChanged is raised for it with no parent.
      If Me.treeView.Nodes.Count > 0 Then
         Me.treeView.Nodes(0).Selected = True
         Me.OnSelectedNodeChanged(New Braretix.Gpl.Model.CodeLibrary.CodeLibraryNodeEventArgs(CType(Me.treeView.Nodes(0).Tag, Braretix.Gpl.Model.CodeLibrary.CodeLibraryNode), Nothing, CType(Me.treeView.Nodes(0).Tag, Braretix.Gpl.Model.CodeLibrary.CodeLibrary)))
      End If

      ' Handlers are attached only on the first load, for the libraries loaded at that time. Later
      ' calls do not subscribe again.
      If Not Me.m_IsLoaded Then
         Me.AddHandlers()
         Me.m_IsLoaded = True
      End If
   End Sub

   ''' <summary>
   ''' Adds the handlers to code libraries events.
   ''' </summary>
   Private Sub AddHandlers()
      If Me.m_LoadedLibraries IsNot Nothing Then
         For Each library As Model.CodeLibrary.CodeLibrary In Me.m_LoadedLibraries
            AddHandler library.NodeAdded, AddressOf OnCodeLibraryNodeAdded
            AddHandler library.NodeRemoved, AddressOf OnCodeLibraryNodeRemoved
         Next
      End If
   End Sub

   ''' <summary>Loads a node.</summary>
   ''' <param name="libraryNode">The library node.</param>
   ''' <param name="intoTreeNodes">Where to put the node.</param>
   Private Sub LoadNode(ByVal libraryNode As CodeLibraryNode, ByVal intoTreeNodes As UltraWinTree.TreeNodesCollection)
      ' In folders-only mode, a non-folder node and its whole subtree are left out of the view.
      If Not Me.m_ShowFoldersOnly OrElse TypeOf libraryNode Is CodeLibraryFolder Then
         Dim newNode As UltraWinTree.UltraTreeNode = AddNodeIntoView(libraryNode, intoTreeNodes)

         For Each node As CodeLibraryNode In libraryNode.Nodes
            LoadNode(node, newNode.Nodes)
         Next
      End If
   End Sub

   ''' <summary>Adds a node into the view.</summary>
   ''' <param name="libraryNode">The library node.</param>
   ''' <param name="intoTreeNodes">Where to put the node.</param>
   ''' <returns>The added node.</returns>
   Private Function AddNodeIntoView(ByVal libraryNode As CodeLibraryNode, ByVal intoTreeNodes As UltraWinTree.TreeNodesCollection) As UltraWinTree.UltraTreeNode
      ' create node
      Dim treeNode As New UltraWinTree.UltraTreeNode(String.Empty, libraryNode.Name) With {.Tag = libraryNode}
      ' set latest node added used later to set focus in rename mode
      Me.m_LatestNodeAdded = treeNode
      ' add node to the treeview
      intoTreeNodes.Add(treeNode)
      ' Sorting changed to sort alphabetically and brings folder to the top.
      intoTreeNodes.Override.Sort = SortType.None
      intoTreeNodes.Override.Sort = SortType.Ascending

      ' set node's icon depending on the node's type
      Select Case True
         Case TypeOf libraryNode Is CodeLibraryFolder
            treeNode.LeftImages.Add(GplApplication.GetApplicationImage("Folder"))

         Case TypeOf libraryNode Is CodeLibraryProjectLink
            treeNode.LeftImages.Add(GplApplication.GetApplicationImage("Project"))

         Case TypeOf libraryNode Is CodeLibrarySnippetLink
            treeNode.LeftImages.Add(GplApplication.GetApplicationImage("CodeSnippet"))
      End Select

      Return treeNode
   End Function

#End Region

#Region " TreeView Events "

   ''' <summary>
   ''' Updates the name of the selected node.
   ''' </summary>
   Private Sub treeView_AfterLabelEdit(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles treeView.AfterLabelEdit
      ' Reenable tool
      EnableOrDisableTools(True)
      If Not e.TreeNode Is Nothing Then
         ' Disallow illegal characters
         Dim hasInvalidCharacters As Boolean = False
         ' Node names are checked against file-name rules, and a rejected name is replaced by the
         ' stored name. Example: typing "a/b" restores the previous name.
         For i As Integer = 0 To e.TreeNode.Text.Length - 1
            If Array.IndexOf(Path.GetInvalidFileNameChars, e.TreeNode.Text.Chars(i)) <> -1 Then
               hasInvalidCharacters = True
               Exit For
            End If
         Next

         If hasInvalidCharacters Then
            MessageBox.Show(String.Format(UI_Strings.CodeLibraryManager_treeView_AfterLabelEdit_InvalidCharacters, Environment.NewLine & Braretix.Shared.Tools.FileSystem.GetInvalidFileNameCharsString), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.TreeNode.Text = CType(e.TreeNode.Tag, CodeLibraryNode).Name
            Exit Sub

         ElseIf String.IsNullOrEmpty(e.TreeNode.Text.Trim) Then
            MessageBox.Show(UI_Strings.CodeLibraryManager_treeView_AfterLabelEdit_Empty, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.TreeNode.Text = CType(e.TreeNode.Tag, CodeLibraryNode).Name
            Exit Sub

         End If

         ' check if a node with the same name already exists
         Dim node As CodeLibraryNode = CType(e.TreeNode.Tag, CodeLibraryNode).ParentNodes.Item(e.TreeNode.Text.Trim)

         ' Comparing against the edited node itself lets a node keep its current name.
         If Not node Is Nothing AndAlso
                    Not node Is CType(e.TreeNode.Tag, CodeLibraryNode) Then

            ' a node with the same name already exists
            MessageBox.Show(String.Format(UI_Strings.CodeLibraryManager_treeView_AfterLabelEdit_NameAlreadyUsed, e.TreeNode.Text), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' set old name and exit
            e.TreeNode.Text = CType(e.TreeNode.Tag, CodeLibraryNode).Name
            Exit Sub
         End If

         ' rename code library node
         Try
            ' If the rename throws, the error is logged and the label goes back to the model's
            ' name, so tree and model stay the same.
            CType(e.TreeNode.Tag, CodeLibraryNode).Rename(e.TreeNode.Text.Trim)
         Catch ex As Exception
            ErrorManager.LogError(ex, UI_Strings.CodeLibraryManager_treeView_AfterLabelEdit_UnexpectedError)
            ' set old name
            e.TreeNode.Text = CType(e.TreeNode.Tag, CodeLibraryNode).Name
         End Try

      End If
   End Sub

   ''' <summary>
   ''' Disables all tools in the toolbar manager when the label item is in editing mode.
   ''' </summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   Private Sub treeView_BeforeLabelEdit(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.CancelableNodeEventArgs) Handles treeView.BeforeLabelEdit
      ' Cannot edit code library codes.
      If TypeOf e.TreeNode.Tag Is Model.CodeLibrary.CodeLibrary OrElse CType(e.TreeNode.Tag, CodeLibraryNode).CodeLibrary.Locked Then
         e.Cancel = True
      Else
         ' Disable all tool for rename
         EnableOrDisableTools(False)
      End If
   End Sub

   ''' <summary>Called when the mouse is down on the treeview.</summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   Private Sub treeView_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeView.MouseDown
      If e.Button = Windows.Forms.MouseButtons.Right Then
         Dim clickedNode As UltraWinTree.UltraTreeNode = Me.treeView.GetNodeFromPoint(e.Location)
         If clickedNode Is Nothing Then
            Me.treeView.SelectedNodes.Clear()
         Else
            ' If the node right-clicked is already selected, the multiple selection is kept so the
            ' context menu acts on all of it. Otherwise the selection is reduced to the clicked
            ' node.
            If Not clickedNode.Selected Then
               treeView.SelectedNodes.Clear()
            End If
            clickedNode.Selected = True
            Me.treeView.ActiveNode = clickedNode
         End If

      ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
         Dim clickedNode As UltraWinTree.UltraTreeNode = Me.treeView.GetNodeFromPoint(e.Location)

         ' A left click raises SelectedNodeChanged only while the node is hot-tracked, which
         ' depends on the HotTracking property.
         If Not clickedNode Is Nothing AndAlso
                   clickedNode.IsHotTracking Then

            Dim selectedNode As Braretix.Gpl.Model.CodeLibrary.CodeLibraryNode = Nothing
            selectedNode = TryCast(clickedNode.Tag, Braretix.Gpl.Model.CodeLibrary.CodeLibraryNode)

            ' A node whose tag is not a CodeLibraryNode raises the event with all fields set to
            ' Nothing.
            If selectedNode Is Nothing Then
               Me.OnSelectedNodeChanged(New Braretix.Gpl.Model.CodeLibrary.CodeLibraryNodeEventArgs(Nothing, Nothing, Nothing))

            Else
               Me.OnSelectedNodeChanged(New Braretix.Gpl.Model.CodeLibrary.CodeLibraryNodeEventArgs(selectedNode, selectedNode.Parent, selectedNode.CodeLibrary))

            End If
         End If

      End If
   End Sub

   ''' <summary>
   ''' Gets the node from a code library node.
   ''' </summary>
   ''' <param name="libraryNode">The code library node.</param>
   ''' <param name="fromNodes">The collection of nodes in which to find.</param>
   Private Function GetTreeNodeFromLibraryNode(ByVal libraryNode As CodeLibraryNode, ByVal fromNodes As UltraWinTree.TreeNodesCollection) As UltraWinTree.UltraTreeNode

      ' Depth-first search that compares tags by reference. Every lookup may visit the whole tree.
      For Each node As UltraWinTree.UltraTreeNode In fromNodes
         If node.Tag Is libraryNode Then
            Return node
         End If

         Dim onChildrenNode As UltraWinTree.UltraTreeNode = GetTreeNodeFromLibraryNode(libraryNode, node.Nodes)

         If Not onChildrenNode Is Nothing Then
            Return onChildrenNode
         End If
      Next

      Return Nothing
   End Function

   ''' <summary>
   ''' Checks if at least one parent of the node is selected.
   ''' </summary>
   ''' <param name="node">The node to check.</param>
   Private Function IsAnyParentSelected(ByVal node As UltraWinTree.UltraTreeNode) As Boolean
      Dim parent As UltraWinTree.UltraTreeNode
      Dim parentSelected As Boolean = False

      parent = node.Parent

      ' Walks up to the root. DragOver uses this to refuse a drop onto a folder whose ancestor is
      ' part of the selection being dragged, which would move a node into its own subtree.
      While Not parent Is Nothing
         If parent.Selected Then
            parentSelected = True
            Exit While
         End If

         parent = parent.Parent
      End While

      Return parentSelected
   End Function

   ''' <summary>
   ''' Starts the drag.
   ''' </summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   Private Sub treeView_SelectionDragStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles treeView.SelectionDragStart
      Dim dragInfos As New List(Of CodeLibraryDragInfo)

      ' Library roots are never dragged, so a selection made only of roots starts no drag.
      For Each TreeNode As UltraWinTree.UltraTreeNode In treeView.SelectedNodes
         If Not TypeOf TreeNode.Tag Is Model.CodeLibrary.CodeLibrary Then
            dragInfos.Add(New CodeLibraryDragInfo(CType(TreeNode.Tag, CodeLibraryNode)))
         End If
      Next

      If dragInfos.Count > 0 Then
         ' set global 
         Me.m_CodeLibraryDragInfo = dragInfos
         ' DoDragDrop blocks until the drop ends. m_CodeLibraryDragInfo is set first so
         ' GiveFeedback can choose a cursor during the drag.
         Dim result As DragDropEffects = Me.treeView.DoDragDrop(dragInfos, DragDropEffects.Copy Or DragDropEffects.Move)

         ' GiveFeedback builds the drag cursor once and reuses LastCursorCreated for the rest of
         ' the drag. Disposing it once DoDragDrop returns lets the next drag build a new cursor
         ' for its own nodes.
         Me.m_CursorManager.DisposeCursor()

         ' A result that includes Copy triggers the open or insert of a single dragged project or
         ' snippet. Inside the tree, Copy is the effect DragOver gives when a dragged node comes
         ' from a locked library.
         If (result And DragDropEffects.Copy) = DragDropEffects.Copy Then
            Me.ProcessDraggedCodeLibraryNode(dragInfos)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Adds a node where the mouse is.
   ''' </summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   Private Sub treeView_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles treeView.DragOver
      Dim containsLockedNodes As Boolean

      ' Only this control's drag list or a file drop is accepted. Any other data clears the drop
      ' highlight and is refused.
      If e.Data.GetDataPresent(GetType(List(Of CodeLibraryDragInfo))) Then
         Dim list As List(Of CodeLibraryDragInfo) = CType(e.Data.GetData(GetType(List(Of CodeLibraryDragInfo))), List(Of CodeLibraryDragInfo))

         For Each dragInfo As CodeLibraryDragInfo In list
            ' One locked source node is enough to turn the whole drop into a Copy.
            If dragInfo.CodeLibraryNode.CodeLibrary.Locked Then
               containsLockedNodes = True
               Exit For
            End If
         Next

      ElseIf Not e.Data.GetDataPresent("FileDrop", True) Then
         e.Effect = DragDropEffects.None
         Me.m_DrawFilter.ClearDropHighlight()
         Exit Sub

      End If

      Dim clientMouseLocation As Point = Me.treeView.PointToClient(New Point(e.X, e.Y))
      Dim canDrop As Boolean = True
      Dim clickedNode As UltraWinTree.UltraTreeNode = treeView.GetNodeFromPoint(clientMouseLocation)

      If e.Data.GetDataPresent("FileDrop", True) Then
         ' Make sure the files can be dropped
         Dim filesDropped As Array = CType(e.Data.GetData("FileDrop", True), Array)
         canDrop = False
         ' One valid entry is enough to allow the drop. AddDroppedFiles skips the entries that are
         ' not folders, snippets or projects.
         For Each filePath As String In filesDropped
            ' Any existing directory counts as valid here, whatever it contains.
            If Directory.Exists(filePath) OrElse
               CBool(FileExtensionsManager.Instance.IsCodeSnippetOpenExtension(Path.GetExtension(filePath))) OrElse
               CBool(FileExtensionsManager.Instance.IsProjectOpenExtension(Path.GetExtension(filePath))) Then

               ' At least one of the dropped file is valid
               canDrop = True
               Exit For
            End If
         Next
      End If

      If Not canDrop Then
         e.Effect = DragDropEffects.None
         Me.m_DrawFilter.ClearDropHighlight()
         Exit Sub
      End If

      If clickedNode Is Nothing Then
         e.Effect = DragDropEffects.None

      Else
         Dim nodeAtPoint As CodeLibraryNode = CType(clickedNode.Tag, CodeLibraryNode)

         ' Only library roots and folders accept drops. Projects and snippets do not, so dropping
         ' onto them shows no drop line.
         If Not nodeAtPoint.CodeLibrary.Locked AndAlso
                    TypeOf nodeAtPoint Is Model.CodeLibrary.CodeLibrary Then

            ' The drop highlight follows the mouse within the accepted node.
            e.Effect = CType(IIf(containsLockedNodes, DragDropEffects.Copy, DragDropEffects.Move), DragDropEffects)

            ' Set new bottom drop line
            Me.m_DrawFilter.SetDropHighlightNode(clickedNode, clientMouseLocation)

         ElseIf Not nodeAtPoint.CodeLibrary.Locked AndAlso
                   TypeOf nodeAtPoint Is CodeLibraryFolder AndAlso
                   Not Me.IsAnyParentSelected(clickedNode) Then

            e.Effect = CType(IIf(containsLockedNodes, DragDropEffects.Copy, DragDropEffects.Move), DragDropEffects)

            ' Set new bottom drop line
            Me.m_DrawFilter.SetDropHighlightNode(clickedNode, clientMouseLocation)

         Else

            e.Effect = DragDropEffects.None

            ' Clear drop line
            Me.m_DrawFilter.ClearDropHighlight()

         End If
      End If
   End Sub

   ''' <summary>Called when a node was dropped on the treeview.</summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   Private Sub treeView_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles treeView.DragDrop
      ' A file drop is checked first. Node drags are handled only when no file list is present.
      If e.Data.GetDataPresent("FileDrop", True) Then
         ' Handle files
         Me.AddDroppedFiles(e.Data, New Point(e.X, e.Y))

      Else
         ' Handle code library node
         Dim dragInfos As List(Of CodeLibraryDragInfo) = CType(e.Data.GetData(GetType(List(Of CodeLibraryDragInfo))), List(Of CodeLibraryDragInfo))
         Dim list As New List(Of CodeLibraryNode)

         If Not dragInfos Is Nothing Then
            For Each dragInfo As CodeLibraryDragInfo In dragInfos
               list.Add(dragInfo.CodeLibraryNode)
            Next

            Dim dropNodeUnderMouse As UltraWinTree.UltraTreeNode = treeView.GetNodeFromPoint(Me.treeView.PointToClient(New Point(e.X, e.Y)))
            Dim intoNode As CodeLibraryNode = Nothing

            If Not dropNodeUnderMouse Is Nothing Then
               intoNode = CType(dropNodeUnderMouse.Tag, CodeLibraryNode)
            End If

            Me.MoveLibraryNodes(list, intoNode)

            dragInfos.Clear()
         End If
      End If

      ' Always clear drop line even in error case
      Me.m_DrawFilter.ClearDropHighlight()
   End Sub

   ''' <summary>Called when the drag leaves the treeview.</summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   Private Sub treeView_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeView.DragLeave
      Me.m_DrawFilter.ClearDropHighlight()
   End Sub

   ''' <summary>
   ''' Moves the library node.
   ''' </summary>
   ''' <param name="nodesToMove">The nodes to move.</param>
   ''' <param name="intoNode">The node into which we want to move.</param>
   Private Sub MoveLibraryNodes(ByVal nodesToMove As List(Of CodeLibraryNode), ByVal intoNode As CodeLibraryNode)
      treeView.SelectedNodes.Clear()

      For Each Node As CodeLibraryNode In nodesToMove
         Dim intoNodeCollection As CodeLibraryNodeCollection = Nothing

         ' Dropping a node onto itself leaves the target collection Nothing, and that node is
         ' skipped.
         If Not intoNode Is Nothing AndAlso Not intoNode Is Node Then
            intoNodeCollection = intoNode.Nodes
         End If


         If Not intoNodeCollection Is Nothing Then
            ' Check if a node with the same name already exists
            Dim checkSameNodesUnderNodes As CodeLibraryNode = intoNodeCollection(Node.Name)

            ' A name clash with the same node is allowed, so dropping a node back into its current
            ' parent does not report an error.
            If Not checkSameNodesUnderNodes Is Nothing AndAlso
               Not checkSameNodesUnderNodes Is Node Then

               ' A node with the same name already exists
               MessageBox.Show(String.Format(UI_Strings.CodeLibraryManager_treeView_DragDrop_NodeAlreadyExists, Node.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            Else
               Dim nodeCopied As CodeLibraryNode
               ' Nodes from a locked library are copied, so the locked library keeps its content.
               ' Nodes from unlocked libraries are moved.
               If Node.CodeLibrary.Locked Then
                  nodeCopied = Node.CopyTo(intoNode)
               Else
                  Node.MoveTo(intoNode)
                  nodeCopied = Node
               End If
               ' The selection was cleared before the loop, so only the nodes placed by this drop
               ' end up selected. The last of them becomes the active node.
               Dim treeNode As UltraWinTree.UltraTreeNode = GetTreeNodeFromLibraryNode(nodeCopied, treeView.Nodes)

               If Not treeNode Is Nothing Then
                  treeNode.Selected = True
                  treeView.ActiveNode = treeNode
               End If
            End If
         End If
      Next

   End Sub

   ''' <summary>Adds the dropped files in the tree.</summary>
   ''' <param name="data">The data with the files.</param>
   ''' <param name="position">The position.</param>
   Private Sub AddDroppedFiles(ByVal data As IDataObject, ByVal position As Point)
      Dim filesDropped As Array = CType(data.GetData("FileDrop", True), Array)
      Dim dropNodeUnderMouse As UltraWinTree.UltraTreeNode = treeView.GetNodeFromPoint(Me.treeView.PointToClient(position))
      Dim nodeUnderMouse As CodeLibraryNode = CType(dropNodeUnderMouse.Tag, CodeLibraryNode)
      Dim nodeToStoreInto As CodeLibraryNodeCollection = CType(dropNodeUnderMouse.Tag, CodeLibraryNode).Nodes

      For Each filePath As String In filesDropped
         If Directory.Exists(filePath) Then
            ' A dropped folder is refused when its path contains the target library's path,
            ' compared case-insensitively. Importing it would copy files from the library back
            ' into the same library.
            If filePath.ToLower.Contains(nodeUnderMouse.CodeLibrary.Path.ToLower) Then
               MessageBox.Show(My.Resources.UI_Strings.CodeLibraryManager_AddDroppedFiles_CannotDragFolders, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
               AddFilesFromFolder(filePath, nodeToStoreInto)
            End If

         ElseIf CBool(FileExtensionsManager.Instance.IsCodeSnippetOpenExtension(Path.GetExtension(filePath))) Then
            AddCodeSnippetFromFile(filePath, nodeToStoreInto, False)

         ElseIf CBool(FileExtensionsManager.Instance.IsProjectOpenExtension(Path.GetExtension(filePath))) Then
            AddProjectFromFile(filePath, nodeToStoreInto, False)

         End If
      Next
   End Sub

   ''' <summary>
   '''  Adds all files of the folder and create a node for each folders.
   ''' </summary>
   ''' <param name="folder">The folder with the files to add.</param>
   ''' <param name="intoNodes">The collection of nodes where to add the new node.</param>
   Private Sub AddFilesFromFolder(ByVal folder As String, ByVal intoNodes As CodeLibraryNodeCollection)
      Dim folderName As String = Path.GetFileName(folder)
      Dim newFolderNode As CodeLibraryFolder

      ' A folder that already exists under the same name is merged into, not duplicated. Its files
      ' are added to the existing folder node.
      If intoNodes.Contains(folderName) Then
         intoNodes = intoNodes.Item(folderName).Nodes
      Else
         newFolderNode = New CodeLibraryFolder(folderName)
         intoNodes.Add(newFolderNode)
         newFolderNode.Rename(folderName)
         intoNodes = newFolderNode.Nodes
      End If

      ' Add files
      For Each filePath As String In Directory.GetFiles(folder)
         If CBool(FileExtensionsManager.Instance.IsCodeSnippetOpenExtension(Path.GetExtension(filePath))) Then
            AddCodeSnippetFromFile(filePath, intoNodes, False)

         ElseIf CBool(FileExtensionsManager.Instance.IsProjectOpenExtension(Path.GetExtension(filePath))) Then
            AddProjectFromFile(filePath, intoNodes, False)

         End If
      Next

      ' Add folders
      For Each subFolder As String In Directory.GetDirectories(folder)
         AddFilesFromFolder(subFolder, intoNodes)
      Next
   End Sub

   ''' <summary>
   ''' Processes the dragged information.
   ''' </summary>
   ''' <param name="dragInfos">The information supplied.</param>
   Private Sub ProcessDraggedCodeLibraryNode(ByVal dragInfos As List(Of CodeLibraryDragInfo))
      ' Only single-node drags act. Projects open in the application, and snippets are inserted
      ' into the drawing, keeping their own location while Shift is held.
      If dragInfos.Count = 1 Then
         If TypeOf dragInfos(0).CodeLibraryNode Is CodeLibraryProject Then
            ' This opens the first selected tree node, which is the dragged project when the drag
            ' started from a single selection.
            OpenSelectedProject()

         ElseIf TypeOf dragInfos(0).CodeLibraryNode Is CodeLibrarySnippet Then
            Me.AddCodeSnippetInDrawing(CType(dragInfos(0).CodeLibraryNode, CodeLibrarySnippet), My.Computer.Keyboard.ShiftKeyDown)

         End If
      End If
   End Sub

   ''' <summary>
   ''' Adds a code snippet in the drawing in the drawing under cursor.
   ''' </summary>
   ''' <param name="snippetNode">The snippet node.</param>
   ''' <param name="keepOriginalLocation">Whether to keep the own location of the code snippet.</param>
   Private Sub AddCodeSnippetInDrawing(ByVal snippetNode As CodeLibrarySnippet, ByVal keepOriginalLocation As Boolean)
      ' If the mouse is not over a drawing, the snippet is not inserted.
      Dim controller As DrawingDocumentController = TryCast(Me.Application.ProjectManager.GetDocumentControllerFromPoint(Control.MousePosition), DrawingDocumentController)

      If (Not controller Is Nothing) Then
         Dim mouseLocationOnDrawing As New Point
         'Point(0,0) will be considered as keep default CS position
         If Not keepOriginalLocation Then
            'Get drawing coordinates pressed by mouse button
            mouseLocationOnDrawing = CType(controller.View, DrawingForm).editor.ScreenToClient(Control.MousePosition)
         End If

         Me.Application.CopyManager.AddCodeSnippetInDrawing(controller, snippetNode.Snippet, mouseLocationOnDrawing, False, False)
      End If
   End Sub

   ''' <summary>
   ''' Exports a snippet node to a drawing mode.
   ''' </summary>
   ''' <param name="snippetNode">The snippet node.</param>
   ''' <returns>The list of <see cref="IGraphicalObject"/>.</returns>
   Private Function GetCodeSnippetForDrawing(ByVal snippetNode As Braretix.Gpl.Model.CodeLibrary.CodeLibrarySnippet) As List(Of IGraphicalObject)
      ' Collects the snippet's graphical objects into a new list to render the drag cursor image.
      Dim dragObjects As New List(Of IGraphicalObject)

      For Each go As IGraphicalObject In snippetNode.Snippet.Snippet
         dragObjects.Add(go)
      Next

      Return dragObjects
   End Function

#End Region

#Region " DrawFilter Events "

   ''' <summary>Called when the buffer needs to be invalidated.</summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   Private Sub m_DrawFilter_Invalidate(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_DrawFilter.Invalidate
      Me.treeView.Invalidate()
   End Sub

   ''' <summary>Called when querying for drop state.</summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   Private Sub m_DrawFilter_QueryStateAllowedForNode(ByVal sender As Object, ByVal e As Utils.TreeViewDrawFilter.QueryStateAllowedForNodeEventArgs) Handles m_DrawFilter.QueryStateAllowedForNode
      ' Drop lines are drawn only on folders and library roots, matching the targets DragOver
      ' accepts.
      If TypeOf e.Node.Tag Is CodeLibraryFolder Then
         e.StatesAllowed = DropLinePosition.OnNode
      ElseIf TypeOf e.Node.Tag Is Model.CodeLibrary.CodeLibrary Then
         e.StatesAllowed = DropLinePosition.OnNode
      Else
         e.StatesAllowed = DropLinePosition.None
      End If
   End Sub

#End Region

#Region " Own Events "

   Public Event SelectedNodeChanged(ByVal sender As Object, ByVal e As Braretix.Gpl.Model.CodeLibrary.CodeLibraryNodeEventArgs)

   ''' <summary>Raises the SelectedNodeChanged event.</summary>
   ''' <param name="e">The event arguments.</param>
   Protected Overridable Sub OnSelectedNodeChanged(ByVal e As Braretix.Gpl.Model.CodeLibrary.CodeLibraryNodeEventArgs)
      RaiseEvent SelectedNodeChanged(Me, e)
   End Sub

   ''' <summary>
   ''' Sets the cursor shown while dragging code library nodes.
   ''' </summary>
   ''' <param name="sender">The sender.</param>
   ''' <param name="e">The event arguments.</param>
   ''' <remarks></remarks>
   Private Sub treeView_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles treeView.GiveFeedback
      ' The cursor for this drag already exists, so it is reused and not built again.
      If Not Me.m_CursorManager.LastCursorCreated Is Nothing Then
         e.UseDefaultCursors = False
         Cursor.Current = Me.m_CursorManager.LastCursorCreated

      Else
         ' The cursor image depends on the first dragged node. Projects and snippets each get
         ' their own image.
         If Not m_CodeLibraryDragInfo Is Nothing AndAlso m_CodeLibraryDragInfo.Count <> 0 Then
            e.UseDefaultCursors = False

            ' The cursor image source may be gone or disposed, for example during shutdown. Then
            ' no custom cursor is built.
            If Not GlobalManager.Instance Is Nothing AndAlso Not GlobalManager.Instance.Disposed Then
               Select Case True
                  Case TypeOf m_CodeLibraryDragInfo(0).CodeLibraryNode Is CodeLibraryProject
                     ' Cloning lets the Using block dispose its own copy, not the bitmap
                     ' GetApplicationImage returned.
                     Using image As Bitmap = CType(GplApplication.GetApplicationImage("Project32").Clone, Bitmap)

                        Using imageCursor As Bitmap = GlobalManager.Instance.GetCursorSourceImage(image, "Open Project")
                           Cursor.Current = Me.m_CursorManager.CreateCursor(imageCursor)
                        End Using
                     End Using

                  Case TypeOf m_CodeLibraryDragInfo(0).CodeLibraryNode Is CodeLibrarySnippet
                     Using imageCursor As Bitmap = GlobalManager.Instance.GetCursorSourceImage(GetCodeSnippetForDrawing(CType(m_CodeLibraryDragInfo(0).CodeLibraryNode, CodeLibrarySnippet)))
                        Cursor.Current = Me.m_CursorManager.CreateCursor(imageCursor)
                     End Using

               End Select
            End If
         End If
      End If
   End Sub

#End Region

   Private Sub m_SearchTextBox_EditorButtonClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles m_SearchTextBox.EditorButtonClick
      ' Clearing the text fires TextChanged, which runs the search again with empty text and shows
      ' all nodes.
      Me.m_SearchTextBox.Clear()
      Me.treeView.Focus()
   End Sub

   Private Sub m_SearchTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SearchTextBox.TextChanged
      PerformSearch(Me.m_SearchTextBox.Text)
      ' Test if text is empty, hide delete button, else show
      Me.m_SearchTextBox.ButtonsRight(0).Visible = Not String.IsNullOrEmpty(Me.m_SearchTextBox.Text)
   End Sub

   Private Sub PerformSearch(ByVal SearchText As String)

      If Me.treeView IsNot Nothing AndAlso m_SearchTextBox IsNot Nothing Then

         Try
            LayoutLogic.SuspendLayout(Me.treeView)
            ' The tree is collapsed before filtering and fully expanded afterwards only for a
            ' non-empty search, so clearing the search leaves the tree collapsed.
            Me.treeView.CollapseAll()
            ' An empty search text matches every node, because every string contains "". This
            ' shows all nodes again, apart from those SetBranchVisible hides in folders-only mode.
            ResetNodes(Me.treeView.Nodes, Me.m_SearchTextBox.Text.ToLower)
            ' Expand all filtered nodes (only if text is not empty)
            If Not String.IsNullOrEmpty(SearchText) Then
               Me.treeView.ExpandAll()
            End If

         Finally
            LayoutLogic.ResumeLayout(Me.treeView)
         End Try
      End If
   End Sub

   Private Sub ResetNodes(ByVal Nodes As TreeNodesCollection, ByVal searchtext As String)
      ' Parents are evaluated before their children. A parent that does not match is hidden first,
      ' then made visible again by SetBranchVisible when any descendant matches. Example: folder
      ' "HVAC" is hidden, its child "Pump A" matches "pump", and "HVAC" becomes visible again.
      For Each TN As UltraTreeNode In Nodes
         'Compare SearchText to node text
         If TN.Text.ToLower.Contains(searchtext) Then
            'Keep visible node and all parent nodes visible
            SetBranchVisible(TN)
         Else
            TN.Visible = False
         End If
         'And then do the same with every child node
         ResetNodes(TN.Nodes, searchtext)
      Next
   End Sub

   Private Sub SetBranchVisible(ByVal Node As UltraTreeNode)
      If Node IsNot Nothing Then
         ' In folders-only mode, a node not tagged as CodeLibraryFolder is hidden and the upward
         ' walk stops there, so its ancestors keep whatever visibility they already had.
         If Not Me.ShowFoldersOnly OrElse TypeOf Node.Tag Is CodeLibraryFolder Then
            Node.Visible = True
            SetBranchVisible(Node.Parent)
         Else
            Node.Visible = False
         End If
      End If
   End Sub

   Public Sub UpdateImages()
      If CustomizablePropertyManager.Exists(Me.GetType, "DeleteGray") Then
         Me.m_SearchTextBox.ButtonsRight(0).Appearance.Image = CustomizablePropertyManager.GetPropertyValue(Me.GetType, "DeleteGray")
      End If

   End Sub


#Region " Properties "

   ''' <summary>
   ''' Gets or sets the application object and loads its code libraries.
   ''' </summary>
   <Browsable(False),
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
   Public Property Application() As GplApplication
      Get
         Return Me.m_Application
      End Get

      Set(ByVal value As GplApplication)
         Me.m_Application = value
         ' Assigning the application reloads every library into the tree.
         Me.LoadCodeLibraries()
      End Set
   End Property

   ''' <summary>
   ''' Gets or sets whether to display the locked code libraries.
   ''' </summary>
   <Utils.DCDescription("Whether to display locked code libraries."),
     Utils.DCCategory("General_CategoryAttribute_CompanyName"),
     DefaultValue(True)>
   Public Property DisplayLockedLibraries() As Boolean
      Get
         Return Me.m_DisplayLockedLibraries
      End Get

      Set(ByVal value As Boolean)
         ' Takes effect on the next LoadCodeLibraries, since the tree is not reloaded here.
         Me.m_DisplayLockedLibraries = value
      End Set
   End Property

   ''' <summary>
   ''' Gets or sets whether to show the folder only and no code library.
   ''' </summary>
   <Utils.DCDescription("CodeLibraryManager_ShowFolderOnly_DescriptionAttribute"),
     Utils.DCCategory("General_CategoryAttribute_CompanyName"),
     DefaultValue(False)>
   Public Property ShowFoldersOnly() As Boolean
      Get
         Return Me.m_ShowFoldersOnly
      End Get

      Set(ByVal value As Boolean)
         ' Takes effect on the next load or search, since the tree is not reloaded here.
         Me.m_ShowFoldersOnly = value
      End Set
   End Property

   ''' <summary>
   ''' <para>Gets or sets if names should be editable.</para>
   ''' </summary>
   <Utils.DCDescription("CodeLibraryManager_LabelEdit_DescriptionAttribute"),
     Utils.DCCategory("General_CategoryAttribute_CompanyName"),
     DefaultValue(False)>
   Public Property LabelEdit() As Boolean
      Get
         Return CBool(IIf(treeView.Override.LabelEdit = DefaultableBoolean.True, True, False))
      End Get
      Set(ByVal value As Boolean)
         If value Then
            treeView.Override.LabelEdit = DefaultableBoolean.True
         Else
            treeView.Override.LabelEdit = DefaultableBoolean.False
         End If
      End Set
   End Property

   ''' <summary>
   ''' <para>Gets or sets whether the treeview can drag nodes.</para>
   ''' </summary>
   ''' <value></value>
   ''' <remarks></remarks>
   Public Overrides Property AllowDrop() As Boolean
      Get
         ' Reports the tree's own AllowDrop value, and assignments are ignored.
         Return Me.treeView.AllowDrop
      End Get

      Set(ByVal value As Boolean)
         'Does nothing
      End Set
   End Property

   ''' <summary>
   ''' Gets or sets whether the treeview is hot.
   ''' </summary>
   <Utils.DCDescription("CodeLibraryManager_HotTracking_DescriptionAttribute"),
     Utils.DCCategory("General_CategoryAttribute_CompanyName"),
     DefaultValue(False)>
   Public Property HotTracking() As Boolean
      Get
         Return CBool(IIf(Me.treeView.Override.HotTracking = DefaultableBoolean.True, True, False))
      End Get

      Set(ByVal value As Boolean)
         If value Then
            Me.treeView.Override.HotTracking = DefaultableBoolean.True
         Else
            Me.treeView.Override.HotTracking = DefaultableBoolean.False
         End If
      End Set
   End Property

   ''' <summary>
   ''' Gets or sets whether to display a context menu for the control.
   ''' </summary>
   <Utils.DCDescription("CodeLibraryManager_ProvideContextMenu_DescriptionAttribute"),
     Utils.DCCategory("General_CategoryAttribute_CompanyName"),
     DefaultValue(True)>
   Public Property ProvideContextMenu() As Boolean
      Get
         Return Me.utmMain.Enabled
      End Get
      Set(ByVal value As Boolean)
         ' Disabling the toolbars manager also turns off the tree's context menu.
         Me.utmMain.Enabled = value
      End Set
   End Property

   <Utils.DCDescription("CodeLibraryManager_MaximumHeight_DescriptionAttribute"),
     Utils.DCCategory("General_CategoryAttribute_CompanyName"),
     DefaultValue(200)>
   Public Property MaximumHeight() As Integer
      Get
         Return Me.m_MaximumHeight
      End Get
      Set(ByVal value As Integer)
         Me.m_MaximumHeight = value
      End Set
   End Property

   Public Property WatchFileForChange() As Boolean
      Get
         Return Me.m_WatchFileForChange
      End Get

      Set(ByVal value As Boolean)
         Me.m_WatchFileForChange = value
      End Set
   End Property

#End Region

End Class
End Namespace
