' Runs the main window of a toolbox-building editor, which opens, edits, saves and builds a
' project made of a root Component holding Containers that in turn hold Snippets. The open project
' lives in m_Toolbox, and SetToolboxProject swaps it, clears both views and hooks the model's
' events. From then on, model changes reach the utvToolbox tree and the uExp explorer bar through
' the ObjectAdded, ObjectRemoved, PropertyChanged and ProgramaticNameChanging handlers. Tree nodes
' are keyed by type name plus ProgramaticName, and explorer-bar groups and items by
' ProgramaticName alone, so a rename must rekey both before the name changes. Any action that
' replaces the project goes through CloseToolBox first, which may ask to save and can cancel.
' Project files are read with a SoapFormatter limited by a nested binder, and recent paths are
' kept in the MRUProjects setting and mirrored into a menu.
Option Explicit On

Imports Braretix.Gpl.ToolboxBuilder.Model
Imports System.Reflection
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Soap
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Info.Odm
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinExplorerBar
Imports System.Collections.Specialized
Imports Braretix.Win.Forms

''' <summary>
''' Form class whose menu tools, tree, explorer bar, property grid, status bar and build output box
''' are all driven from the handlers below; the menu's enabled state is recomputed from m_Toolbox,
''' m_Building and the first selected tree node.
''' </summary>
Public Class Generator

#Region "Constants"
    '---------------------------------------------------------------------------
    ' Private Constants
    '---------------------------------------------------------------------------
    Private Const MaxMRUItems As Integer = 15
#End Region

#Region "Private Members"
    '---------------------------------------------------------------------------
    ' Private Members
    '---------------------------------------------------------------------------
    Private m_Building As Boolean
    ''' <summary>
    ''' The project being edited, or Nothing when none is open; only SetToolboxProject assigns it,
    ''' so handler hookup always follows the current value.
    ''' </summary>
    Private m_Toolbox As Model.Component
#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Startup order matters: extension assemblies are loaded before the closing
    ''' CustomizablePropertyManager call so that call can find types they define, and the MRU menu
    ''' is built from saved settings before the window shows.
    ''' </summary>
    Private Sub Generator_Load( _
    ByVal sender As Object, _
    ByVal e As EventArgs) _
    Handles MyBase.Load

        ' Set help correct Namespace
        Me.HelpProvider1.HelpNamespace = Me.GetHelpFileName()

        ' Load available extensions
        Me.LoadExtensions()

        ' Set the Application Name, to avoid getting the name of the entry assembly.
        '
        ApplicationInformation.ApplicationName = "Toolbox Builder"

        ' Define Application Icon
        '
        Me.Icon = OdmInfo.MainIcon

        ' Send all errors to the Nlog trace file.
        '
        ErrorManager.UseNLog = True

        ' Set the label edit style for the toolbox categories and keep the selection.
        '
        Me.utvToolbox.HideSelection = False
        ' Single selection keeps SelectedNodes(0), which every tool action reads, pointing at one
        ' node.
        Me.utvToolbox.Override.SelectionType = Infragistics.Win.UltraWinTree.SelectType.SingleAutoDrag
        ' In-place label editing is what RenameNode starts with BeginEdit; the edited text is
        ' written back to the model in utvToolbox_AfterLabelEdit.
        Me.utvToolbox.Override.LabelEdit = Infragistics.Win.DefaultableBoolean.True
        Me.utvToolbox.Override.Sort = CType(1, Infragistics.Win.UltraWinTree.SortType)

        ' Initialise the toolbars status
        '
        Me.utmMain.Tools("Toolbox").SharedProps.Enabled = False
        ' No project is open at startup, so every child of the Toolbox popup is disabled along
        ' with the popup itself.
        For Each uTool As Infragistics.Win.UltraWinToolbars.ToolBase In CType(Me.utmMain.Tools("Toolbox"), Infragistics.Win.UltraWinToolbars.PopupMenuTool).Tools
            uTool.SharedProps.Enabled = Me.utmMain.Tools("Toolbox").SharedProps.Enabled
        Next

        Me.utmMain.Tools("Build").SharedProps.Enabled = False
        ' The Build popup and its children start disabled too, until ActivateOrDeactivateTools
        ' finds an open project.
        For Each uTool As Infragistics.Win.UltraWinToolbars.ToolBase In CType(Me.utmMain.Tools("Build"), Infragistics.Win.UltraWinToolbars.PopupMenuTool).Tools
            uTool.SharedProps.Enabled = Me.utmMain.Tools("Build").SharedProps.Enabled
        Next

        ' Initialise the Explorer Bar for the snipets
        '
        Me.uExp.ShowDefaultContextMenu = False
        Me.uExp.Style = Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarStyle.VisualStudio2005Toolbox
        ' Explorer-bar groups and items mirror containers and snippets, and drag-copy of items is
        ' allowed while group dragging and dropping onto groups are turned off.
        Me.uExp.ViewStyle = CType(6, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarViewStyle)
        Me.uExp.ItemSettings.Indent = 15
        Me.uExp.GroupSettings.ItemSort = CType(1, Infragistics.Win.UltraWinExplorerBar.ItemSortType)
        Me.uExp.ItemSettings.AllowDragCopy = CType(1, Infragistics.Win.UltraWinExplorerBar.ItemDragStyle)
        Me.uExp.GroupSettings.AllowDrag = Infragistics.Win.DefaultableBoolean.False
        Me.uExp.GroupSettings.AllowItemDrop = Infragistics.Win.DefaultableBoolean.False
        Me.uExp.ItemSettings.AllowDragMove = CType(1, Infragistics.Win.UltraWinExplorerBar.ItemDragStyle)

        '
        ' refresh mru tree display
        Me.RefreshMRU()

        ' Extensions (keep this at the bottom of the sub)
        '
        CustomizablePropertyManager.InvokeMethod("Window", Me)

    End Sub

    ''' <summary>
    ''' Loads every .dll in the Extensions folder next to the executable into the process; nothing
    ''' here uses the loaded types directly.
    ''' </summary>
    Private Sub LoadExtensions()

        Dim extensionPath As String = Path.Combine(My.Application.Info.DirectoryPath, "Extensions")

        ' Check extensionDirectory contains *.dll
        If Directory.Exists(extensionPath) Then

            ' A missing folder is skipped entirely, and any file that fails to load is ignored so
            ' the remaining files still load.
            For Each extension As String In Directory.GetFiles(extensionPath, "*.dll")
                Try
                    Assembly.LoadFrom(extension)
                Catch ex As Exception
                    ' Not an assembly or not valid
                End Try
            Next
        End If

    End Sub

    ''' <summary>
    ''' Closing is vetoed only when CloseToolBox returns Cancel, meaning the user cancelled the save
    ''' prompt or the Save As dialog; on Yes, No or Ok the project has already been cleared.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)

        e.Cancel = Me.CloseToolBox() = MsgBoxResult.Cancel

        MyBase.OnClosing(e)

    End Sub

    Private Sub utmMain_BeforeToolDropdown( _
    ByVal sender As Object, _
    ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) _
    Handles utmMain.BeforeToolDropdown

        ' Tool states are refreshed just before a menu opens, so they reflect the current
        ' selection and build state.
        Me.ActivateOrDeactivateTools()

    End Sub

    ''' <summary>
    ''' Computes enabled flags from three inputs: whether a project is open, whether a build is
    ''' running, and the type of the first selected node's Tag. For example, with a snippet
    ''' selected, AddSnippet is disabled because it needs a container, while Remove, Rename and
    ''' Properties are enabled.
    ''' </summary>
    Private Sub ActivateOrDeactivateTools()

        Dim toolboxOpen As Boolean = (m_Toolbox IsNot Nothing)

        Dim componentOrContainerSelected As Boolean
        Dim containerSelected As Boolean
        Dim snippetSelected As Boolean

        ' With nothing selected, all three type flags stay False, so only project-level tools can
        ' be enabled.
        If Me.utvToolbox.SelectedNodes.Count > 0 Then
            With Me.utvToolbox.SelectedNodes(0)
                snippetSelected = TypeOf (.Tag) Is Snippet
                containerSelected = TypeOf (.Tag) Is Model.Container
                componentOrContainerSelected = TypeOf (.Tag) Is Model.Component
            End With
        End If

        ' Update Menu
        '
        Me.utmMain.Tools("Close").SharedProps.Enabled = toolboxOpen
        Me.utmMain.Tools("Save").SharedProps.Enabled = toolboxOpen
        Me.utmMain.Tools("SaveAs").SharedProps.Enabled = toolboxOpen
        ' m_Building is set for the length of BuildToolbox, which keeps Build from starting while
        ' a build is running.
        Me.utmMain.Tools("Build").SharedProps.Enabled = toolboxOpen And Not m_Building

        For Each uTool As Infragistics.Win.UltraWinToolbars.ToolBase In CType(Me.utmMain.Tools("Build"), Infragistics.Win.UltraWinToolbars.PopupMenuTool).Tools
            uTool.SharedProps.Enabled = Me.utmMain.Tools("Build").SharedProps.Enabled
        Next

        Me.utmMain.Tools("Toolbox").SharedProps.Enabled = toolboxOpen
        Me.utmMain.Tools("AddContainer").SharedProps.Enabled = toolboxOpen And componentOrContainerSelected
        Me.utmMain.Tools("AddSnippet").SharedProps.Enabled = toolboxOpen And containerSelected
        ' The root Component is never removable from here, since Remove needs a container or a
        ' snippet.
        Me.utmMain.Tools("Remove").SharedProps.Enabled = toolboxOpen And (containerSelected Or snippetSelected)
        Me.utmMain.Tools("Rename").SharedProps.Enabled = toolboxOpen And (componentOrContainerSelected Or containerSelected Or snippetSelected)
        Me.utmMain.Tools("Properties").SharedProps.Enabled = toolboxOpen And (componentOrContainerSelected Or containerSelected Or snippetSelected)

    End Sub

    ''' <summary>
    ''' Dispatches menu clicks by tool key. InvalidSnippetContentException is shown to the user as a
    ''' warning, and any other exception, including one rethrown by BuildToolbox, is logged through
    ''' ErrorManager instead of reaching the form.
    ''' </summary>
    Private Sub utmMain_ToolClick( _
    ByVal sender As Object, _
    ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) _
    Handles utmMain.ToolClick

        Try
            Select Case e.Tool.Key
                Case "AddSnippet"
                    ' The Add, Remove, Rename and Properties branches read SelectedNodes(0);
                    ' ActivateOrDeactivateTools enables those tools only when a node of a suitable
                    ' type is selected.
                    Me.AddSnipet(Me.utvToolbox.SelectedNodes(0))
                Case "AddContainer"
                    Me.AddGroup()
                Case "NewToolbox"
                    Me.OpenNewToolbox()
                Case "Remove"
                    Me.RemoveNode(Me.utvToolbox.SelectedNodes(0), True)
                Case "Rename"
                    Me.RenameNode(Me.utvToolbox.SelectedNodes(0))
                Case "Quit"
                    Me.Close()
                Case "BuildToolbox"
                    Me.BuildToolbox()
                Case "ShowBuildWindow"
                    Me.udmMain.PaneFromControl(Me.pnlBuild).Show()
                    Me.udmMain.PaneFromControl(Me.pnlBuild).Activate()
                Case "Save"
                    Me.SaveToolbox()
                Case "SaveAs"
                    Me.SaveToolboxAs()
                Case "OpenToolboxProject"
                    Me.OpenToolboxProject()
                Case "OpenToolboxFolder"
                    Me.OpenToolboxFolder()
                Case "Close"
                    Me.CloseToolBox()
                Case "Properties"
                    Me.pgProperties.SelectedObject = Me.utvToolbox.SelectedNodes(0).Tag
                Case "Contents"
                    HelpProvider.ShowHelpUsingAPI(Me.GetHelpFileName(), 500)
                Case "ClearText"
                    Me.rtbBuildOutput.Clear()
                Case Else
                    ' MRU entries have keys Project#0, Project#1 and so on, and their caption
                    ' holds the full file path, which is what gets opened.
                    If e.Tool.Key.StartsWith("Project#") Then
                        Me.OpenToolbox(e.Tool.SharedProps.Caption)
                    End If
            End Select

        Catch ex As InvalidSnippetContentException
            MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Catch ex As Exception
            ErrorManager.LogError(ex)

        End Try

    End Sub

    ''' <summary>
    ''' A snippet's tree text is its Description, while containers and the root show
    ''' ProgramaticName, so the edited text is written to the matching property.
    ''' </summary>
    Private Sub utvToolbox_AfterLabelEdit( _
    ByVal sender As Object, _
    ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) _
    Handles utvToolbox.AfterLabelEdit

        Dim progObject As ProgramaticObject = CType(e.TreeNode.Tag, ProgramaticObject)
        Try
            If TypeOf progObject Is Snippet Then
                progObject.Description = e.TreeNode.Text
            Else
                progObject.ProgramaticName = e.TreeNode.Text
            End If
        Catch ex As Exception
            If TypeOf progObject Is Snippet Then
                e.TreeNode.Text = progObject.Description
            Else
                e.TreeNode.Text = progObject.ProgramaticName
            End If

            MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try

        ' Clearing and then setting the selection runs the selection path again, so the property
        ' grid and status bar pick up the edited value.
        e.TreeNode.ResetSelected()
        e.TreeNode.Selected = True

    End Sub

    Private Sub utvToolbox_AfterSelect( _
    ByVal sender As Object, _
    ByVal e As Infragistics.Win.UltraWinTree.SelectEventArgs) _
    Handles utvToolbox.AfterSelect

        Me.ActivateOrDeactivateTools()

        Me.UpdateStatusBar("")
        ' The property grid and status bar are updated only for a single new selection; otherwise
        ' the status stays blank.
        If e.NewSelections.Count = 1 Then
            Dim progObject As ProgramaticObject = TryCast(e.NewSelections(0).Tag, ProgramaticObject)
            Me.pgProperties.SelectedObject = progObject
            If Not progObject Is Nothing Then
                Me.UpdateStatusBar(progObject.Description)
            End If
            Me.utvToolbox.ActiveNode = e.NewSelections(0)
        End If

    End Sub

    ''' <summary>
    ''' A right-click selects the node under the pointer first, so context-menu tools, which act on
    ''' SelectedNodes(0), target that node instead of the previous selection.
    ''' </summary>
    Private Sub utvToolbox_MouseDown( _
    ByVal sender As Object, _
    ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles utvToolbox.MouseDown

        If e.Button = MouseButtons.Right Then
            Dim node As UltraTreeNode = Me.utvToolbox.GetNodeFromPoint(e.Location)
            If node IsNot Nothing Then
                node.Selected = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' A new, empty Component replaces the current project only after CloseToolBox has allowed it.
    ''' </summary>
    Private Sub OpenNewToolbox()

        If Me.CloseToolBox() = MsgBoxResult.Cancel Then
            Return
        End If

        Me.SetToolboxProject(New Model.Component())

    End Sub

    Private Sub OpenToolboxProject()

        Dim filename As String
        Using dialog As New OpenFileDialog
            dialog.Filter = "Toolbox files (*.tbx)|*.tbx"
            If dialog.ShowDialog() <> DialogResult.OK Then
                Return
            End If
            filename = dialog.FileName
        End Using

        Me.OpenToolbox(filename)

    End Sub

    ''' <summary>
    ''' The current project is closed first; if the user cancels, the file is not read at all.
    ''' </summary>
    Private Sub OpenToolbox(ByVal filename As String)

        If Me.CloseToolBox() = MsgBoxResult.Cancel Then
            Return
        End If
        ' The binder is installed both as Binder and as SurrogateSelector, so each type is checked
        ' when it is named in the file and again when its object is read; a file holding any other
        ' type fails with a SerializationException.
        Dim formatter As New SoapFormatter
        Dim binder As New ToolboxProjectBinder()
        formatter.Binder = binder
        formatter.SurrogateSelector = binder
        Using fs As New FileStream(filename, FileMode.Open, FileAccess.Read)
            Me.SetToolboxProject(DirectCast(formatter.Deserialize(fs), Braretix.Gpl.ToolboxBuilder.Model.Component))
        End Using
        ' The path is stored on the model so that a later Save writes back to this same file
        ' without asking.
        m_Toolbox.File = filename

        'Fill in tree
        For Each toolboxContainer As Model.Container In m_Toolbox.Containers
            ' Loaded objects are pushed into the views by calling the add handler directly. Each
            ' container comes before its snippets because a snippet's handler looks up its
            ' parent's tree node and explorer-bar group.
            Me.OnProgramaticObjectAdded(Me, New ProgramaticObjectEventArgs(toolboxContainer))

            For Each containerSnippet As Snippet In toolboxContainer.Snipets
                Me.OnProgramaticObjectAdded(Me, New ProgramaticObjectEventArgs(containerSnippet))
            Next
        Next

        ' Opening a file succesfully moves its path to the front of the MRU list.
        Me.AddProjectToMRU(filename)

    End Sub

    Private Sub OpenToolboxFolder()

        Process.Start("Explorer.exe ", Model.Utilities.DesignDirectory)

    End Sub

    ''' <summary>
    ''' Returns No when no project is open or it has no changes. Returns the user's answer or the
    ''' save result otherwise: No discards, Yes saves and yields Ok (or Cancel if the Save As dialog
    ''' is dismissed), and Cancel stops. For example, a changed project whose Save As dialog is
    ''' closed returns Cancel and stays open.
    ''' </summary>
    Private Function CloseToolBox() As MsgBoxResult

        Dim returnValue As MsgBoxResult = MsgBoxResult.No

        If m_Toolbox IsNot Nothing Then

            If m_Toolbox.HasChanged() Then

                ' Button3, Cancel, is the default, so pressing Enter keeps the project open.
                returnValue = CType(MessageBox.Show("Would you like to save the current toolbox project?", _
                                               ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, _
                                               MessageBoxIcon.Warning, MessageBoxDefaultButton.Button3), MsgBoxResult)

                If returnValue = MsgBoxResult.Cancel Then

                    Return returnValue

                ElseIf returnValue = MsgBoxResult.Yes Then

                    returnValue = Me.SaveToolbox()

                End If

            End If

        End If

        ' Any outcome other than Cancel clears the project and both views.
        If returnValue <> MsgBoxResult.Cancel Then

            Me.SetToolboxProject(Nothing)

        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' A project that has never been saved has an empty File, so it goes through Save As. Otherwise
    ''' it is written to its file and its path is moved to the MRU front.
    ''' </summary>
    Private Function SaveToolbox() As MsgBoxResult

        If m_Toolbox IsNot Nothing Then
            If String.IsNullOrEmpty(m_Toolbox.File) Then
                Return Me.SaveToolboxAs()
            Else
                m_Toolbox.Save()
                Me.AddProjectToMRU(m_Toolbox.File)
                Return MsgBoxResult.Ok
            End If
        End If

    End Function

    ''' <summary>
    ''' The chosen path is stored in File before SaveToolbox is called, so SaveToolbox then takes
    ''' its direct-save branch. Dismissing the dialog returns Cancel without touching the project.
    ''' </summary>
    Private Function SaveToolboxAs() As MsgBoxResult

        Using dialog As New SaveFileDialog
            dialog.Filter = "Toolbox files (*.tbx)|*.tbx"
            dialog.AddExtension = True

            If dialog.ShowDialog() <> DialogResult.OK Then
                Return MsgBoxResult.Cancel
            End If

            m_Toolbox.File = dialog.FileName
            Me.SaveToolbox()
            Return MsgBoxResult.Ok
        End Using

    End Function

    ''' <summary>
    ''' The new container reaches the tree and explorer bar only through the model's ObjectAdded
    ''' event, handled by OnProgramaticObjectAdded.
    ''' </summary>
    Private Sub AddGroup()

        m_Toolbox.AddNewContainer()

    End Sub

    ''' <summary>
    ''' Finds the container to add to: a selected snippet adds to its parent container, a selected
    ''' container adds to itself, and any other node, such as the root, adds nothing.
    ''' </summary>
    Private Sub AddSnipet(ByVal node As UltraTreeNode)

        Dim targetContainer As Model.Container = Nothing

        If TypeOf (node.Tag) Is Snippet Then
            targetContainer = CType(node.Parent.Tag, Model.Container)

        ElseIf TypeOf (node.Tag) Is Model.Container Then
            targetContainer = CType(node.Tag, Model.Container)

        Else
            Return

        End If

        Using dialog As New OpenFileDialog
            dialog.Filter = Me.GetCodeSnippetExtensionFilter()
            dialog.Multiselect = True
            ' Several files can be chosen; each is added on its own, so one failing file is
            ' reported and logged while the rest are still added.
            If dialog.ShowDialog() = DialogResult.OK Then
                Me.Cursor = Cursors.WaitCursor
                ' Lets the wait cursor repaint before adding snippets, which may take a while.
                Application.DoEvents()
                For Each fileName As String In dialog.FileNames
                    Try
                        m_Toolbox.AddNewSnipet(targetContainer, fileName)
                    Catch ex As Exception
                        Dim msg As String = "Could not add snippet " & fileName
                        MessageBox.Show(msg & ControlChars.NewLine & ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ErrorManager.LogErrorBackgroundOnly(ex, msg & " : ")
                    End Try
                Next
                Me.Cursor = Cursors.Default
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Builds an open-dialog filter from the semicolon-separated extension list. For example,
    ''' ".x;.y" becomes "*.x;*.y;", is trimmed to "*.x;*.y", and gives "Snippet Files
    ''' (*.x;*.y)|*.x;*.y".
    ''' </summary>
    Private Function GetCodeSnippetExtensionFilter()

        Dim extensions As String() = OdmInfo.CodeSnippetOpenExtensions.Split(";"c)
        Dim filter As String = String.Empty
        For Each ext As String In extensions
            filter &= "*" & ext & ";"
        Next

        Return String.Format("Snippet Files ({0})|{0}", filter.TrimEnd(";"c))

    End Function

    ''' <summary>
    ''' Removes a snippet or container from the model, asking first only when needUserConfirmation
    ''' is True; a root node matches neither branch and nothing happens. The tree and explorer bar
    ''' are updated afterwards by OnProgramaticObjectRemoved.
    ''' </summary>
    Private Sub RemoveNode(ByVal node As UltraTreeNode, ByVal needUserConfirmation As Boolean)

        Dim message As String = String.Empty
        Dim progObject As ProgramaticObject = CType(node.Tag, ProgramaticObject)

        If TypeOf progObject Is Snippet Then

            'node= snippet
            message &= "Are you sure you want to delete the snippet '" & progObject.ProgramaticName & "' ?"
            If (Not needUserConfirmation OrElse _
                MessageBox.Show(message, ApplicationInformation.ApplicationName, _
                                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then

                ' A snippet is removed through its parent container, taken from the parent tree
                ' node's Tag.
                m_Toolbox.RemoveSnipet(CType(node.Parent.Tag, Model.Container), CType(progObject, Snippet))

            Else
                Return
            End If

        ElseIf TypeOf progObject Is Model.Container Then

            'node = group
            If node.Nodes.Count <> 0 Then

                message &= "The group " & node.Text & " is not empty." & ControlChars.NewLine
                message &= "All its snippets need to be removed first." & ControlChars.NewLine & ControlChars.NewLine
                message &= "Are you sure you want to delete them?"
                ' For a non-empty group, one confirmation covers it and all of its snippets, and
                ' the children are then removed without further prompts.
                If Not needUserConfirmation OrElse _
                    MessageBox.Show(message, ApplicationInformation.ApplicationName, _
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' Always takes Nodes(0), because each removal takes that child node out of the
                    ' tree when the model reports it, so the count falls until the group is empty.
                    While node.Nodes.Count > 0
                        Me.RemoveNode(node.Nodes(0), False)
                    End While

                Else
                    Return
                End If

            Else

                message &= "Are you sure you want to delete the group '" & progObject.ProgramaticName & "' ?"
                ' For an empty group, the removal stops only when confirmation was requested and
                ' the answer was not Yes.
                If needUserConfirmation AndAlso _
                    MessageBox.Show(message, ApplicationInformation.ApplicationName, _
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Return
                End If
            End If

            m_Toolbox.RemoveContainer(CType(progObject, Model.Container))

        End If

    End Sub

    ''' <summary>
    ''' Only starts in-place editing; the new name is applied in utvToolbox_AfterLabelEdit.
    ''' </summary>
    Private Sub RenameNode(ByVal node As UltraTreeNode)

        If node IsNot Nothing Then
            node.BeginEdit()
        End If

    End Sub

    ''' <summary>
    ''' Builds the open project into its TargetFile. If that file already exists, the user must
    ''' agree to replace it, with No as the default button. Build output is shown live through the
    ''' BuildOutputReceived handler.
    ''' </summary>
    Private Sub BuildToolbox()

        Dim target As String = m_Toolbox.TargetFile

        If Not File.Exists(target) OrElse _
            MessageBox.Show("The Toolbox " & target & " already exists." & ControlChars.NewLine & "Do you want to replace it?", _
                            ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, _
                            MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

            ' Toolbox do not exists and dont yet request user confirmation to replace
            ' Or Toolbox exists and user confirm to replace
            m_Building = True
            ' DoEvents lets the wait cursor and the cleared status appear before the build starts.
            Me.Cursor = Cursors.WaitCursor
            Application.DoEvents()

            Me.UpdateStatusBar("Building Toolbox " + m_Toolbox.ProgramaticName + "...")
            ' Clear build output textbox
            Me.rtbBuildOutput.Clear()

            Dim builder As New Model.Builder(m_Toolbox)
            ' The handler is attached only for this call and removed on both the success and the
            ' failure path, so repeated builds don't stack handlers.
            AddHandler builder.BuildOutputReceived, AddressOf Me.OnProjectConfigBuildOutputReceived
            Try
                builder.Start()
            Catch ex As Exception
                ' On failure, the building flag and cursor are reset before the exception is
                ' rethrown to utmMain_ToolClick, which logs it.
                Me.UpdateStatusBar("Error during the build !", Color.Red)

                RemoveHandler builder.BuildOutputReceived, AddressOf Me.OnProjectConfigBuildOutputReceived

                m_Building = False
                Me.Cursor = Cursors.Default
                Throw
            End Try

            RemoveHandler builder.BuildOutputReceived, AddressOf Me.OnProjectConfigBuildOutputReceived

            m_Building = False
            Me.Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Runs on the UI thread by way of BeginInvoke. Each chunk of output is split on runs of three
    ''' spaces, and each piece becomes one line in the output box; for example, "a   b" is appended
    ''' as "a" and "b".
    ''' </summary>
    Private Sub AppendBuildOutput( _
    ByVal sender As Object, _
    ByVal e As DataReceivedEventArgs)

        If Not String.IsNullOrEmpty(e.Data) Then
            Dim lines As String() = e.Data.Split(New String() {"   "}, StringSplitOptions.RemoveEmptyEntries)
            For Each line As String In lines
                ' Matching is case-insensitive. A failure line turns the status red and brings the
                ' build pane forward, and a success line turns it green; the most recent matching
                ' line decides the final colour.
                If line.ToLower().Contains("build failed") Then
                    Me.UpdateStatusBar("Build FAILED !", Color.Red)
                    Me.udmMain.PaneFromControl(Me.pnlBuild).Activate()
                ElseIf line.ToLower().Contains("build succeeded") Then
                    Me.UpdateStatusBar("Build Succeeded", Color.Green)
                End If
                Me.rtbBuildOutput.AppendText(line & Environment.NewLine)
            Next
            Me.rtbBuildOutput.ScrollToCaret()
        End If

    End Sub

    ''' <summary>
    ''' Build output may arrive off the UI thread, so it is handed to AppendBuildOutput with
    ''' BeginInvoke, which queues the work and returns without waiting for the UI.
    ''' </summary>
    Private Sub OnProjectConfigBuildOutputReceived( _
    ByVal sender As Object, _
    ByVal e As DataReceivedEventArgs)

        Me.BeginInvoke(New Generator.BuildOutputDataReceivedEventHandler(AddressOf Me.AppendBuildOutput), New Object() {sender, e})

    End Sub

    ''' <summary>
    ''' Runs before a rename takes effect, while ProgramaticName still holds the old value. It
    ''' rekeys the tree node to type name plus the new name, and the explorer-bar item or group to
    ''' the new name, so later key lookups still find them. Cancelled renames are left alone.
    ''' </summary>
    Private Sub OnProgramaticNameChanging(ByVal sender As Object, ByVal e As ProgramaticNameCancelEventArgs)

        If Not e.Cancel Then
            Dim progObject As ProgramaticObject = CType(sender, ProgramaticObject)
            Me.utvToolbox.GetNodeByKey(progObject.GetType().Name & progObject.ProgramaticName).Key = progObject.GetType().Name & e.NewValue
            If TypeOf progObject Is Snippet Then
                Me.uExp.GetItemByKey(progObject.ProgramaticName).Key = e.NewValue
            ElseIf TypeOf progObject Is Model.Container Then
                Me.uExp.Groups(progObject.ProgramaticName).Key = e.NewValue
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any property change redraws the object in both views; a container rename also re-sorts the
    ''' explorer-bar groups, since groups are ordered by their text.
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

        Me.DisplayProgramaticObject(CType(sender, ProgramaticObject))
        If TypeOf sender Is Model.Container Then
            If Not String.IsNullOrEmpty(e.PropertyName) AndAlso e.PropertyName.ToLower() = "programaticname" Then
                Me.SortExplorerBar()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Mirrors a newly added object into both views and subscribes to its change events. A snippet
    ''' goes under its parent container's node and into its group. Anything else goes under the root
    ''' node Nodes(0) and gets a new explorer-bar group. For example, a Container named Forms gets
    ''' tree key "ContainerForms" and group key "Forms".
    ''' </summary>
    Private Sub OnProgramaticObjectAdded(ByVal sender As Object, ByVal e As ProgramaticObjectEventArgs)

        Dim father As UltraTreeNode
        Dim fatherGroup As UltraExplorerBarGroup = Nothing
        Dim child As UltraTreeNode
        Dim progObject As ProgramaticObject = e.ProgramaticObject

        Dim addedSnippet As Snippet = TryCast(progObject, Snippet)
        If Not addedSnippet Is Nothing Then
            father = Me.utvToolbox.GetNodeByKey(addedSnippet.Parent.GetType().Name & addedSnippet.Parent.ProgramaticName)
            fatherGroup = Me.uExp.Groups.Item(addedSnippet.Parent.ProgramaticName)
        Else
            father = Me.utvToolbox.Nodes(0)
        End If
        ' The parent is expanded before the child is added, as the code's own note requires.
        father.Expanded = True   ' need to expand the parent node before adding a children

        child = father.Nodes.Add(progObject.GetType().Name & progObject.ProgramaticName)
        child.Tag = progObject
        ' Selecting the new node runs the selection handlers, so it becomes the focus of the
        ' property grid and status bar.
        child.Selected = True
        If Not fatherGroup Is Nothing Then
            fatherGroup.Items.Add(progObject.ProgramaticName)

        Else
            Me.uExp.Groups.Add(progObject.ProgramaticName)
        End If

        Me.DisplayProgramaticObject(progObject)
        ' Only a new group changes the group order, so the explorer bar is sorted only for
        ' containers.
        If fatherGroup Is Nothing Then
            Me.SortExplorerBar()
        End If

        ' Add re-display for ProgramaticObject. 
        AddHandler e.ProgramaticObject.PropertyChanged, AddressOf Me.OnPropertyChanged
        AddHandler e.ProgramaticObject.ProgramaticNameChanging, AddressOf Me.OnProgramaticNameChanging

    End Sub

    ''' <summary>
    ''' Undoes OnProgramaticObjectAdded. The parent is looked up before the node is removed, then
    ''' selected so the selection doesn't vanish. The explorer-bar item or group with the same name
    ''' is dropped, and the object's handlers are detached.
    ''' </summary>
    Private Sub OnProgramaticObjectRemoved(ByVal sender As Object, ByVal e As ProgramaticObjectEventArgs)

        Dim child As ProgramaticObject = e.ProgramaticObject
        Dim father As UltraTreeNode = Me.utvToolbox.GetNodeByKey(child.GetType().Name & child.ProgramaticName).Parent
        Me.utvToolbox.GetNodeByKey(child.GetType().Name & child.ProgramaticName).Remove()
        father.Selected = True

        Dim removedSnippet As Snippet = TryCast(child, Snippet)
        If Not removedSnippet Is Nothing Then
            Dim itemGroup As UltraExplorerBarGroup = Me.uExp.Groups(removedSnippet.Parent.ProgramaticName)
            itemGroup.Items.Remove(itemGroup.Items(removedSnippet.ProgramaticName))
        Else
            Me.uExp.Groups.Remove(Me.uExp.Groups(child.ProgramaticName))
        End If

        ' Remove Re-Display Event for ProgramaticObject. 
        RemoveHandler e.ProgramaticObject.PropertyChanged, AddressOf Me.OnPropertyChanged
        RemoveHandler e.ProgramaticObject.ProgramaticNameChanging, AddressOf Me.OnProgramaticNameChanging

    End Sub

    ''' <summary>
    ''' Group order can only be changed by rebuilding the collection, so the groups are copied to a
    ''' list, sorted, cleared and added back in sorted order.
    ''' </summary>
    Private Sub SortExplorerBar()

        Dim groups As New List(Of UltraExplorerBarGroup)
        For Each group As UltraExplorerBarGroup In Me.uExp.Groups
            groups.Add(group)
        Next
        groups.Sort(New System.Comparison(Of UltraExplorerBarGroup)(AddressOf Me.OnCompareGroups))

        Me.uExp.Groups.Clear()
        Me.uExp.Groups.AddRange(groups.ToArray())

    End Sub

    ''' <summary>
    ''' Compares group captions case-insensitively, so "beta" sorts before "Gamma".
    ''' </summary>
    Private Function OnCompareGroups(ByVal group1 As UltraExplorerBarGroup, ByVal group2 As UltraExplorerBarGroup) As Integer

        Return String.Compare(group1.Text, group2.Text, True)

    End Function

    ''' <summary>
    ''' Only red text is shown bold, which marks build errors and failures. Refresh repaints at
    ''' once, which matters while a long build keeps the UI thread busy.
    ''' </summary>
    Private Sub UpdateStatusBar(ByVal statusText As String, ByVal statusColor As Color)

        If Not statusColor.IsEmpty AndAlso statusColor = Color.Red Then
            Me.usbMain.Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
        Else
            Me.usbMain.Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.Default
        End If
        Me.usbMain.Appearance.ForeColor = statusColor
        Me.usbMain.Text = statusText
        Me.usbMain.Refresh()

    End Sub

    ''' <summary>
    ''' Plain status text uses the normal window text colour and is not bold.
    ''' </summary>
    Private Sub UpdateStatusBar(ByVal statusText As String)

        Me.UpdateStatusBar(statusText, SystemColors.WindowText)

    End Sub

    ''' <summary>
    ''' Replaces the open project. Handlers are detached from the old model before m_Toolbox
    ''' changes, so the old model can no longer update the views. Both views, the property grid and
    ''' the status text are cleared, and the title is reset from the form's Tag. A non-null project
    ''' gets the root node and handlers; Nothing leaves everything empty.
    ''' </summary>
    Private Sub SetToolboxProject(ByVal toolbox As Model.Component)

        Me.RemoveToolboxHandlers()
        Me.utvToolbox.Nodes.Clear()
        Me.pgProperties.SelectedObject = Nothing
        Me.usbMain.Text = ""
        Me.uExp.Groups.Clear()
        Me.Text = CType(Me.Tag, String)

        m_Toolbox = toolbox

        If m_Toolbox IsNot Nothing Then
            ' Add the toolbox as root node.
            Dim node As UltraTreeNode = Me.utvToolbox.Nodes.Add(m_Toolbox.GetType().Name & m_Toolbox.ProgramaticName)
            node.Tag = m_Toolbox
            node.Selected = True
        End If

        Me.AddToolboxHandlers()
        Me.DisplayProgramaticObject(m_Toolbox)

    End Sub

    ''' <summary>
    ''' Refreshes text and icon for one object in both views; passing Nothing does nothing.
    ''' </summary>
    Private Sub DisplayProgramaticObject(ByVal progObject As ProgramaticObject)

        If Not progObject Is Nothing Then
            Me.ShowInTree(progObject)
            Me.ShowInExplorerBar(progObject)
        End If

    End Sub

    Private Sub ShowInTree(ByVal progObject As ProgramaticObject)

        ' The lookup uses the same key scheme as node creation. A missing node is skipped
        ' silently.
        Dim node As UltraTreeNode = Me.utvToolbox.GetNodeByKey(progObject.GetType().Name & progObject.ProgramaticName)
        If node IsNot Nothing Then
            If TypeOf progObject Is Snippet Then
                node.Text = progObject.Description
            Else
                node.Text = progObject.ProgramaticName
            End If
            node.LeftImages.Clear()
            node.LeftImages.Add(Me.GetIcon(progObject))
            ' The status bar follows the object only when its node is the selected one.
            If node.Selected Then
                Me.UpdateStatusBar(progObject.Description)
            End If
        End If

    End Sub

    Private Sub ShowInExplorerBar(ByVal progObject As ProgramaticObject)

        ' Explorer-bar entries exist only for snippets and containers. Items and groups are found
        ' by ProgramaticName, so they must already exist under that key.
        If TypeOf progObject Is Snippet Then
            Dim item As UltraExplorerBarItem = Me.uExp.GetItemByKey(progObject.ProgramaticName)
            item.Text = progObject.Description
            item.Settings.AppearancesSmall.Appearance.Image = Me.GetIcon(progObject)

        ElseIf TypeOf progObject Is Model.Container Then
            Dim group As UltraExplorerBarGroup = Me.uExp.Groups.Item(progObject.ProgramaticName)
            group.Text = progObject.ProgramaticName
            group.Settings.AppearancesSmall.Appearance.Image = Me.GetIcon(progObject)
        End If

    End Sub

    ''' <summary>
    ''' Icons come from type checks in a fixed order: Component first, then Container, then Snippet,
    ''' whose icon comes from the snippet itself. Nothing is returned for a null object or any other
    ''' type.
    ''' </summary>
    Private Function GetIcon(ByVal progObject As ProgramaticObject) As Image

        If progObject Is Nothing Then
            Return Nothing

        ElseIf TypeOf progObject Is Model.Component Then
            Return My.Resources.Toolbox

        ElseIf TypeOf progObject Is Model.Container Then
            Return My.Resources.Group

        ElseIf TypeOf progObject Is Snippet Then
            Return CType(progObject, Snippet).Icon
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Subscribes to the project's own events; per-object handlers for containers and snippets are
    ''' added in OnProgramaticObjectAdded.
    ''' </summary>
    Private Sub AddToolboxHandlers()

        If m_Toolbox IsNot Nothing Then
            AddHandler m_Toolbox.PropertyChanged, AddressOf Me.OnPropertyChanged
            AddHandler m_Toolbox.ProgramaticNameChanging, AddressOf Me.OnProgramaticNameChanging
            AddHandler m_Toolbox.ObjectAdded, AddressOf Me.OnProgramaticObjectAdded
            AddHandler m_Toolbox.ObjectRemoved, AddressOf Me.OnProgramaticObjectRemoved
        End If

    End Sub

    ''' <summary>
    ''' Must run while m_Toolbox still holds the outgoing project, which is why SetToolboxProject
    ''' calls it before assigning.
    ''' </summary>
    Private Sub RemoveToolboxHandlers()

        If m_Toolbox IsNot Nothing Then
            RemoveHandler m_Toolbox.PropertyChanged, AddressOf Me.OnPropertyChanged
            RemoveHandler m_Toolbox.ProgramaticNameChanging, AddressOf Me.OnProgramaticNameChanging
            RemoveHandler m_Toolbox.ObjectAdded, AddressOf Me.OnProgramaticObjectAdded
            RemoveHandler m_Toolbox.ObjectRemoved, AddressOf Me.OnProgramaticObjectRemoved
        End If

    End Sub

#End Region

#Region " MRU "

    ''' <summary>
    ''' Rebuilds the MRU menu from the MRUProjects setting. Old Project# tools are taken out of both
    ''' the tool manager and the popup. Each path still found on disk becomes a button whose caption
    ''' is the path. Missing paths are dropped from the setting. At most MaxMRUItems entries are
    ''' shown.
    ''' </summary>
    Private Sub RefreshMRU()
        ' remove the current project items from the MRU menu
        '
        Dim toDelete As New List(Of ButtonTool)
        Dim btnTool As ButtonTool

        With CType(Me.utmMain.Tools("MRUProjectItems"), PopupMenuTool)
            ' The tools are collected into a list first, because removing from the manager's
            ' collection while enumerating the popup's tools would break the enumeration.
            For Each uTool As ButtonTool In .Tools
                Try
                    toDelete.Add(uTool)
                Catch ex As Exception

                End Try
            Next
            For Each uTool As ButtonTool In toDelete
                Me.utmMain.Tools.Remove(uTool)
            Next
            .Tools.Clear()
        End With

        Dim item As String
        Dim projectCounter As Integer
        Dim i As Integer

        If My.Settings.MRUProjects IsNot Nothing Then

            projectCounter = 0
            Dim itemsToIgnore As New ArrayList

            ' loop through each element   
            For i = 0 To My.Settings.MRUProjects.Count - 1

                ' get element path
                item = My.Settings.MRUProjects.Item(i)
                item = item.Trim()

                ' check if item is still valid
                If Not File.Exists(item) Then
                    ' Missing files are removed after the loop ends, because removing them inside
                    ' the index-based loop would shift later entries.
                    itemsToIgnore.Add(item)
                Else
                    ' update the MRU project item menu

                    btnTool = New ButtonTool("Project#" & projectCounter)
                    btnTool.SharedProps.Caption = item
                    Me.utmMain.Tools.Add(btnTool)

                    With CType(Me.utmMain.Tools("MRUProjectItems"), PopupMenuTool)
                        projectCounter += 1
                        .Tools.AddTool(btnTool.Key)

                        'MaxMRUItems = 15
                        If projectCounter >= MaxMRUItems Then
                            ' Once MaxMRUItems entries are shown, the loop stops, and later
                            ' entries are neither shown nor checked for existence.
                            Exit For
                        End If
                    End With

                End If
            Next

            For Each item In itemsToIgnore
                My.Settings.MRUProjects.Remove(item)
            Next item
        End If

    End Sub

    ''' <summary>
    ''' Moves the path to the front of the list, removing any earlier copy first so it appears once,
    ''' then rebuilds the menu. The match is an exact string comparison.
    ''' </summary>
    Private Sub AddProjectToMRU(ByVal projectPath As String)

        If My.Settings.MRUProjects Is Nothing Then
            My.Settings.MRUProjects = New StringCollection
        End If

        If My.Settings.MRUProjects.Contains(projectPath) Then 'Remove existing path
            My.Settings.MRUProjects.Remove(projectPath)
        End If

        My.Settings.MRUProjects.Insert(0, projectPath)

        Me.RefreshMRU()

    End Sub

#End Region

#Region " Helpers "

    ''' <summary>
    ''' The help file is looked up next to the executable, both for the help provider and for the
    ''' Contents menu item.
    ''' </summary>
    Private Function GetHelpFileName() As String

        Return Path.Combine(Application.StartupPath, OdmInfo.HelpFileName)

    End Function

    ''' <summary>
    ''' Matches AppendBuildOutput's signature so it can be passed to BeginInvoke with sender and
    ''' event arguments as an object array.
    ''' </summary>
    Private Delegate Sub BuildOutputDataReceivedEventHandler(ByVal sender As Object, ByVal e As DataReceivedEventArgs)

    ''' <summary>
    ''' A toolbox project file may create only the toolbox model's own types and the framework's
    ''' primitives and strings its values are saved as, and arrays of these. Any other type named
    ''' in the file stops the opening. Types are checked as they are bound by name and again as
    ''' each object is read, as Mono binds the framework's own types without the binder.
    ''' </summary>
    Private Class ToolboxProjectBinder
        Inherits System.Runtime.Serialization.SerializationBinder
        Implements System.Runtime.Serialization.ISurrogateSelector

        ''' <summary>
        ''' Only type names from two assemblies are resolved: the model's own assembly and the core
        ''' library that defines Object. A name from any other assembly leaves foundType as Nothing,
        ''' and CheckType rejects it.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim foundType As Type = Nothing
            Select Case New AssemblyName(assemblyName).Name
                Case GetType(Model.Component).Assembly.GetName().Name
                    foundType = GetType(Model.Component).Assembly.GetType(typeName)
                Case GetType(Object).Assembly.GetName().Name
                    foundType = GetType(Object).Assembly.GetType(typeName)
            End Select
            Return CheckType(foundType, typeName)
        End Function

        ''' <summary>
        ''' Runs for each object type as it is read and throws for any type not allowed. Returning
        ''' Nothing, with no next selector, lets the formatter read allowed types in its usual way.
        ''' </summary>
        Public Function GetSurrogate(ByVal type As Type, ByVal context As System.Runtime.Serialization.StreamingContext, ByRef selector As System.Runtime.Serialization.ISurrogateSelector) As System.Runtime.Serialization.ISerializationSurrogate Implements System.Runtime.Serialization.ISurrogateSelector.GetSurrogate
            CheckType(type, type.FullName)
            selector = Nothing
            Return Nothing
        End Function

        ''' <summary>
        ''' Other selectors can't be chained in, so every check stays with this binder.
        ''' </summary>
        Public Sub ChainSelector(ByVal selector As System.Runtime.Serialization.ISurrogateSelector) Implements System.Runtime.Serialization.ISurrogateSelector.ChainSelector
            Throw New NotSupportedException()
        End Sub

        Public Function GetNextSelector() As System.Runtime.Serialization.ISurrogateSelector Implements System.Runtime.Serialization.ISurrogateSelector.GetNextSelector
            Return Nothing
        End Function

        ''' <summary>
        ''' Array types are unwrapped down to their element type, so String()() is checked as
        ''' String. The element must come from the model assembly, be primitive, or be String.
        ''' Non-primitive framework types such as Object or DateTime are rejected, as is an
        ''' unresolved type.
        ''' </summary>
        Private Shared Function CheckType(ByVal type As Type, ByVal typeName As String) As Type
            Dim elementType As Type = type
            While elementType IsNot Nothing AndAlso elementType.IsArray
                elementType = elementType.GetElementType()
            End While
            If elementType Is Nothing OrElse Not (elementType.Assembly Is GetType(Model.Component).Assembly OrElse elementType.IsPrimitive OrElse elementType Is GetType(String)) Then
                Throw New System.Runtime.Serialization.SerializationException("The file is not a toolbox project: it holds the type " & typeName & ".")
            End If
            Return type
        End Function
    End Class

#End Region

End Class
