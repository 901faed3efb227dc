' Builds and handles the toolbar menus that act on the blocks selected in the active drawing:
' showing or hiding input and output ports, editing port formats, and replacing blocks, plus the
' central tool-click dispatcher. Each drop-down builder first removes the tools it created last
' time from the shared toolbar manager. It then creates one tool per entry derived from the
' current selection and stores in the tool's caption or Tag the data its click handler reads back.
' utmMain_ToolClick routes clicks by tool category to these handlers, and otherwise to a delegate
' registered under the tool key. Every handler assumes the active document is a
' DrawingDocumentController, and its DirectCast fails otherwise.
Option Strict On
Option Explicit On
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Plugins
Imports Braretix.Gpl.UI.Drawing
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.Model.Plugins.Drawing
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Gpl.Model.Info
Imports Braretix.Shared.Runtime

Partial Public Class GplApplication
    Implements IDisposable

#Region "Methods"
    Private Sub ManagePortVisibilityInput()

        ' Rebuilds the input-port visibility submenu from the current selection each time it is
        ' called.
        Dim ptvMenu As PopupMenuTool = DirectCast(m_ToolBars.Tools("PortVisibilityInput"), PopupMenuTool)
        ' Keys are copied out first so that tools are not removed from the manager while
        ' ptvMenu.Tools is still being enumerated.
        Dim toolKey As New List(Of String)

        For Each tool As ToolBase In ptvMenu.Tools
            toolKey.Add(tool.Key)
        Next

        For Each key As String In toolKey
            ' Removing each old root tool from the manager also drops it from the menu, so the
            ' menu is rebuilt from empty and the numbered keys can be reused without clashing.
            Me.m_ToolBars.Tools.Remove(Me.m_ToolBars.Tools(key))
        Next

        Dim drawingController As DrawingDocumentController = DirectCast(Me.m_ProjectManager.ActiveDocument, DrawingDocumentController)

        ' With nothing selected, the menu is left empty.
        If drawingController.SelectedObjects.Count <> 0 Then
            Dim manager As New PortVisibilityManager
            ' Each dictionary key becomes a menu caption, and its value supplies the check state
            ' and the enabled flag for that entry.
            Dim mappedValues As Dictionary(Of String, PortVisibilityMappedValues) = manager.ManageInputs(drawingController.SelectedObjects)
            Dim i As Integer = 0

            For Each entry As KeyValuePair(Of String, PortVisibilityMappedValues) In mappedValues
                ' If adding an entry fails, that entry is skipped; the counter has already
                ' advanced, so later keys stay unique.
                Try

                    ' Keys follow the enumeration order: three entries give PortVisibilityInput#0,
                    ' #1 and #2.
                    Dim tool As New CustomTools.CustomStateButtonTool("PortVisibilityInput#" & i)
                    ' inc counter
                    i += 1
                    Dim menuItem As String = entry.Key

                    tool.Checked = entry.Value.Checked
                    ' utmMain_ToolClick matches this category to route the click to
                    ' ManagePortVisibilityInputToolClick.
                    tool.SharedProps.Category = "PortVisibilityInput"
                    ' The caption must be the port name, because the click handler compares
                    ' port.Name against it.
                    tool.SharedProps.Caption = menuItem
                    ' The Tag holds the caption, a space, and the integer form of the check value;
                    ' nothing in this file reads it back.
                    tool.SharedProps.Tag = menuItem & " " & CType(entry.Value.Checked, Integer)
                    tool.SharedProps.ShowInCustomizer = False
                    tool.SharedProps.Enabled = entry.Value.MenuEnable
                    ' The tool must be registered as a root tool in the manager before AddTool can
                    ' place an instance of it in the menu by key.
                    Me.m_ToolBars.Tools.Add(tool)
                    tool = DirectCast(ptvMenu.Tools.AddTool(tool.Key), CustomTools.CustomStateButtonTool)
                Catch ex As Exception
                    ' ignore errors if we cannot add some shortcuts
                End Try
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same rebuild as ManagePortVisibilityInput, but for output ports: it uses ManageOutputs and
    ''' the PortVisibilityOutput category and key prefix.
    ''' </summary>
    Private Sub ManagePortVisibilityOutput()

        Dim ptvMenu As PopupMenuTool = DirectCast(m_ToolBars.Tools("PortVisibilityOutput"), PopupMenuTool)
        Dim toolKey As New List(Of String)

        For Each tool As ToolBase In ptvMenu.Tools
            toolKey.Add(tool.Key)
        Next

        For Each key As String In toolKey
            Me.m_ToolBars.Tools.Remove(Me.m_ToolBars.Tools(key))
        Next

        Dim drawingController As DrawingDocumentController = DirectCast(Me.m_ProjectManager.ActiveDocument, DrawingDocumentController)

        If drawingController.SelectedObjects.Count <> 0 Then
            Dim manager As New PortVisibilityManager
            Dim mappedValues As Dictionary(Of String, PortVisibilityMappedValues) = manager.ManageOutputs(drawingController.SelectedObjects)
            Dim i As Integer = 0

            For Each entry As KeyValuePair(Of String, PortVisibilityMappedValues) In mappedValues
                Try

                    Dim tool As New CustomTools.CustomStateButtonTool("PortVisibilityOutput#" & i)
                    ' inc counter
                    i += 1
                    Dim menuItem As String = entry.Key

                    tool.Checked = entry.Value.Checked
                    ' This category routes clicks to ManagePortVisibilityOutputToolClick.
                    tool.SharedProps.Category = "PortVisibilityOutput"
                    tool.SharedProps.Caption = menuItem
                    tool.SharedProps.Tag = menuItem & " " & CType(entry.Value.Checked, Integer)
                    tool.SharedProps.ShowInCustomizer = False
                    tool.SharedProps.Enabled = entry.Value.MenuEnable
                    Me.m_ToolBars.Tools.Add(tool)
                    tool = DirectCast(ptvMenu.Tools.AddTool(tool.Key), CustomTools.CustomStateButtonTool)
                Catch ex As Exception
                    ' ignore errors if we cannot add some shortcuts
                End Try
            Next
        End If
    End Sub
    ''' <summary>
    ''' Applies the clicked entry's check state to the input ports, on every selected block, whose
    ''' Name equals the tool caption.
    ''' </summary>
    Private Sub ManagePortVisibilityInputToolClick(tool As ToolBase)

        Dim documentController As DrawingDocumentController = DirectCast(Me.m_ProjectManager.ActiveDocument, DrawingDocumentController)

        If documentController.SelectedObjects.Count <> 0 Then
            For Each selectedObject As Object In documentController.SelectedObjects
                If TypeOf (selectedObject) Is Block Then
                    Dim selectedBlock As Block = DirectCast(selectedObject, Block)

                    ' When several blocks are selected, same-named ports change together; for
                    ' example, port "In1" is shown or hidden on each selected block that has one.
                    For Each port As IPort In selectedBlock.InputPorts
                        If port.Name.Equals(DirectCast(tool, CustomTools.CustomStateButtonTool).SharedProps.Caption) Then
                            ' Any state other than Checked, including Indeterminate, hides the
                            ' port.
                            If DirectCast(tool, CustomTools.CustomStateButtonTool).Checked = CheckState.Checked Then
                                port.Visible = True
                            Else
                                port.Visible = False
                            End If
                        End If
                    Next

                    ' Called for each selected block, even when none of its ports matched the
                    ' caption.
                    selectedBlock.NotifyPortsChanged()
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Output-port counterpart of ManagePortVisibilityInputToolClick, using the same
    ''' caption-to-name matching.
    ''' </summary>
    Private Sub ManagePortVisibilityOutputToolClick(tool As ToolBase)

        Dim documentController As DrawingDocumentController = DirectCast(Me.m_ProjectManager.ActiveDocument, DrawingDocumentController)

        If documentController.SelectedObjects.Count <> 0 Then
            For Each selectedObject As Object In documentController.SelectedObjects
                If TypeOf (selectedObject) Is Block Then
                    Dim selectedBlock As Block = DirectCast(selectedObject, Block)

                    For Each port As IPort In selectedBlock.OutputPorts
                        If port.Name.Equals(DirectCast(tool, CustomTools.CustomStateButtonTool).SharedProps.Caption) Then
                            If DirectCast(tool, CustomTools.CustomStateButtonTool).Checked = CheckState.Checked Then
                                port.Visible = True
                            Else
                                port.Visible = False
                            End If
                        End If
                    Next

                    selectedBlock.NotifyPortsChanged()
                End If
            Next
        End If
    End Sub
    Private Sub ManageReplaceBlockToolClick(tool As ToolBase)

        Dim documentController As DrawingDocumentController = DirectCast(Me.m_ProjectManager.ActiveDocument, DrawingDocumentController)
        ' The placer is built from the platform's replace manager and handles the actual swap.
        Dim placer As New BlockReplace.BlockPlacer(Me.DevicePlatform.BlockReplaceManager)

        ' OfType drops selected objects that are not blocks; the tool's Tag must hold the target
        ' Type.
        placer.ReplaceBlocks(documentController.SelectedObjects.OfType(Of Block)(),
                             DirectCast(tool.SharedProps.Tag, Type),
                             documentController.Document)
    End Sub
    ''' <summary>
    ''' Dynamically fill the port format menu. Called on DropDown event.
    ''' </summary>
    Private Sub ManagePortFormatPopupMenuDropDown()

        Dim formatListMenu As ListTool = DirectCast(Me.m_ToolBars.Tools("PortFormatList"), ListTool)

        For Each item As Infragistics.Win.UltraWinToolbars.ListToolItem In formatListMenu.ListToolItems
            Me.m_ToolBars.Tools.Remove(Me.m_ToolBars.Tools(item.Key))
        Next

        formatListMenu.ListToolItems.Clear()

        Dim documentController As DrawingDocumentController = DirectCast(Me.m_ProjectManager.ActiveDocument, DrawingDocumentController)

        If documentController.SelectedObjects.Count <> 0 Then
            ' Grouping by display name lets one menu entry edit same-named ports across all
            ' selected blocks.
            Dim menuEntries As New Dictionary(Of String, PortCollection)


            ' build list of menu entries
            For Each selectedObject As Object In documentController.SelectedObjects
                If TypeOf (selectedObject) Is Block Then
                    Dim selectedBlock As Block = DirectCast(selectedObject, Block)

                    ' add output ports
                    For Each outputPort As IPort In selectedBlock.OutputPorts
                        ' Hidden ports are not offered for formatting.
                        If outputPort.Visible Then
                            If menuEntries.ContainsKey(outputPort.DisplayName) Then
                                ' the menu entry already exists
                                ' - the master shape is put first
                                If selectedObject Is documentController.SelectedMasterShape Then
                                    ' The master shape's port goes first because the format dialog
                                    ' reads ports(0). For example, if non-master block B is
                                    ' processed before master A, "Out" ends up as [A.Out, B.Out].
                                    menuEntries(outputPort.DisplayName).Insert(0, outputPort)
                                Else
                                    menuEntries(outputPort.DisplayName).Add(outputPort)
                                End If
                            Else
                                ' does not exists yet - let's create it
                                Dim ports As PortCollection = New PortCollection
                                ports.Add(outputPort)
                                menuEntries.Add(outputPort.DisplayName, ports)
                            End If
                        End If
                    Next
                End If
            Next

            Dim extraMenuEntries As Integer = 0

            For Each entry As KeyValuePair(Of String, PortCollection) In menuEntries
                Try
                    ' Keys run PortFormat#0, PortFormat#1 and so on in dictionary order.
                    Dim tool As ButtonTool = New ButtonTool("PortFormat#" & Convert.ToString(extraMenuEntries))
                    extraMenuEntries += 1

                    Dim menuItem As String = entry.Key & "..."

                    ' Only with exactly one selected object does the caption show the current
                    ' format, for example "Out... (No Format)".
                    If documentController.SelectedObjects.Count = 1 Then
                        Dim portFormatString As String = "No Format"

                        If entry.Value(0).Format IsNot Nothing Then
                            ' The format text is rendered in the context of the port's block's
                            ' project.
                            portFormatString = entry.Value(0).Format.ToString(entry.Value(0).Block.Project)
                        End If

                        menuItem = menuItem & " (" & portFormatString & ")"
                    End If

                    tool.SharedProps.Category = "Format"
                    tool.SharedProps.Caption = menuItem
                    ' The whole PortCollection is stored so that the click handler edits every
                    ' grouped port.
                    tool.SharedProps.Tag = entry.Value
                    tool.SharedProps.ShowInCustomizer = False

                    Me.m_ToolBars.Tools.Add(tool)
                    ' The list item key equals the tool key, so a selection can be mapped back to
                    ' this ButtonTool and its Tag.
                    formatListMenu.ListToolItems.Add(tool.Key, tool.SharedProps.Caption)
                Catch ex As Exception
                    ' ignore errors if we cannot add some shortcuts
                End Try
            Next
        End If
    End Sub
    ''' <summary>
    ''' Respond to a port format combo entry selection.
    ''' </summary>
    Private Sub ManagePortFormatToolClick(tool As ToolBase)

        ' The Tag was set by ManagePortFormatPopupMenuDropDown; an empty collection does nothing.
        Dim ports As PortCollection = DirectCast(tool.SharedProps.Tag, PortCollection)

        If ports.Count <> 0 Then
            Using dlg As New UIPlatforms.Formats.FormatCreator

                dlg.Text = ports(0).Name & " Format Editor"
                dlg.Application = Me
                ' The editor is seeded with the first port's format, which is the master shape's
                ' when it is among the selection.
                dlg.Format = ports(0).Format
                dlg.ShowDialog()

                ' Ports change only on OK; any other result leaves them untouched.
                If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
                    For Each port As IPort In ports
                        If dlg.Format Is Nothing Then
                            ' format none
                            port.Format = Nothing
                        Else
                            ' Each port gets the result of its own Clone call rather than sharing
                            ' dlg.Format.
                            port.Format = dlg.Format.Clone()
                        End If
                    Next

                    ' The chosen format is recorded as recent only after an OK.
                    dlg.RecentFormatHelper.AddToRecentFormats(dlg.Format)
                End If
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Tool click event.
    ''' </summary>
    Private Sub utmMain_ToolClick(sender As Object, e As ToolClickEventArgs) Handles m_ToolBars.ToolClick

        ' The wait cursor is restored in Finally on every path, including exceptions.
        Cursor.Current = Cursors.WaitCursor

        Try
            ' Category checks are tested before the m_Actions lookup, so a tool with a matching
            ' category never reaches a registered action.
            If e.Tool.SharedProps.Category = "ShapeCommands" Then
                ManageShapeCommand(e.Tool)
            ElseIf e.Tool.SharedProps.Category = "ViewToolbarsStateButton" Then
                ManageToolbarsVisibility(e.Tool)

            ElseIf e.Tool.SharedProps.Category = "PortFormatContext" Then

                ' For list selections, the item key names the ButtonTool created in
                ' ManagePortFormatPopupMenuDropDown, whose Tag holds the ports.
                Dim tool As ToolBase = Me.m_ToolBars.Tools(e.ListToolItem.Key)
                Me.ManagePortFormatToolClick(tool)

            ElseIf e.Tool.SharedProps.Category.Equals("PortVisibilityInput") Then
                ManagePortVisibilityInputToolClick(e.Tool)

            ElseIf e.Tool.SharedProps.Category.Equals("PortVisibilityOutput") Then
                ManagePortVisibilityOutputToolClick(e.Tool)
            ElseIf e.Tool.SharedProps.Category.Equals("ReplaceBlock") Then

                Me.ManageReplaceBlockToolClick(e.Tool)
            ElseIf Me.m_Actions.ContainsKey(e.Tool.Key) Then

                ' dispatch action to current document
                Dim action As [Delegate] = Me.m_Actions(e.Tool.Key)

                ' Actions are stored as plain delegates of two signatures; a delegate of any other
                ' type is silently ignored.
                If TypeOf (action) Is ActionCallback Then
                    CType(action, ActionCallback).Invoke()
                ElseIf TypeOf (action) Is ToolClickActionCallback Then
                    CType(action, ToolClickActionCallback).Invoke(e)
                End If
            End If

        Catch os As InvalidConditionException
            ' InvalidConditionException is shown to the user as a warning, while any other
            ' exception is only logged.
            MessageBox.Show(os.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Catch ex As Exception
            ErrorManager.LogError(ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub
#End Region
End Class
