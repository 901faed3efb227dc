' Provides an editor for the dynamic configuration of one resource. The left tree lists object
' files and the resources inside them. The right tree lists assemblies and their commands, and a
' property grid shows whichever node is selected. Toolbar and context-menu actions only change the
' holder's collections. The views follow through collection Inserted/Removed and name-change
' events wired at load and per assembly, so Resource must be set before the Load event. Dragging
' resources onto an assembly creates load commands. Build compiles the holder, and BuildAndSend
' also configures the device when compilation has no critical errors.
Imports System.Collections.Generic
Imports System.IO
Imports Braretix.Gpl.Model.Configuration.Common.Dynamic
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinToolbars
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Xml
Imports System.Linq
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports System.Runtime.Serialization

Namespace UIPlatforms.Common
Partial Public Class DynamicConfigBuilder

    ''' <summary>
    ''' Designer-required constructor. Resource and Application are assigned by the caller
    ''' afterwards. They must be set before the Load event, because the load handler reads m_Holder
    ''' and the build actions read Application.DevicePlatform.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' One filter instance serves both trees. Its Invalidate event repaints both of them, and its
    ''' QueryStateAllowedForNode answer limits drop highlighting to assembly nodes.
    ''' </summary>
    Private WithEvents m_DrawFilter As TreeViewDrawFilter = New TreeViewDrawFilter()
    ''' <summary>
    ''' Maps toolbar tool keys to handlers; it is filled once by RegisterActions and looked up on
    ''' each tool click. Several keys share CreateNewCommand or MoveDynamicObjects, which branch on
    ''' tool.Key themselves.
    ''' </summary>
    Private m_Actions As Dictionary(Of String, Action(Of ToolBase)) = New Dictionary(Of String, Action(Of ToolBase))()
    ''' <summary>
    ''' Editor-local clipboard holding clones taken at copy time, so later edits to the originals do
    ''' not change what gets pasted. PasteObjects clones again, so each paste inserts fresh
    ''' instances.
    ''' </summary>
    Private m_ObjectsCopied As List(Of DynamicConfigObject) = New List(Of DynamicConfigObject)()
    ''' <summary>
    ''' Assembly node that will receive a LinkCommand once the user selects a target command. It is
    ''' set by the AddLink action and cleared by any tool click or when the link is created in
    ''' utvAssemblies_AfterSelect.
    ''' </summary>
    Private m_AssemblyNodeWaitingLink As UltraTreeNode

    Private m_Application As GplApplication
    Private m_Resource As AdvancedConfigurableResource
    ''' <summary>
    ''' Configuration holder cached from m_Resource by the Resource setter. Its Files and Assemblies
    ''' collections are the model that both tree views mirror.
    ''' </summary>
    Private m_Holder As DynamicConfigHolder

    Public Property Application() As GplApplication
        Get
            Return Me.m_Application
        End Get
        Set(value As GplApplication)
            Me.m_Application = value
        End Set
    End Property

    Public Property Resource() As AdvancedConfigurableResource
        Get
            Return Me.m_Resource
        End Get
        Set(value As AdvancedConfigurableResource)
            Me.m_Resource = value
            ' The cast requires the resource to implement IDynamicConfigurationContainerResource,
            ' otherwise the setter throws InvalidCastException. Event handlers are attached to
            ' whichever holder is cached when Load runs.
            Me.m_Holder = CType(Me.m_Resource, IDynamicConfigurationContainerResource).ConfigurationHolder
        End Set
    End Property

    ReadOnly Property SelectedFile() As DynamicObjectsFile
        Get
            ' Returns a file only when exactly one node is selected and that node holds a file.
            ' With no selection, several nodes, or a resource node selected, it returns Nothing.
            If Me.utvObjects.SelectedNodes.Count = 1 Then
                Return TryCast(Me.utvObjects.SelectedNodes(0).Tag, DynamicObjectsFile)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ReadOnly Property SelectedAssembly() As Assembly
        Get
            ' Looks only at the first selected node. It returns an assembly if that node holds
            ' one, even when more nodes are selected; a command node yields Nothing.
            If Me.utvAssemblies.SelectedNodes.Count >= 1 Then
                Return TryCast(Me.utvAssemblies.SelectedNodes(0).Tag, Assembly)
            Else
                Return Nothing
            End If
        End Get
    End Property


    ReadOnly Property SelectedCommand() As DynamicConfigCommand
        Get
            ' Exactly one selected node that holds a command, otherwise Nothing.
            If Me.utvAssemblies.SelectedNodes.Count = 1 Then
                Return TryCast(Me.utvAssemblies.SelectedNodes(0).Tag, DynamicConfigCommand)
            Else
                Return Nothing
            End If
        End Get
    End Property


    ReadOnly Property SelectedDynamicObjects() As DynamicConfigObject()
        Get
            ' Collects, in selection order, every selected tag that is a DynamicConfigObject,
            ' meaning assemblies and commands; the array is empty when none match.
            Dim dynObjs As List(Of DynamicConfigObject) = New List(Of DynamicConfigObject)()
            For Each node As UltraTreeNode In Me.utvAssemblies.SelectedNodes
                If TypeOf node.Tag Is DynamicConfigObject Then
                    dynObjs.Add(DirectCast(node.Tag, DynamicConfigObject))
                End If
            Next
            Return dynObjs.ToArray()
        End Get
    End Property

    Private Sub DynamicConfigBuilder_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Both trees share one filter so drop highlighting has a single state to clear.
        Me.utvObjects.DrawFilter = m_DrawFilter
        Me.utvAssemblies.DrawFilter = m_DrawFilter

        ' Any add or remove on these collections, whether from an action, an import, a paste or
        ' other code, reaches the trees through these handlers.
        AddHandler Me.m_Holder.Assemblies.Inserted, AddressOf OnAssemblyAdded
        AddHandler Me.m_Holder.Assemblies.Removed, AddressOf OnAssemblyRemoved
        AddHandler Me.m_Holder.Files.Inserted, AddressOf OnFileAdded
        AddHandler Me.m_Holder.Files.Removed, AddressOf OnFileRemoved

        ' Handlers are attached before LoadConfiguration. LoadConfiguration only reads the
        ' collections, so it creates no duplicate nodes.
        RegisterActions()

        LoadConfiguration()

        ' Hands this form to CustomizablePropertyManager under the key "Window" after the view has
        ' been filled.
        CustomizablePropertyManager.InvokeMethod("Window", Me)
    End Sub

    ''' <summary>
    ''' Register all toolbar and context menu actions in dictionary.
    ''' </summary>
    Private Sub RegisterActions()
        Me.m_Actions.Add("AddFile", AddressOf Me.AddFile)
        Me.m_Actions.Add("RemoveFile", AddressOf Me.RemoveFile)
        Me.m_Actions.Add("AddAssembly", AddressOf Me.AddAssembly)
        Me.m_Actions.Add("ImportAssemblyFromFile", AddressOf Me.ImportAssemblyFromFile)
        Me.m_Actions.Add("SaveAssemblyToFile", AddressOf Me.SaveAssemblyToFile)
        Me.m_Actions.Add("Copy", AddressOf Me.CopyObjects)
        Me.m_Actions.Add("Paste", AddressOf Me.PasteObjects)
        Me.m_Actions.Add("DeleteAssemblyObject", AddressOf Me.DeleteAssemblyObject)
        Me.m_Actions.Add("MoveUp", AddressOf Me.MoveDynamicObjects)
        Me.m_Actions.Add("MoveDown", AddressOf Me.MoveDynamicObjects)
        Me.m_Actions.Add("GoToSource", AddressOf Me.GotoSource)
        Me.m_Actions.Add("AddGoTo", AddressOf Me.CreateNewCommand)
        Me.m_Actions.Add("AddWriteFlashToFlash", AddressOf Me.CreateNewCommand)
        Me.m_Actions.Add("AddWriteInputToFlash", AddressOf Me.CreateNewCommand)
        Me.m_Actions.Add("AddWriteResourceProperty", AddressOf Me.CreateNewCommand)
        Me.m_Actions.Add("AddWriteStringProperty", AddressOf Me.CreateNewCommand)
        Me.m_Actions.Add("AddLink", AddressOf Me.CreateNewCommand)
        Me.m_Actions.Add("Build", AddressOf Me.Build)
        Me.m_Actions.Add("BuildAndSend", AddressOf Me.BuildAndSend)
    End Sub

    ''' <summary>
    ''' Load configuration in the view.
    ''' </summary>
    Private Sub LoadConfiguration()

        ' Existing items go through the same AddXIntoView methods as the event handlers, so
        ' initial and later items get identical nodes.
        For Each file In m_Holder.Files
            AddFileIntoView(file)
        Next

        For Each asm In m_Holder.Assemblies
            AddAssemblyIntoView(asm)
        Next

        ' AddAssemblyIntoView selects each node it adds, which leaves the last one selected;
        ' selection is reset to the first assembly here. The collapse then undoes the expansion
        ' applied while adding assemblies and commands.
        If Me.utvAssemblies.Nodes.Count > 0 Then
            SelectSingleTreeViewNode(Me.utvAssemblies, Me.utvAssemblies.Nodes(0))
        End If

        Me.utvAssemblies.CollapseAll()

    End Sub

#Region "Toolbars/Context menu commands workflow"

    ''' <summary>
    ''' A pending AddLink is cancelled before dispatch, so clicking AddLink again simply re-arms it.
    ''' Tool keys with no registered action are ignored.
    ''' </summary>
    Private Sub utmMain_ToolClick(sender As Object, e As ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick

        ' Destroy any waiting link creation.
        Me.m_AssemblyNodeWaitingLink = Nothing
        Me.utvAssemblies.Appearance.Cursor = Cursors.[Default]

        ' Invoke action for that tool.
        If Me.m_Actions.ContainsKey(e.Tool.Key) Then
            Me.m_Actions(e.Tool.Key).Invoke(e.Tool)
        End If

    End Sub

    Private Sub AddFile(tool As ToolBase)
        Using dlg As OpenFileDialog = New OpenFileDialog()
            dlg.Filter = "Gfx Resource Container (*.grc)|*.grc"
            If dlg.ShowDialog() = DialogResult.OK Then

                ' The chosen container is read into a snippet and named after the file without its
                ' extension, so "Menu.grc" becomes "Menu". Adding it to Files raises Inserted, and
                ' OnFileAdded builds the node.
                Dim file As DynamicObjectsFile = New DynamicObjectsFile()
                file.Snippet.Value = CodeSnippetPlaceHolder.FromFile(dlg.FileName)
                file.Name.Value = Path.GetFileNameWithoutExtension(dlg.FileName)

                Me.m_Holder.Files.Add(file)

            End If
        End Using
    End Sub

    Private Sub RemoveFile(tool As ToolBase)
        ' SelectedFile is Nothing unless exactly one file node is selected. The node disappears
        ' through OnFileRemoved.
        Me.m_Holder.Files.Remove(Me.SelectedFile)
    End Sub

    Private Sub AddAssembly(tool As ToolBase)
        Dim asm As Assembly = New Assembly()
        ' The count plus one is computed before the concatenation, so with two assemblies the new
        ' one is "Assembly #3". Names can repeat: deleting one of two assemblies and then adding
        ' one produces "Assembly #2" again.
        asm.Name.Value = "Assembly #" & Me.m_Holder.Assemblies.Count + 1
        Me.m_Holder.Assemblies.Add(asm)
    End Sub

    Private Sub ImportAssemblyFromFile(tool As ToolBase)
        Using dlg As OpenFileDialog = New OpenFileDialog()
            dlg.Filter = "Dynamic Configuration Assembly (*.dcasm)|*.dcasm"
            If dlg.ShowDialog() = DialogResult.OK Then

                ' Read asm definition from file.
                Using stream As FileStream = New FileStream(dlg.FileName, FileMode.Open, FileAccess.Read)
                    Using formatter As ZipFormatter = New ZipFormatter(New XmlFormatter())
                        ' The file holds a zip-wrapped XML AssemblyCollection, the same format
                        ' SaveAssemblyToFile writes. Each assembly is appended to the end of the
                        ' holder and shown through OnAssemblyAdded; content of any other type
                        ' fails the cast.
                        Dim listAsms As AssemblyCollection = CType(formatter.Deserialize(stream), AssemblyCollection)
                        For Each asm In listAsms
                            Me.m_Holder.Assemblies.Add(asm)
                        Next
                    End Using
                End Using

            End If
        End Using
    End Sub

    Private Sub SaveAssemblyToFile(tool As ToolBase)
        Using dlg As SaveFileDialog = New SaveFileDialog()
            dlg.Filter = "Dynamic Configuration Assembly (*.dcasm)|*.dcasm"
            If dlg.ShowDialog() = DialogResult.OK Then

                ' Get all assemblies selected.
                Dim assemblies As AssemblyCollection = New AssemblyCollection()
                ' Only selected assembly nodes are exported and selected commands are skipped, so
                ' a selection of commands only writes an empty collection.
                For Each dynObj As DynamicConfigObject In Me.SelectedDynamicObjects
                    If TypeOf dynObj Is Assembly Then
                        assemblies.Add(CType(dynObj, Assembly))
                    End If
                Next


                ' Serialize assemblies to file.
                Using stream As FileStream = New FileStream(dlg.FileName, FileMode.Create)
                    Using formatter As ZipFormatter = New ZipFormatter(New XmlFormatter())
                        formatter.Serialize(stream, assemblies)
                    End Using
                End Using

            End If
        End Using
    End Sub

    Private Sub DeleteAssemblyObject(tool As ToolBase)
        ' Commands are removed through their own Assembly back-reference, so a selection may span
        ' several assemblies. Removing an assembly takes its whole node subtree out of the view.
        For Each obj In Me.SelectedDynamicObjects
            If TypeOf obj Is Assembly Then
                Me.m_Holder.Assemblies.Remove(DirectCast(obj, Assembly))
            ElseIf TypeOf obj Is DynamicConfigCommand Then
                DirectCast(obj, DynamicConfigCommand).Assembly.Commands.Remove(DirectCast(obj, DynamicConfigCommand))
            End If
        Next
    End Sub

    Private Sub CreateNewCommand(tool As ToolBase)
        ' New commands are appended to the end of SelectedAssembly's command list, and the view
        ' follows through OnCommandAdded.
        If SelectedAssembly IsNot Nothing Then
            Select Case tool.Key
                Case "AddGoTo"
                    Me.SelectedAssembly.Commands.Add(New GoToConfigOffsetCommand())
                Case "AddWriteFlashToFlash"
                    Me.SelectedAssembly.Commands.Add(New WriteDynamicConfigToFlashCommand())
                Case "AddWriteInputToFlash"
                    Me.SelectedAssembly.Commands.Add(New WriteInputValueToFlashCommand())
                Case "AddWriteResourceProperty"
                    Me.SelectedAssembly.Commands.Add(New WriteResourcePropertyCommand())
                Case "AddLink"
                    ' Remember assembly waiting for the link creation, and change the cursor.
                    Me.m_AssemblyNodeWaitingLink = Me.utvAssemblies.SelectedNodes(0)
                    Me.utvAssemblies.Appearance.Cursor = Cursors.Help
                Case "AddWriteStringProperty"
                    Me.SelectedAssembly.Commands.Add(New WriteResourceStringProperty())
                End Select
        End If
    End Sub

    Private Sub CopyObjects(tool As ToolBase)
        Me.m_ObjectsCopied.Clear()
        ' Each selected assembly or command is cloned at copy time. An assembly clone carries
        ' whatever its Clone copies, and the array keeps selection order.
        Me.m_ObjectsCopied.AddRange(Array.ConvertAll(Of DynamicConfigObject, DynamicConfigObject)(Me.SelectedDynamicObjects, Function(source) DirectCast(source.Clone(), DynamicConfigObject)))
    End Sub

    Private Sub PasteObjects(tool As ToolBase)
        For Each element In Me.m_ObjectsCopied
            If TypeOf element Is Assembly Then
                ' Assemblies are always pasted at the holder's end. Commands are pasted only when
                ' a target assembly is selected, and are skipped otherwise.
                Me.m_Holder.Assemblies.Add(CType(element.Clone(), Assembly))
            ElseIf TypeOf element Is DynamicConfigCommand AndAlso SelectedAssembly IsNot Nothing Then
                Me.SelectedAssembly.Commands.Add(CType(element.Clone(), DynamicConfigCommand))
            End If
        Next
    End Sub

    Private Sub MoveDynamicObjects(tool As ToolBase)

        ' Gather all objects selected.
        Dim dynNodes As List(Of UltraTreeNode) = New List(Of UltraTreeNode)()
        For Each node In Me.utvAssemblies.SelectedNodes
            ' Only assembly and command nodes move; the direction is taken from whether the tool
            ' key contains "Up".
            If TypeOf node.Tag Is Assembly OrElse TypeOf node.Tag Is DynamicConfigCommand Then
                dynNodes.Add(node)
            End If
        Next

        ' Get position (up or down).
        Dim pos As NodePosition
        Dim factor As Integer
        If tool.Key.Contains("Up") Then

            ' Sort objects selected from the lowest index to the highest.
            dynNodes.Sort(Function(x As UltraTreeNode, y As UltraTreeNode) System.Collections.Comparer.[Default].Compare(x.Index, y.Index))

            pos = NodePosition.Previous
            factor = -1
        Else

            ' Sort objects selected from the highest index to the lowest.
            dynNodes.Sort(Function(x As UltraTreeNode, y As UltraTreeNode) System.Collections.Comparer.[Default].Compare(y.Index, x.Index))

            pos = NodePosition.Next
            factor = 1
        End If

        ' Move each object in the list according to the direction.
        For Each node In dynNodes
            ' A node stays put when it is at the edge or when its neighbour in that direction is
            ' also selected. For example, with indices 0 and 1 selected and moving up, neither
            ' moves, so the block keeps its order.
            If node.HasSibling(pos) AndAlso Not dynNodes.Contains(node.GetSibling(pos)) Then
                If TypeOf node.Tag Is Assembly Then
                    ' The model moves first while node.Index still holds the old position; the
                    ' view is then repositioned to the same index, keeping both in step. Assembly
                    ' nodes are renumbered because their text embeds the list index.
                    Me.m_Holder.Assemblies.MoveItemToIndex(DirectCast(node.Tag, Assembly), node.Index + factor)
                    UpdateAssemblyNodesText()
                ElseIf TypeOf node.Tag Is DynamicConfigCommand Then
                    DirectCast(node.Parent.Tag, Assembly).Commands.MoveItemToIndex(DirectCast(node.Tag, DynamicConfigCommand), node.Index + factor)
                End If
                node.Reposition(node.ParentNodesCollection, node.Index + factor)
                ' Repositioning can drop selection, so the node is reselected so that repeated
                ' moves act on the same set.
                node.Selected = True
            End If
        Next
        ' The active node becomes the first in the sorted list, which is the one nearest the move
        ' direction.
        Me.utvAssemblies.ActiveNode = dynNodes(0)

    End Sub

    ''' <summary>
    ''' Go to source command :)
    ''' </summary>
    Private Sub GotoSource(tool As ToolBase)

        ' Acts only when exactly one LinkCommand is selected. It searches the whole assemblies
        ' tree for the node holding the link's target by reference and selects it; if the link has
        ' no target or the target has no node, it shows an error.
        Dim linkCmd As LinkCommand = TryCast(Me.SelectedCommand, LinkCommand)

        If linkCmd IsNot Nothing Then
            Dim targetNode As UltraTreeNode = Nothing
            If linkCmd.Command.Value IsNot Nothing Then
                targetNode = Me.GetTreeViewNodeFromTag(linkCmd.Command.Value, Me.utvAssemblies.Nodes)
            End If
            If targetNode Is Nothing Then
                MessageBox.Show("Unable to find target command.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.[Error])
                Return
            End If
            SelectSingleTreeViewNode(Me.utvAssemblies, targetNode)
        End If

    End Sub

    Private Sub Build(tool As ToolBase)
        ' Compiles the holder for the application's device platform, fills the error and
        ' statistics lists from the same output, and then disposes that output.
        Dim output As DynamicConfigCompilationOutput = CType(m_Resource, IDynamicConfigurationContainerResource).ConfigurationHolder.Compile(Me.Application.DevicePlatform)
        DisplayErrors(output)
        DisplayStatistics(output)
        output.Dispose()
    End Sub

    Private Sub BuildAndSend(tool As ToolBase)
        Dim output As DynamicConfigCompilationOutput = CType(m_Resource, IDynamicConfigurationContainerResource).ConfigurationHolder.Compile(Me.Application.DevicePlatform)
        DisplayErrors(output)
        DisplayStatistics(output)
        ' The device is configured only when the output reports no critical errors. Errors and
        ' statistics are shown either way.
        If Not output.HasCriticalErrors() Then
            m_Resource.ConfigureDeviceAsync(Me.Application.DevicePlatform)
        End If
        output.Dispose()
    End Sub

    Private Sub DisplayErrors(output As DynamicConfigCompilationOutput)
        Me.lvwErrors.Items.Clear()
        For Each compilError As DynamicConfigCompilationError In output.Errors

            ' The row text is the description and the Tag keeps the error for double-click
            ' navigation. Command sources get a second column such as "Assembly #1 / <command
            ' text>", other sources their ToString, and sourceless errors no second column.
            Dim item As ListViewItem = Me.lvwErrors.Items.Add(compilError.Description)
            item.Tag = compilError

            If compilError.Source IsNot Nothing Then
                If TypeOf compilError.Source Is DynamicConfigCommand Then
                    item.SubItems.Add(String.Format("{0} / {1}", DirectCast(compilError.Source, DynamicConfigCommand).Assembly.Name.Value, compilError.Source.ToString()))
                Else
                    item.SubItems.Add(compilError.Source.ToString())
                End If
            End If

            ' Error, warning and message severities map to image keys; any other severity leaves
            ' the default image.
            Select Case compilError.Severity
                Case ErrorSeverity.Error
                    item.ImageIndex = Me.imglstErrors.Images.IndexOfKey("Error")
                Case ErrorSeverity.Warning
                    item.ImageIndex = Me.imglstErrors.Images.IndexOfKey("Warning")
                Case ErrorSeverity.Message
                    item.ImageIndex = Me.imglstErrors.Images.IndexOfKey("Info")
            End Select

        Next

        ' The errors pane is brought to front only for critical errors; warnings alone leave the
        ' layout untouched.
        If output.HasCriticalErrors() Then
            Me.UltraDockManager1.ControlPanes(Me.lvwErrors).Show()
            Me.UltraDockManager1.ControlPanes(Me.lvwErrors).Activate()
        End If
    End Sub

    Private Sub lvwErrors_DoubleClick(sender As Object, e As EventArgs) Handles lvwErrors.DoubleClick

        If Me.lvwErrors.SelectedItems.Count = 0 Then
            Return
        End If

        ' Navigates to the error's source by searching the assemblies tree by reference. Sources
        ' without a node there, such as a file, leave the selection unchanged.
        Dim compilError As DynamicConfigCompilationError = DirectCast(Me.lvwErrors.SelectedItems(0).Tag, DynamicConfigCompilationError)
        If compilError.Source IsNot Nothing Then
            Dim node As UltraTreeNode = Me.GetTreeViewNodeFromTag(compilError.Source, Me.utvAssemblies.Nodes)
            If node IsNot Nothing Then
                SelectSingleTreeViewNode(Me.utvAssemblies, node)
            End If
        End If

    End Sub

    Private Sub DisplayStatistics(output As DynamicConfigCompilationOutput)
        Me.lvwStats.Items.Clear()
        ' The capacity for the percentage is the element length of the "DynamicConfig" memory-map
        ' entry. This requires the platform to implement ISupportsDeviceTemplate and to provide a
        ' MemoryMapComponent.
        Dim memoryMap As MemoryMapEntry = CType(CType(Me.m_Application.DevicePlatform, ISupportsDeviceTemplate).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("DynamicConfig")
        Me.lvwStats.Items.Add(String.Format("Number of assemblies compiled: {0}", output.AssemblyOutputs.Count))
        Me.lvwStats.Items.Add(String.Format("Number of compilation errors: {0}", output.Errors.Count))
        Me.lvwStats.Items.Add(String.Format("Assembly definition size: {0} bytes", output.AssemblyDefinitionLength))
        Me.lvwStats.Items.Add(String.Format("Custom data size: {0} bytes", output.DataLength))
        ' The % format multiplies by 100. For example, 3000 of 4096 bytes gives 0.732421875, which
        ' is shown as "3000/4096 bytes (73.2%)".
        Me.lvwStats.Items.Add(String.Format("Total configuration size: {0}/{1} bytes ({2:0.#%})", output.TotalLength, memoryMap.ElementLength, CDbl(output.TotalLength) / CDbl(memoryMap.ElementLength)))
    End Sub

#End Region


#Region "Objects tree view"

    ''' <summary>
    ''' Add file into view.
    ''' </summary>
    Private Sub AddFileIntoView(file As DynamicObjectsFile)

        ' The file node is labelled with the file name. Each resource child is labelled with its
        ' type's display name and its 1-based index, so Index 4 shows as "<display name> 5". The
        ' new file node then becomes the sole selection.
        Dim fileNode As UltraTreeNode = New UltraTreeNode()
        fileNode.Tag = file
        fileNode.Text = file.Name.Value
        Me.utvObjects.Nodes.Add(fileNode)

        For Each item In file.Snippet.Value.Resources
            Dim resNode As UltraTreeNode = New UltraTreeNode()
            resNode.Text = ResourceManager.GetResourceDisplayName(item.[GetType]()) & " " & item.Index + 1
            resNode.Tag = item
            fileNode.Nodes.Add(resNode)
        Next

        fileNode.Expanded = True
        SelectSingleTreeViewNode(Me.utvObjects, fileNode)

    End Sub

    ''' <summary>
    ''' Remove file from view.
    ''' </summary>
    Private Sub RemoveFileFromView(file As DynamicObjectsFile)
        ' Lookup is by reference, and the resource children are removed with their parent node.
        Dim fileNode As UltraTreeNode = Me.GetTreeViewNodeFromTag(file, Me.utvObjects.Nodes)
        If fileNode IsNot Nothing Then
            fileNode.Remove()
        End If
    End Sub

    Private Sub utvObjects_SelectionDragStart(sender As Object, e As EventArgs) Handles utvObjects.SelectionDragStart

        ' A drag starts only if at least one resource node is selected, and file nodes are
        ' ignored. The payload type List(Of ResourceUsageInfo) is exactly what
        ' utvAssemblies_DragOver checks for.
        Dim resources As List(Of ResourceUsageInfo) = New List(Of ResourceUsageInfo)()
        For Each node As UltraTreeNode In Me.utvObjects.SelectedNodes
            If TypeOf node.Tag Is ResourceUsageInfo Then
                resources.Add(CType(node.Tag, ResourceUsageInfo))
            End If
        Next

        If resources.Count > 0 Then
            Me.utvObjects.DoDragDrop(resources, DragDropEffects.Copy Or DragDropEffects.Move)
        End If
    End Sub

    Private Sub treeView_DragLeave(sender As Object, e As EventArgs) Handles utvObjects.DragLeave, utvAssemblies.DragLeave
        ' Leaving either tree clears the shared highlight so no stale drop marker remains.
        Me.m_DrawFilter.ClearDropHighlight()
    End Sub

#End Region

#Region "Assemblies tree view"

    ''' <summary>
    ''' Add assembly into view.
    ''' </summary>
    Private Sub AddAssemblyIntoView(asm As Assembly)

        ' Create node with assembly as tag.
        Dim asmNode As UltraTreeNode = New UltraTreeNode()
        ' The node must be in the tree before the command loop, because AddCommandIntoView locates
        ' its parent by searching for this tag.
        asmNode.Tag = asm
        Me.utvAssemblies.Nodes.Add(asmNode)
        SelectSingleTreeViewNode(Me.utvAssemblies, asmNode)

        ' Add all commands into the view.
        For Each cmd In asm.Commands
            ' Each command is built through the same path as a command added later.
            AddCommandIntoView(cmd)
        Next

        ' Make sure all nodes are expanded.
        asmNode.Expanded = True

        ' Change image of the assembly node.
        asmNode.Override.NodeAppearance.Image = Me.ImageList1.Images("Assembly")

        ' Change node text.
        UpdateDynamicObjectNodeText(asmNode, asm)

        ' Listen to name changes.
        AddHandler asm.Name.ValueChanged, AddressOf OnComponentNameChanged

        ' Listen to command collection changes.
        AddHandler asm.Commands.Inserted, AddressOf OnCommandAdded
        ' These per-assembly subscriptions are undone in RemoveAssemblyFromView, so every added
        ' assembly must also leave through that method.
        AddHandler asm.Commands.Removed, AddressOf OnCommandRemoved

    End Sub

    ''' <summary>
    ''' Remove assembly from view.
    ''' </summary>
    Private Sub RemoveAssemblyFromView(asm As Assembly)

        ' After the node is removed, the remaining assembly nodes are relabelled from their
        ' current model indices, since their "index:name" text would otherwise show old positions.
        Dim asmNode As UltraTreeNode = Me.GetTreeViewNodeFromTag(asm, Me.utvAssemblies.Nodes)
        If asmNode IsNot Nothing Then
            asmNode.Remove()
        End If

        UpdateAssemblyNodesText()

        ' The command nodes already left with the assembly node, so the lookup inside finds
        ' nothing. These calls matter only for unhooking each command's name handler.
        For Each cmd In asm.Commands
            RemoveCommandFromView(cmd)
        Next

        ' Stop listening to name changes.
        RemoveHandler asm.Name.ValueChanged, AddressOf OnComponentNameChanged

        ' Stop listening to command collection changes.
        RemoveHandler asm.Commands.Inserted, AddressOf OnCommandAdded
        RemoveHandler asm.Commands.Removed, AddressOf OnCommandRemoved

    End Sub

    ''' <summary>
    ''' Add command into the view (as a child of the assembly).
    ''' </summary>
    Private Sub AddCommandIntoView(command As DynamicConfigCommand)
        Dim cmdNode As UltraTreeNode = New UltraTreeNode()
        ' The parent is found through the command's Assembly back-reference. If that assembly has
        ' no node, the command is not shown and no name handler is attached.
        Dim asmNode As UltraTreeNode = Me.GetTreeViewNodeFromTag(command.Assembly, Me.utvAssemblies.Nodes)
        If asmNode IsNot Nothing Then

            ' Assign tag.
            cmdNode.Tag = command

            ' Add command node as a child of the assembly node.
            asmNode.Nodes.Add(cmdNode)
            asmNode.Expanded = True
            ' Each added command becomes the sole selection, which also updates the property grid
            ' and toolbar through AfterSelect.
            SelectSingleTreeViewNode(Me.utvAssemblies, cmdNode)

            ' Apply appropriate image.
            If TypeOf command Is WriteDynamicConfigToFlashCommand Then
                cmdNode.Override.NodeAppearance.Image = Me.ImageList1.Images("WriteFlashToFlash")
            ElseIf TypeOf command Is WriteInputValueToFlashCommand Then
                cmdNode.Override.NodeAppearance.Image = Me.ImageList1.Images("WriteInputToFlash")
            ElseIf TypeOf command Is LinkCommand Then
                cmdNode.Override.NodeAppearance.Image = Me.ImageList1.Images("Link")
            ElseIf TypeOf command Is GoToConfigOffsetCommand Then
                cmdNode.Override.NodeAppearance.Image = Me.ImageList1.Images("GoTo")
            ElseIf TypeOf command Is WriteResourcePropertyCommand Then
                cmdNode.Override.NodeAppearance.Image = Me.ImageList1.Images("WriteResourceProperty")
            ElseIf TypeOf command Is LoadDynamicResourceCommand Then
                cmdNode.Override.NodeAppearance.Image = Me.ImageList1.Images("LoadResource")
            ElseIf TypeOf command Is WriteResourceStringProperty Then
                cmdNode.Override.NodeAppearance.Image = Me.ImageList1.Images("WriteStringProperty")
            End If

            ' Change node text.
            UpdateDynamicObjectNodeText(cmdNode, command)

            ' Listen to name changes.
            AddHandler command.Name.ValueChanged, AddressOf OnComponentNameChanged
        End If
    End Sub

    ''' <summary>
    ''' Remove command from view.
    ''' </summary>
    Private Sub RemoveCommandFromView(command As DynamicConfigCommand)
        Dim cmdNode As UltraTreeNode = Me.GetTreeViewNodeFromTag(command, Me.utvAssemblies.Nodes)
        If cmdNode IsNot Nothing Then
            cmdNode.Remove()
        End If

        ' Stop listening to name changes.
        RemoveHandler command.Name.ValueChanged, AddressOf OnComponentNameChanged
    End Sub

    Private Sub utvAssemblies_DragOver(sender As Object, e As DragEventArgs) Handles utvAssemblies.DragOver
        ' Only a dragged resource list is accepted; anything else refuses the drop and clears the
        ' highlight.
        If Not e.Data.GetDataPresent(GetType(List(Of ResourceUsageInfo))) Then
            e.Effect = DragDropEffects.None
            Me.m_DrawFilter.ClearDropHighlight()
            Return
        End If

        Dim ptTree As Point = Me.utvAssemblies.PointToClient(New Point(e.X, e.Y))
        Dim node As UltraTreeNode = Me.utvAssemblies.GetNodeFromPoint(ptTree)
        ' Drops are allowed only onto assembly nodes. Command nodes and empty space refuse the
        ' drop.
        If node Is Nothing OrElse Not TypeOf node.Tag Is Assembly Then
            e.Effect = DragDropEffects.None
            Me.m_DrawFilter.ClearDropHighlight()
            Return
        End If

        ' Copy is chosen although the source allows Move, so the objects tree keeps its resource
        ' nodes.
        e.Effect = DragDropEffects.Copy
        Me.m_DrawFilter.SetDropHighlightNode(node, ptTree)

    End Sub

    Private Sub utvAssemblies_DragDrop(sender As Object, e As DragEventArgs) Handles utvAssemblies.DragDrop
        ' Each dropped resource becomes a LoadDynamicResourceCommand appended to the assembly
        ' under the pointer. It is named with a 1-based number, so Index 2 gives "Load Resource
        ' <display name> #3". It records the owning file's name, the resource index and the
        ' resource type.
        Dim resources As List(Of ResourceUsageInfo) = CType(e.Data.GetData(GetType(List(Of ResourceUsageInfo))), List(Of ResourceUsageInfo))
        If resources IsNot Nothing Then
            Dim ptTree As Point = Me.utvAssemblies.PointToClient(New Point(e.X, e.Y))
            Dim node As UltraTreeNode = Me.utvAssemblies.GetNodeFromPoint(ptTree)
            If node IsNot Nothing Then
                Dim asm As Assembly = CType(node.Tag, Assembly)
                For Each res In resources
                    Dim loadCmd As LoadDynamicResourceCommand = New LoadDynamicResourceCommand()
                    loadCmd.Name.Value = String.Format("Load Resource {0} #{1}", ResourceManager.GetResourceDisplayName(res.[GetType]()), res.Index + 1)
                    loadCmd.Filename.Value = DirectCast(Me.GetObjectFilesNodeFromResource(res).Tag, DynamicObjectsFile).Name.Value
                    loadCmd.ResourceIndex.Value = res.Index
                    loadCmd.ResourceType.Value = res.[GetType]()
                    asm.Commands.Add(loadCmd)
                Next
            End If

            ' The list is cleared after use, so the dragged list object is empty once the drop
            ' completes.
            resources.Clear()
        End If
        Me.m_DrawFilter.ClearDropHighlight()
    End Sub

    Private Sub utvAssemblies_AfterSelect(sender As Object, e As SelectEventArgs) Handles utvAssemblies.AfterSelect

        ' The property grid edits the first selected node's tag, which is an assembly or command
        ' object, and it is cleared when nothing is selected.
        If Me.utvAssemblies.SelectedNodes.Count = 0 Then
            Me.PropertyGrid1.SelectedObject = Nothing
        Else
            Me.PropertyGrid1.SelectedObject = DirectCast(Me.utvAssemblies.SelectedNodes(0).Tag, Object)
        End If

        Dim canEditObjects As Boolean = (SelectedDynamicObjects.Length > 0)
        Dim canAddCommands As Boolean = (Me.SelectedAssembly IsNot Nothing)

        ' Adding and importing assemblies are offered only with an empty selection. Paste needs
        ' copied objects and at most one selected node, which becomes the paste target.
        Me.UltraToolbarsManager1.Tools("AddAssembly").SharedProps.Visible = (Me.utvAssemblies.SelectedNodes.Count = 0)
        Me.UltraToolbarsManager1.Tools("ImportAssemblyFromFile").SharedProps.Visible = (Me.utvAssemblies.SelectedNodes.Count = 0)
        Me.UltraToolbarsManager1.Tools("SaveAssemblyToFile").SharedProps.Visible = canAddCommands
        Me.UltraToolbarsManager1.Tools("Copy").SharedProps.Visible = canEditObjects
        Me.UltraToolbarsManager1.Tools("Paste").SharedProps.Visible = (Me.m_ObjectsCopied.Count > 0 AndAlso Me.utvAssemblies.SelectedNodes.Count <= 1)
        Me.UltraToolbarsManager1.Tools("DeleteAssemblyObject").SharedProps.Visible = canEditObjects
        Me.UltraToolbarsManager1.Tools("MoveUp").SharedProps.Visible = canEditObjects
        Me.UltraToolbarsManager1.Tools("MoveDown").SharedProps.Visible = canEditObjects

        Me.UltraToolbarsManager1.Tools("GotoSource").SharedProps.Visible = (Me.SelectedCommand IsNot Nothing AndAlso TypeOf Me.SelectedCommand Is LinkCommand)
        Me.UltraToolbarsManager1.Tools("AddGoTo").SharedProps.Visible = (canAddCommands)
        Me.UltraToolbarsManager1.Tools("AddWriteFlashToFlash").SharedProps.Visible = (canAddCommands)
        Me.UltraToolbarsManager1.Tools("AddWriteInputToFlash").SharedProps.Visible = (canAddCommands)
        Me.UltraToolbarsManager1.Tools("AddWriteResourceProperty").SharedProps.Visible = (canAddCommands)
        Me.UltraToolbarsManager1.Tools("AddWriteStringProperty").SharedProps.Visible = (canAddCommands)
        Me.UltraToolbarsManager1.Tools("AddLink").SharedProps.Visible = (canAddCommands)

        ' Completes a pending AddLink when the newly selected node is a non-link command. A
        ' LinkCommand targeting that command, named e.g. "Link to X in assembly Y", is appended to
        ' the waiting assembly. Selecting an assembly or another link keeps the link pending.
        If Me.m_AssemblyNodeWaitingLink IsNot Nothing AndAlso Me.SelectedCommand IsNot Nothing AndAlso Not TypeOf Me.SelectedCommand Is LinkCommand Then
            Me.utvAssemblies.Appearance.Cursor = Cursors.[Default]
            Dim linkCmd As LinkCommand = New LinkCommand()
            linkCmd.Command.Value = DirectCast(Me.utvAssemblies.SelectedNodes(0).Tag, DynamicConfigCommand)
            linkCmd.Name.Value = String.Format("Link to {0} in assembly {1}", linkCmd.Command.Value.Name.Value, linkCmd.Command.Value.Assembly.Name.Value)
            DirectCast(Me.m_AssemblyNodeWaitingLink.Tag, Assembly).Commands.Add(linkCmd)
            Me.m_AssemblyNodeWaitingLink = Nothing
        End If

    End Sub

#End Region

#Region "Helper function"
    ''' <summary>
    ''' Returns the file node whose snippet contains the resource, or Nothing; the drop handler uses
    ''' it to name the file a load command reads from.
    ''' </summary>
    Private Function GetObjectFilesNodeFromResource(res As ResourceUsageInfo) As UltraTreeNode
        For Each fileNode As UltraTreeNode In Me.utvObjects.Nodes
            If DirectCast(fileNode.Tag, DynamicObjectsFile).Snippet.Value.Resources.Contains(res) Then
                Return fileNode
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Depth-first, pre-order search by reference identity, so only the exact instance matches and
    ''' the first match in tree order is returned.
    ''' </summary>
    Private Function GetTreeViewNodeFromTag(tagObject As Object, fromCollection As TreeNodesCollection) As UltraTreeNode
        For Each node As UltraTreeNode In fromCollection
            If node.Tag Is tagObject Then
                Return node
            End If
            Dim foundDeeper As UltraTreeNode = GetTreeViewNodeFromTag(tagObject, node.Nodes)
            If foundDeeper IsNot Nothing Then
                Return foundDeeper
            End If
        Next
        Return Nothing
    End Function

    Private Sub UpdateDynamicObjectNodeText(node As UltraTreeNode, obj As DynamicConfigObject)
        If TypeOf obj Is Assembly Then
            ' Assembly text is "index:name", so an assembly named Main at position 1 shows
            ' "1:Main". Command text comes from the command's own ToString.
            node.Text = Me.m_Holder.Assemblies.IndexOf(CType(obj, Assembly)) & ":" & obj.Name.Value
        ElseIf TypeOf obj Is DynamicConfigCommand Then
            node.Text = obj.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Renames every assembly node, since each one's text embeds its assembly's list index.
    ''' </summary>
    Private Sub UpdateAssemblyNodesText()
        For Each asmNode As UltraTreeNode In Me.utvAssemblies.Nodes
            UpdateDynamicObjectNodeText(asmNode, DirectCast(asmNode.Tag, DynamicConfigObject))
        Next
    End Sub

    Private Sub SelectSingleTreeViewNode(tree As UltraTree, node As UltraTreeNode)
        ' Clearing first makes the node the only selection; setting ActiveNode moves the focus cue
        ' to it.
        tree.SelectedNodes.Clear()
        node.Selected = True
        tree.ActiveNode = node
    End Sub

    Private Sub treeView_MouseDown(sender As Object, e As MouseEventArgs) Handles utvAssemblies.MouseDown, utvObjects.MouseDown
        Dim treeCtrl As UltraTree = CType(sender, UltraTree)
        ' A right-click selects the node under the pointer before the context menu opens. An
        ' existing multi-selection is kept if the node is already part of it, otherwise it is
        ' replaced; right-clicking empty space clears the selection.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim node As UltraTreeNode = treeCtrl.GetNodeFromPoint(e.Location)
            If node Is Nothing Then
                treeCtrl.SelectedNodes.Clear()
                Return
            End If
            If node.Selected = False Then
                treeCtrl.SelectedNodes.Clear()
            End If
            node.Selected = True
            treeCtrl.ActiveNode = node
        End If
    End Sub

#End Region

#Region "TreeViewDrawFilter"
    Private Sub m_DrawFilter_Invalidate(sender As Object, e As EventArgs) Handles m_DrawFilter.Invalidate
        ' Both trees are repainted because they share the one filter.
        Me.utvObjects.Invalidate()
        Me.utvAssemblies.Invalidate()
    End Sub

    Private Sub m_DrawFilter_QueryStateAllowedForNode(sender As Object, e As TreeViewDrawFilter.QueryStateAllowedForNodeEventArgs) Handles m_DrawFilter.QueryStateAllowedForNode
        ' Only assembly nodes may be highlighted, and only as a drop on the node itself, matching
        ' the rule in utvAssemblies_DragOver.
        If TypeOf e.Node.Tag Is Assembly Then
            e.StatesAllowed = DropLinePosition.OnNode
        Else
            e.StatesAllowed = DropLinePosition.None
        End If
    End Sub
#End Region

#Region "Model handlers"
    Private Sub OnFileAdded(sender As Object, e As PowerListEventArgs(Of DynamicObjectsFile))
        ' Model-to-view bridge for the holder's Files collection.
        AddFileIntoView(e.Element)
    End Sub

    Private Sub OnFileRemoved(sender As Object, e As PowerListEventArgs(Of DynamicObjectsFile))
        RemoveFileFromView(e.Element)
    End Sub

    Private Sub OnAssemblyAdded(sender As Object, e As PowerListEventArgs(Of Assembly))
        ' Model-to-view bridge for the holder's Assemblies collection.
        AddAssemblyIntoView(e.Element)
    End Sub

    Private Sub OnAssemblyRemoved(sender As Object, e As PowerListEventArgs(Of Assembly))
        RemoveAssemblyFromView(e.Element)
    End Sub

    Private Sub OnComponentNameChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        ' The owner is the assembly or command whose Name changed, since these are the only owners
        ' subscribed. The search is limited to the assemblies tree.
        Dim node As UltraTreeNode = GetTreeViewNodeFromTag(e.Property.Owner, Me.utvAssemblies.Nodes)
        If node IsNot Nothing Then
            UpdateDynamicObjectNodeText(node, CType(e.Property.Owner, DynamicConfigObject))
        End If
    End Sub

    Private Sub OnCommandAdded(sender As Object, e As PowerListEventArgs(Of DynamicConfigCommand))
        ' Subscribed per assembly in AddAssemblyIntoView; it adds the command under its owning
        ' assembly's node.
        AddCommandIntoView(e.Element)
    End Sub

    Private Sub OnCommandRemoved(sender As Object, e As PowerListEventArgs(Of DynamicConfigCommand))
        RemoveCommandFromView(e.Element)
    End Sub
#End Region

End Class
End Namespace
