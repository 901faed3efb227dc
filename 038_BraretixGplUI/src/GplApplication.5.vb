' Recomputes which ribbon, project-explorer and drawing context-menu commands are enabled or
' visible from the current application state. ActivateOrDeactivateCommands derives a set of state
' flags, writes every ribbon tool between BeginUpdate and EndUpdate, then calls
' ActivateOrDeactivateProjectContextCommands, lets the UI platform update its own tools and
' finally raises RefreshingToolbarsState. The explorer context commands follow the type of the
' first selected node's Tag. The drawing drop-down rebuilds its actions, then shows port-related
' items from the selected blocks and the port under the mouse. Tools are looked up by string key,
' so each key must exist in the toolbar manager.
Imports System.Drawing.Printing
Imports Braretix.Gpl.UI.Panes
Imports Braretix.Gpl.UI.Tools
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Collections
Imports Braretix.Gpl.Model.Preferences
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Connections
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.UIPlatforms
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Network.Data
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinTabbedMdi
Partial Public Class GplApplication
    Implements IDisposable

#Region "   Fields  "

#End Region

#Region "   Events  "
#End Region

#Region "   ActivateOrDeactivateCommands"
    ''' <summary>
    ''' Meant to be called whenever connection, project, document, selection or debug state changes,
    ''' since no tool state here updates itself.
    ''' </summary>
    Public Sub ActivateOrDeactivateCommands()

        Dim serviceConnected As Boolean = Me.ObjectServer IsNot Nothing AndAlso Me.ObjectServer.IsOpen
        Dim projectOpen As Boolean = Me.m_ProjectManager IsNot Nothing AndAlso Not Me.m_ProjectOpening
        ' A document only counts as active while no docked pane holds focus, so clicking into a
        ' docked pane disables every document-level command even though a tab is still open.
        Dim documentActive As Boolean = projectOpen AndAlso Me.m_ProjectManager.ActiveDocument IsNot Nothing AndAlso Me.m_MdiManager.ActiveTab IsNot Nothing AndAlso Me.m_DockManager.ActivePane Is Nothing
        Dim documentActiveIsDrawing As Boolean = documentActive AndAlso TypeOf Me.m_ProjectManager.ActiveDocument.Document Is Braretix.Gpl.Model.IDrawingDocument AndAlso Me.m_MdiManager.ActiveTab IsNot Nothing AndAlso Me.m_DockManager.ActivePane Is Nothing
        Dim documentActiveLocked As Boolean = documentActive AndAlso Me.m_ProjectManager.ActiveDocument.Locked
        ' Work counts as in progress when debugging is active or the device debugger is paused.
        ' For example, with a project open, DebugActive False and the debugger paused, inProgress
        ' is True: StartDebugging is disabled and StopDebugging enabled.
        Dim inProgress As Boolean = projectOpen AndAlso (Me.DebugActive OrElse (Me.DevicePlatform IsNot Nothing AndAlso Me.DevicePlatform.Debugger.Paused))
        Dim deviceOnline As Boolean = Me.DevicePlatform IsNot Nothing AndAlso Me.DevicePlatform.DeviceIsOnline
        Dim selectedObjectCount As Integer
        Dim connectedToObjectServerAndEnabled As Boolean = serviceConnected AndAlso Me.DevicePlatform IsNot Nothing AndAlso Me.DevicePlatform.Device.IsEnabledForCommunication
        Dim supportsDeviceBacukp As Boolean = Me.DevicePlatform IsNot Nothing AndAlso Me.DevicePlatform.SupportsBackupToDevice

        ' Stays 0 unless a drawing is active. The cast assumes that an active document whose
        ' Document is an IDrawingDocument is a DrawingDocumentController.
        If documentActiveIsDrawing Then
            selectedObjectCount = CType(Me.m_ProjectManager.ActiveDocument, DrawingDocumentController).SelectedShapes.Length
        End If

        'Enable or disable ribbon commands
        Me.m_ToolBars.BeginUpdate()

        'Copy/Paste
        Me.m_ToolBars.Tools("Cut").SharedProps.Enabled = documentActive AndAlso Me.m_ProjectManager.ActiveDocument.CanCut
        Me.m_ToolBars.Tools("Copy").SharedProps.Enabled = documentActive AndAlso Me.m_ProjectManager.ActiveDocument.CanCopy
        Me.m_ToolBars.Tools("Paste").SharedProps.Enabled = documentActive AndAlso Me.m_ProjectManager.ActiveDocument.CanPaste

        'Duplicate
        Me.m_ToolBars.Tools("Duplicate").SharedProps.Enabled = documentActiveIsDrawing AndAlso Not documentActiveLocked AndAlso selectedObjectCount > 0

        'Undo/Redo
        Me.m_ToolBars.Tools("Undo").SharedProps.Enabled = documentActive AndAlso Me.m_ProjectManager.ActiveDocument.CanUndo
        Me.m_ToolBars.Tools("Redo").SharedProps.Enabled = documentActive AndAlso Me.m_ProjectManager.ActiveDocument.CanRedo

        'Delete
        Me.m_ToolBars.Tools("Delete").SharedProps.Enabled = documentActive AndAlso Me.m_ProjectManager.ActiveDocument.CanDelete

        'Find/Replace/Select All/MultiSelect/Save As Code Snippet
        Me.m_ToolBars.Tools("Find").SharedProps.Enabled = projectOpen
        Me.m_ToolBars.Tools("Replace").SharedProps.Enabled = projectOpen
        Me.m_ToolBars.Tools("SelectAll").SharedProps.Enabled = documentActive
        Me.m_ToolBars.Tools("SaveAsCodeSnippet").SharedProps.Enabled = documentActive AndAlso Me.m_ProjectManager.ActiveDocument.CanCopy

        'Encapsulate
        Me.m_ToolBars.Tools("EncapsulatePopup").SharedProps.Enabled = documentActiveIsDrawing AndAlso Not inProgress AndAlso selectedObjectCount > 0

        'Auto Link
        Me.m_ToolBars.Tools("AutoLinkSelection").SharedProps.Visible = documentActiveIsDrawing AndAlso Not inProgress AndAlso selectedObjectCount > 0
        ' ShowParentLevel is enabled for any composite block view but only shown while nothing is
        ' selected. With one shape selected it stays enabled but hidden.
        Me.m_ToolBars.Tools("ShowParentLevel").SharedProps.Enabled = documentActive AndAlso TypeOf Me.m_ProjectManager.ActiveDocument.Document Is Braretix.Gpl.Model.Shapes.Blocks.CompositeBlock
        Me.m_ToolBars.Tools("ShowParentLevel").SharedProps.Visible = documentActive AndAlso TypeOf Me.m_ProjectManager.ActiveDocument.Document Is Braretix.Gpl.Model.Shapes.Blocks.CompositeBlock AndAlso selectedObjectCount = 0

        'Zoom
        Me.m_ToolBars.Tools("Zoom").SharedProps.Enabled = documentActiveIsDrawing
        Me.m_ToolBars.Tools("ZoomIn").SharedProps.Enabled = documentActiveIsDrawing
        Me.m_ToolBars.Tools("ZoomOut").SharedProps.Enabled = documentActiveIsDrawing
        Me.m_ToolBars.Tools("ZoomToPageSize").SharedProps.Enabled = documentActiveIsDrawing

        'Build framework
        Me.m_ToolBars.Tools("GenerateClass").SharedProps.Enabled = documentActiveIsDrawing

        Me.m_ToolBars.Tools("BuildToolbox").SharedProps.Enabled = True

        Me.m_ToolBars.Tools("DeviceInformation").SharedProps.Enabled = Me.UIPlatform IsNot Nothing AndAlso (deviceOnline OrElse Me.UIPlatform.SupportsOfflineDeviceInformation)

        ' The AndAlso chain short-circuits, so the cast and the lookup only run for an active
        ' drawing with a device platform. The item appears only when the replace manager finds at
        ' least one candidate type for the selection. Enabled depends only on the lock, so
        ' visibility is the real gate.
        Me.m_ToolBars.Tools("ReplaceBlock").SharedProps.Visible = documentActiveIsDrawing AndAlso Me.DevicePlatform IsNot Nothing AndAlso Me.DevicePlatform.BlockReplaceManager.FindTypeList(CType(Me.m_ProjectManager.ActiveDocument, DrawingDocumentController).SelectedObjects).Count > 0
        Me.m_ToolBars.Tools("ReplaceBlock").SharedProps.Enabled = Not documentActiveLocked

        'Connect/link/close
        Me.m_ToolBars.Tools("ConnectToServer").SharedProps.Enabled = Not inProgress
        Me.m_ToolBars.Tools("ConnectToDevice").SharedProps.Enabled = Not inProgress AndAlso serviceConnected
        Me.m_ToolBars.Tools("Close").SharedProps.Enabled = documentActive
        Me.m_ToolBars.Tools("RecentProjectList").SharedProps.Enabled = Not inProgress AndAlso serviceConnected
        Me.m_ToolBars.Tools("NewProject").SharedProps.Enabled = Not inProgress AndAlso serviceConnected
        Me.m_ToolBars.Tools("Save").SharedProps.Enabled = projectOpen
        Me.m_ToolBars.Tools("SavePopup").SharedProps.Enabled = projectOpen
        Me.m_ToolBars.Tools("ImportFromFile").SharedProps.Enabled = Not inProgress AndAlso serviceConnected
        Me.m_ToolBars.Tools("ImportPopup").SharedProps.Enabled = Not inProgress AndAlso serviceConnected
        Me.m_ToolBars.Tools("ExportToFile").SharedProps.Enabled = projectOpen
        ' Device backup commands are hidden entirely on platforms without backup support. Their
        ' Enabled flags are still set so they are correct once shown.
        Me.m_ToolBars.Tools("ImportFromDevice").SharedProps.Visible = supportsDeviceBacukp
        Me.m_ToolBars.Tools("ImportFromDevice").SharedProps.Enabled = Not inProgress AndAlso deviceOnline
        Me.m_ToolBars.Tools("ExportToDevice").SharedProps.Visible = supportsDeviceBacukp
        Me.m_ToolBars.Tools("ExportToDevice").SharedProps.Enabled = projectOpen AndAlso Not inProgress AndAlso deviceOnline
        Me.m_ToolBars.Tools("AutoConvertProject").SharedProps.Enabled = projectOpen AndAlso Not inProgress
        Me.m_ToolBars.Tools("ConvertProjectPopup").SharedProps.Enabled = projectOpen AndAlso Not inProgress
        Me.m_ToolBars.Tools("CloseProject").SharedProps.Enabled = projectOpen AndAlso Not inProgress

        ''Print
        Me.m_ToolBars.Tools("PageSetup").SharedProps.Enabled = documentActive
        Me.m_ToolBars.Tools("PrintPreview").SharedProps.Enabled = documentActive
        Me.m_ToolBars.Tools("Print").SharedProps.Enabled = documentActive
        Me.m_ToolBars.Tools("PrintPopup").SharedProps.Enabled = Me.ProjectManager IsNot Nothing
        Me.m_ToolBars.Tools("PrintReport").SharedProps.Enabled = Me.DevicePlatform IsNot Nothing

        ''Alignment
        Me.m_ToolBars.Tools("Add").SharedProps.Enabled = projectOpen AndAlso Not inProgress
        ' Alignment and spacing need at least two selected objects. With exactly one selected,
        ' selectedObjectCount is 1 and all of these stay disabled.
        Me.m_ToolBars.Tools("AlignLefts").SharedProps.Enabled = documentActiveIsDrawing AndAlso selectedObjectCount > 1
        Me.m_ToolBars.Tools("AlignTops").SharedProps.Enabled = documentActiveIsDrawing AndAlso selectedObjectCount > 1
        Me.m_ToolBars.Tools("AlignRights").SharedProps.Enabled = documentActiveIsDrawing AndAlso selectedObjectCount > 1
        Me.m_ToolBars.Tools("AlignBottoms").SharedProps.Enabled = documentActiveIsDrawing AndAlso selectedObjectCount > 1
        Me.m_ToolBars.Tools("AlignCenters").SharedProps.Enabled = documentActiveIsDrawing AndAlso selectedObjectCount > 1
        Me.m_ToolBars.Tools("AlignMiddles").SharedProps.Enabled = documentActiveIsDrawing AndAlso selectedObjectCount > 1
        Me.m_ToolBars.Tools("SameWidth").SharedProps.Enabled = documentActiveIsDrawing AndAlso selectedObjectCount > 1
        Me.m_ToolBars.Tools("HorizontalSpacingEqual").SharedProps.Enabled = documentActiveIsDrawing AndAlso selectedObjectCount > 1
        Me.m_ToolBars.Tools("VerticalSpacingEqual").SharedProps.Enabled = documentActiveIsDrawing AndAlso selectedObjectCount > 1

        ''Debug
        Me.m_ToolBars.Tools("StartDebugging").SharedProps.Enabled = projectOpen AndAlso Not inProgress AndAlso deviceOnline
        Me.m_ToolBars.Tools("StopDebugging").SharedProps.Enabled = projectOpen AndAlso inProgress
        Me.m_ToolBars.Tools("ClearDebugValues").SharedProps.Enabled = projectOpen
        Me.m_ToolBars.Tools("BuildProject").SharedProps.Enabled = projectOpen AndAlso Not inProgress
        Me.m_ToolBars.Tools("SendToDevice").SharedProps.Enabled = projectOpen AndAlso Not inProgress AndAlso deviceOnline
        Me.m_ToolBars.Tools("Synchronize").SharedProps.Enabled = Me.DevicePlatform IsNot Nothing AndAlso projectOpen AndAlso Not inProgress
        ' WorkOffline stays available while the platform is already offline, and otherwise only
        ' when the object server is open and the device is enabled for communication.
        Me.m_ToolBars.Tools("WorkOffline").SharedProps.Enabled = Me.DevicePlatform IsNot Nothing AndAlso (Me.DevicePlatform.WorkOffline OrElse connectedToObjectServerAndEnabled) AndAlso Not inProgress
        Me.m_ToolBars.Tools("GenerateDebug").SharedProps.Enabled = Me.DevicePlatform IsNot Nothing AndAlso Not inProgress
        Me.m_ToolBars.Tools("RoundDebugValues").SharedProps.Enabled = projectOpen

        ' ProtectProject is the only tool checked with Exists before use. Every other key here is
        ' indexed directly.
        If Me.m_ToolBars.Tools.Exists("ProtectProject") Then
            Me.m_ToolBars.Tools("ProtectProject").SharedProps.Enabled = projectOpen
        End If

        ''Display Help for selected object
        Me.m_ToolBars.Tools("HelpOnSelectedObject").SharedProps.Visible = selectedObjectCount = 1

        'Drawing Tools
        Me.m_ToolBars.Ribbon.ContextualTabGroups("DrawingTools").Visible = selectedObjectCount > 0

        ' Closes the batch opened by BeginUpdate. The explorer context method below opens its own
        ' batch, so it runs after this one has closed.
        Me.m_ToolBars.EndUpdate()

        'Activate project related context menu commands
        ActivateOrDeactivateProjectContextCommands()

        ' Skipped when no UI platform is loaded.
        Me.UIPlatform?.UpdatePlatformTools()

        ' Raised last so that handlers see the final state of every tool set above.
        RaiseEvent RefreshingToolbarsState(Me, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Only acts while the project explorer has focus. Otherwise it disables DeleteObject and
    ''' leaves all other context visibility as it was.
    ''' </summary>
    Public Sub ActivateOrDeactivateProjectContextCommands()
        If Not Me.m_ProjectExplorer.Focused Then
            Me.m_ToolBars.Tools("DeleteObject").SharedProps.Enabled = False

            Return
        End If
        'Hack since Infragistics ToolInstances seems pretty much broken.
        Me.m_ToolBars.BeginUpdate()

        ' Only the first selected node decides the menu contents. An empty selection leaves node
        ' as Nothing, so visibility is left unchanged and only the Enabled flags below are
        ' applied.
        Dim node As UltraTreeNode = If(Me.m_ProjectExplorer.SelectedNodes.Count = 0, Nothing, Me.m_ProjectExplorer.SelectedNodes(0))

        'Manage visibility/enable state of context menu commands
        If node IsNot Nothing AndAlso node.Tag IsNot Nothing Then

            ' The order of the TypeOf tests matters. A Tag that is both an IDocument and a Shape
            ' takes the IDocument branch, which is why that branch tests for Shape again when
            ' deciding DuplicateDocument.
            If TypeOf node.Tag Is Project Then
                'project are root elements, add command only possible
                GetToolInstance(Me.m_ToolBars.Tools("Add").SharedProps.ToolInstances, Me.m_ToolBars.Tools("ProjectContext")).InstanceProps.Visible = DefaultableBoolean.True
                ' The Add and Rename settings above change only their instances owned by the
                ' ProjectContext menu, found through GetToolInstance, so the ribbon copies of
                ' those tools are unaffected.
                Me.m_ToolBars.Tools("DeleteObject").SharedProps.Visible = False
                GetToolInstance(Me.m_ToolBars.Tools("Rename").SharedProps.ToolInstances, Me.m_ToolBars.Tools("ProjectContext")).InstanceProps.IsFirstInGroup = True
                Me.m_ToolBars.Tools("ViewContent").SharedProps.Visible = False
                Me.m_ToolBars.Tools("Show").SharedProps.Visible = False
                Me.m_ToolBars.Tools("DuplicateDocument").SharedProps.Visible = False
            ElseIf TypeOf node.Tag Is IDocument Then
                'objects containing a document => more flexibility
                GetToolInstance(Me.m_ToolBars.Tools("Add").SharedProps.ToolInstances, Me.m_ToolBars.Tools("ProjectContext")).InstanceProps.Visible = DefaultableBoolean.False
                Me.m_ToolBars.Tools("DeleteObject").SharedProps.Visible = True
                GetToolInstance(Me.m_ToolBars.Tools("Rename").SharedProps.ToolInstances, Me.m_ToolBars.Tools("ProjectContext")).InstanceProps.IsFirstInGroup = False
                Me.m_ToolBars.Tools("ViewContent").SharedProps.Visible = True
                Me.m_ToolBars.Tools("Show").SharedProps.Visible = False

                If TypeOf node.Tag Is Shape Then
                    Me.m_ToolBars.Tools("DuplicateDocument").SharedProps.Visible = False
                ElseIf TypeOf node.Tag Is ICopyProjectDocument Then
                    Me.m_ToolBars.Tools("DuplicateDocument").SharedProps.Visible = True
                Else
                    Me.m_ToolBars.Tools("DuplicateDocument").SharedProps.Visible = False
                End If
            ElseIf TypeOf node.Tag Is Shape Then
                'children of project => specific commands
                GetToolInstance(Me.m_ToolBars.Tools("Add").SharedProps.ToolInstances, Me.m_ToolBars.Tools("ProjectContext")).InstanceProps.Visible = DefaultableBoolean.False
                Me.m_ToolBars.Tools("DeleteObject").SharedProps.Visible = True
                GetToolInstance(Me.m_ToolBars.Tools("Rename").SharedProps.ToolInstances, Me.m_ToolBars.Tools("ProjectContext")).InstanceProps.IsFirstInGroup = False

                ' Content can only be viewed for composite blocks that allow exposing their
                ' internal view. Other shapes hide ViewContent.
                If TypeOf node.Tag Is CompositeBlock AndAlso CType(node.Tag, CompositeBlock).CanExposeInternalView Then
                    Me.m_ToolBars.Tools("ViewContent").SharedProps.Visible = True
                Else
                    Me.m_ToolBars.Tools("ViewContent").SharedProps.Visible = False
                End If

                Me.m_ToolBars.Tools("Show").SharedProps.Visible = True
                Me.m_ToolBars.Tools("DuplicateDocument").SharedProps.Visible = False

            End If

        End If


        ' Enabled for delete and duplicate depends only on debugging. Their visibility was already
        ' decided from the node type above.
        If Me.DebugActive Then
            Me.m_ToolBars.Tools("DeleteObject").SharedProps.Enabled = False
            Me.m_ToolBars.Tools("DuplicateDocument").SharedProps.Enabled = False
        Else
            Me.m_ToolBars.Tools("DeleteObject").SharedProps.Enabled = True
            Me.m_ToolBars.Tools("DuplicateDocument").SharedProps.Enabled = True
        End If

        Me.m_ToolBars.EndUpdate()
    End Sub

#End Region

#Region "   ToolBars Customization"

    ''' <summary>
    ''' Delegates to the toolbar manager's built-in customization.
    ''' </summary>
    Public Sub CustomizeToolBars()
        Me.m_ToolBars.Customize()
    End Sub

#End Region

#Region "     Private Methods   "

    ''' <summary>
    ''' Linear scan over a tool's instances that returns the first one whose Owner is the same
    ''' object reference as owner, or Nothing when none matches. Callers above use the result
    ''' directly, so the instance must exist in that owner.
    ''' </summary>
    Private Function GetToolInstance(ByVal tools As ToolsCollection, ByVal owner As Object) As ToolBase
        Dim toolsEnumerator As ToolEnumerator = tools.GetEnumerator
        Dim tool As ToolBase

        While toolsEnumerator.MoveNext
            tool = toolsEnumerator.Current
            If Object.ReferenceEquals(tool.Owner, owner) Then
                Return tool
            End If
        End While

        Return Nothing
    End Function

    Private Sub ManageShapeCommand(ByVal tool As ToolBase)
        Dim tagData As Object = tool.SharedProps.Tag
        ' The tool's Tag is expected to hold a pair of action info and target object. A Nothing
        ' tag gives a default pair, so InvokeObjectAction receives Nothing for both the target and
        ' the action info.
        Dim actionPair As KeyValuePair(Of ObjectActionInfo, Object) = If(tagData Is Nothing, Nothing, CType(tagData, KeyValuePair(Of ObjectActionInfo, Object)))

        Me.InvokeObjectAction(actionPair.Value, actionPair.Key)
    End Sub

#End Region

#Region "    Drawing ContextMenu"
    ''' <summary>
    ''' Prepares the drawing context drop-down before it opens. Actions are rebuilt first, then
    ''' port-related items are shown from the current selection and the port under the mouse. It
    ''' assumes the active document is a DrawingDocumentController.
    ''' </summary>
    Private Sub ManageDrawingContextDropDown()

        BuildContextMenuActions()

        Dim drawingDocument As DrawingDocumentController = CType(Me.m_ProjectManager.ActiveDocument, DrawingDocumentController)
        ' Nothing when the menu was not opened over a port. This decides between the
        ' selection-wide items and the LinkTo item below.
        Dim clickedPort As IPort = drawingDocument.GetPortUnderMouse

        Dim selectionHasInputPort As Boolean
        Dim selectionHasOutputPort As Boolean
        Dim selectionIsLocked As Boolean

        Dim selectedOutputBlocks As New List(Of Block)
        Dim selectedInputBlocks As New List(Of Block)

        'Get list of selected blocks having outputs (displayed or not)
        For Each shapeObject As Object In drawingDocument.SelectedObjects
            ' Only Block instances are counted, so connections and other selected shapes never add
            ' port commands. A block with both port kinds lands in both lists.
            If TypeOf shapeObject Is Block Then
                If CType(shapeObject, Block).OutputPorts.Count > 0 Then
                    selectedOutputBlocks.Add(CType(shapeObject, Block))
                End If

                If CType(shapeObject, Block).InputPorts.Count > 0 Then
                    selectedInputBlocks.Add(CType(shapeObject, Block))
                End If
            End If
        Next

        ' Only the counts are used. Ports count whether or not they are displayed, so the
        ' visibility commands can bring hidden ports back.
        selectionHasOutputPort = selectedOutputBlocks.Count > 0
        selectionHasInputPort = selectedInputBlocks.Count > 0
        selectionIsLocked = drawingDocument.Locked

        'Monitor Outputs
        If Not selectionIsLocked AndAlso clickedPort Is Nothing Then
            Me.m_ToolBars.Tools("MonitorAllOutputs").SharedProps.Visible = selectionHasOutputPort
        Else
            Me.m_ToolBars.Tools("MonitorAllOutputs").SharedProps.Visible = False
        End If

        'Toggle Collapsed Blocks
        Dim collapseExpandTool As ToolBase = Me.m_ToolBars.Tools(CollapseExpandToolKey)
        ' The collapse or expand item is optional. When present, its caption is refreshed on every
        ' opening so that it matches the current collapsed state.
        If collapseExpandTool IsNot Nothing Then
            If OnQueryToggleCollapsedBlocksState() Then
                collapseExpandTool.SharedProps.Visible = True
                collapseExpandTool.SharedProps.Caption = GetCollapseExpandMenuDisplayText()
            Else
                collapseExpandTool.SharedProps.Visible = False
            End If
        End If

        'Port Formatting
        Me.m_ToolBars.Tools("PortFormat").SharedProps.Visible = selectionHasOutputPort

        'Port Visibility
        Me.m_ToolBars.Tools("PortVisibility").SharedProps.Visible = selectionHasOutputPort OrElse selectionHasInputPort
        Me.m_ToolBars.Tools("PortVisibilityInput").SharedProps.Visible = selectionHasInputPort
        Me.m_ToolBars.Tools("PortVisibilityOutput").SharedProps.Visible = selectionHasOutputPort

        'Link To...
        Dim linkToSubmenuVisibility As Boolean = Not selectionIsLocked AndAlso clickedPort IsNot Nothing
        ' LinkTo starts as visible for a clicked port on an unlocked drawing, then port rules
        ' narrow it. Exported ports are tested before IInputPort, so an exported input port
        ' follows the exported rule. Any other port kind, for example a plain output, keeps the
        ' item visible. Example: an ExportedOutputPort that is connected as input, clicked while
        ' viewing its own block as the document, gives False Or False, so the item is hidden.
        If linkToSubmenuVisibility Then
            If TypeOf clickedPort Is ExportedInputPort Then
                linkToSubmenuVisibility = Not CType(clickedPort, ExportedInputPort).IsConnectedAsInput OrElse clickedPort.Block Is drawingDocument.Document
            ElseIf TypeOf clickedPort Is ExportedOutputPort Then
                linkToSubmenuVisibility = Not CType(clickedPort, ExportedOutputPort).IsConnectedAsInput OrElse clickedPort.Block IsNot drawingDocument.Document
            ElseIf TypeOf clickedPort Is IInputPort Then
                linkToSubmenuVisibility = Not CType(clickedPort, IInputPort).IsConnected
            End If
        End If

        Me.m_ToolBars.Tools("LinkTo").SharedProps.Visible = linkToSubmenuVisibility
        ' The clicked port, possibly Nothing, is stored on the tool so that the LinkTo handlers
        ' know which port to link.
        Me.m_ToolBars.Tools("LinkTo").SharedProps.Tag = clickedPort

        ' The platform adjusts its own link-to entries for the same port.
        Me.UIPlatform.RefreshLinkToMenuVisibility(clickedPort)
    End Sub

#End Region

End Class
