' Implements a dialog where the user renames, reorders, shows or hides, and reformats the input
' and output ports of one block. LoadPorts builds a stored list of list-view items per side and
' snapshots each port's format into an original and a current dictionary. All edits act only on
' those items and on the current-format dictionary; the OK handler writes names, visibility,
' changed formats and order back to the block inside a document batch update. Search boxes filter
' each list view through ReloadItems, which records where each stored item is displayed so that
' GetCustomizedOrderedList can fold on-screen reordering back into the full stored list.
' ActivateCommandsForPorts recomputes toolbar enabling after every selection, focus or format
' change.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Runtime
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinToolbars
Namespace UIPlatforms
Public Class PortsConfiguration
    Private m_Application As GplApplication
    Private m_Block As Block
    ''' <summary>
    ''' True while items are being loaded or re-added, so ListView_ItemCheck leaves check states
    ''' alone during programmatic changes.
    ''' </summary>
    Private m_ManualChange As Boolean
    Private m_Document As Documents.DrawingDocumentController
    ''' <summary>
    ''' The list view that currently has focus, or Nothing when neither has it; toolbar commands act
    ''' on its selection.
    ''' </summary>
    Private m_SelectedListView As ListView
    ''' <summary>
    ''' Displayed index of the first input item whose tag is not exactly an ExportedInputPort, as
    ''' returned by ReloadItems; Move Down stops one item before it.
    ''' </summary>
    Private m_StandardInputFirstIndex As Integer
    Private m_StandardOutputFirstIndex As Integer
    ''' <summary>
    ''' Formats captured at load time, keyed by port; on OK a port's format is written only when its
    ''' current entry differs from this one.
    ''' </summary>
    Private m_OriginalPortFormats As New Dictionary(Of Port, PortFormat)
    ''' <summary>
    ''' Working copy of port formats edited by the format commands; the block's ports are not
    ''' touched until OK.
    ''' </summary>
    Private m_CurrentPortFormats As New Dictionary(Of Port, PortFormat)
    Private m_RecentFormatHelper As Braretix.Gpl.UI.UIPlatforms.RecentFormatHelper
    ''' <summary>
    ''' Every non-program-only input item, including items hidden by the search filter; the same
    ''' item objects are also placed in lvwInputs.
    ''' </summary>
    Private m_InputPortItems As New List(Of ListViewItem)
    Private m_OutputPortItems As New List(Of ListViewItem)
    ''' <summary>
    ''' Maps an index in m_InputPortItems to that item's index in lvwInputs; indexes of filtered-out
    ''' items have no key. Rebuilt by each ReloadItems.
    ''' </summary>
    Private m_InputIndexMapping As New Dictionary(Of Integer, Integer)
    Private m_OutputIndexMapping As New Dictionary(Of Integer, Integer)
    Private Shared m_ToolbarStyle As ToolbarStyle = ToolbarStyle.Office2007

    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    Public Property Block() As Block
        Get
            Return m_Block
        End Get
        Set(ByVal value As Block)
            m_Block = value
        End Set
    End Property

    Public Property Document() As Braretix.Gpl.UI.Documents.DrawingDocumentController
        Get
            Return m_Document
        End Get
        Set(ByVal value As Braretix.Gpl.UI.Documents.DrawingDocumentController)
            m_Document = value
        End Set
    End Property

    ''' <summary>
    ''' Created on first use, so Application and its project must be set before anything reads this
    ''' property.
    ''' </summary>
    Private ReadOnly Property RecentFormatHelper() As Braretix.Gpl.UI.UIPlatforms.RecentFormatHelper
        Get
            If (m_RecentFormatHelper Is Nothing) Then
                m_RecentFormatHelper = New Braretix.Gpl.UI.UIPlatforms.RecentFormatHelper(Me.Application.ProjectManager.Project)
            End If
            Return m_RecentFormatHelper
        End Get
    End Property

    ''' <summary>
    ''' Order matters here: LoadPorts fills the stored lists, then ReloadItems with an empty search
    ''' shows every item, because every string contains the empty string. Its result replaces the
    ''' provisional boundary counts that LoadPorts set.
    ''' </summary>
    Private Sub ConfigurePorts_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath

        If (SystemInformation.IsMenuAnimationEnabled) Then
            utmMain.MenuAnimationStyle = Infragistics.Win.UltraWinToolbars.MenuAnimationStyle.Fade
        Else
            utmMain.MenuAnimationStyle = Infragistics.Win.UltraWinToolbars.MenuAnimationStyle.None
        End If

        utmMain.Style = ToolbarStyle.Office2007

        m_ManualChange = True
        LoadPorts()
        m_StandardInputFirstIndex = ReloadItems("", lvwInputs, m_InputPortItems, m_InputIndexMapping, GetType(ExportedInputPort))
        m_StandardOutputFirstIndex = ReloadItems("", lvwOutputs, m_OutputPortItems, m_OutputIndexMapping, GetType(ExportedOutputPort))
        m_ManualChange = False

        ' The format lists are filled before ActivateCommandsForPorts, which asks the helper
        ' whether recent and favorite formats exist.
        BuildFormatTools()
        ActivateCommandsForPorts()
        ' Passes this form to the runtime manager under the name "Window".
        CustomizablePropertyManager.InvokeMethod("Window", Me)
    End Sub

    Private Sub PortsConfiguration_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        ' By default, select the first output, which is most probably the most valuable info to modify
        If (lvwOutputs.Items.Count > 0) Then
            lvwOutputs.Items(0).Selected = True
            lvwOutputs.Focus()
        ElseIf (lvwInputs.Items.Count > 0) Then
            lvwInputs.Items(0).Selected = True
            lvwInputs.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Applies all pending edits to the block. FinishBatchUpdate is called on both the
    ''' validation-failure path and the success path, so the batch opened here is always closed.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim port As IPort
        Dim portList As List(Of ListViewItem)
        m_Document.BeginBatchUpdate()

        ' The check applies only when the block shows at least one port. For example, two
        ' unchecked inputs and no checked outputs give 0 checked items against 2 items, so the
        ' dialog refuses to close.
        If (lvwInputs.CheckedItems.Count + lvwOutputs.CheckedItems.Count = 0 _
                    AndAlso lvwInputs.Items.Count + lvwOutputs.Items.Count > 0) Then
            MessageBox.Show("At least one input or one output must be visible.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            m_Document.FinishBatchUpdate()
            Return
        Else
            ' Reorder inputs and set the new name and visiblitiy of the element
            portList = GetCustomizedOrderedList(m_InputPortItems, lvwInputs, m_InputIndexMapping)
            For indexItem As Integer = 0 To portList.Count - 1
                Dim item As ListViewItem = portList(indexItem)
                port = CType(item.Tag, IPort)
                ' Only exported ports of a customizable block take the edited text as their name,
                ' which matches the ports whose labels BeforeLabelEdit allows to be edited.
                If (TypeOf port Is ExportedPort AndAlso port.Block.UserCustomizable) Then
                    CType(port, ExportedPort).Name = item.Text
                End If
                ' Comparing against the snapshot avoids reassigning a format the user never
                ' changed.
                If Not Object.Equals(m_CurrentPortFormats(port), m_OriginalPortFormats(port)) Then
                    port.Format = m_CurrentPortFormats(port)
                End If
                port.Visible = item.Checked
                ' Moving each port to its loop index in ascending order leaves the first N
                ' positions in displayed order.
                If port.Block.UserCustomizable Then m_Block.InputPorts.MoveItemToIndex(port, indexItem)
            Next

            ' Reorder outputs and set the new name and visiblitiy of the element
            portList = GetCustomizedOrderedList(m_OutputPortItems, lvwOutputs, m_OutputIndexMapping)
            For indexItem As Integer = 0 To portList.Count - 1
                Dim item As ListViewItem = portList(indexItem)
                port = CType(item.Tag, IPort)
                If (TypeOf port Is ExportedPort AndAlso port.Block.UserCustomizable) Then
                    CType(port, ExportedPort).Name = item.Text
                End If
                port.Visible = item.Checked
                ' We must force VerifyCustomEnumerationInProject to be called before port.Format is defined because when changing the 
                ' format of a port from block A to block B, it triggers only the part of the code that handles the custom enumerations
                ' contained in block B where an internal code handles the CE files chaining which has already be done for block A in the
                ' previous loops
                If (TypeOf m_CurrentPortFormats(port) Is EnumFormat) Then
                    VerifyCustomEnumerationInProject(CType(m_CurrentPortFormats(port), EnumFormat))
                End If
                If Not Object.Equals(m_CurrentPortFormats(port), m_OriginalPortFormats(port)) Then
                    port.Format = m_CurrentPortFormats(port)
                End If
                If port.Block.UserCustomizable Then m_Block.OutputPorts.MoveItemToIndex(port, indexItem)
            Next
        End If
        ' The block is notified once, after all names, formats and positions are set, and before
        ' the batch closes and the project is marked changed.
        m_Block.NotifyPortsChanged()
        m_Document.FinishBatchUpdate()
        m_Document.Application.ProjectManager.Project.NotifyProjectChanged()
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Creates one item per port that is not ProgramOnly. Program-only ports get no item and no
    ''' format entry, so the OK handler never touches them.
    ''' </summary>
    Private Sub LoadPorts()
        m_ManualChange = True
        Dim portIndex As Integer = -1
        Dim portItem As ListViewItem
        ' Provisional values only; the Load handler overwrites both with the boundaries computed
        ' by ReloadItems.
        m_StandardInputFirstIndex = m_Block.InputPorts.Count
        m_StandardOutputFirstIndex = m_Block.OutputPorts.Count

        For Each port As Port In m_Block.InputPorts
            portIndex += 1
            If (Not port.ProgramOnly) Then
                ' Dictionary.Add throws if the same port object is enumerated twice, so each port
                ' must appear once across both collections.
                m_OriginalPortFormats.Add(port, port.Format)
                m_CurrentPortFormats.Add(port, port.Format)
                portItem = New ListViewItem(port.DisplayName)
                portItem.Checked = port.Visible
                portItem.Tag = port

                ' Lavender marks ports that must be connected and pale goldenrod marks ports with
                ' external connections; ListView_ItemCheck keeps both kinds checked.
                If port.MustBeConnected Then
                    portItem.BackColor = Color.Lavender
                ElseIf port.HasExternalConnections Then
                    portItem.BackColor = Color.PaleGoldenrod
                End If
                m_InputPortItems.Add(portItem)
            End If
        Next

        portIndex = -1
        For Each port As Port In m_Block.OutputPorts
            portIndex += 1
            If (Not port.ProgramOnly) Then
                m_OriginalPortFormats.Add(port, port.Format)
                m_CurrentPortFormats.Add(port, port.Format)
                portItem = New ListViewItem(port.DisplayName)
                portItem.Checked = port.Visible
                portItem.Tag = port
                ' Only output items get a second column holding the format text, and
                ' UpdatePortItem relies on that column existing.
                portItem.SubItems.Add(String.Empty)
                If (port.Format IsNot Nothing) Then portItem.SubItems(1).Text = port.Format.ToString(Block.Project)
                If port.MustBeConnected Then
                    portItem.BackColor = Color.Lavender
                ElseIf (port.HasExternalConnections) Then
                    portItem.BackColor = Color.PaleGoldenrod
                End If
                m_OutputPortItems.Add(portItem)
            End If
        Next

        m_ManualChange = False
    End Sub

    ''' <summary>
    ''' Runs only for formats whose key is "CE". If the project can resolve the enumeration but has
    ''' none registered under that key, and a file named after the enumeration exists in the custom
    ''' enumeration directory, the file is loaded and added to the project. For example, an
    ''' enumeration named Modes would load Modes.enum from that directory.
    ''' </summary>
    Private Sub VerifyCustomEnumerationInProject(ByVal enumFormat As EnumFormat)
        ' If the enumerationKey is equal to "CE" it means that our enumFormat references a custom enumeration.
        ' If so, it may happen that this particular enumeration is defined not in the project but in the block library
        ' . So we need to check in block library if the enumeration exists and we need to add it to the project
        ' if the project not yet contained this enumeration.
        If enumFormat.EnumerationKey = "CE" Then
            Dim enumeration As Enumeration = enumFormat.GetEnumeration(m_Document.Application.ProjectManager.Project)

            If (enumeration IsNot Nothing) Then
                If (m_Document.Application.ProjectManager.Project.CustomEnumerations.GetEnumerationFromKey(enumFormat.EnumerationKey) Is Nothing) Then
                    If CustomEnumerationManager.IsEnumFileExists(enumeration.Name) Then
                        Dim newEnumeration As Enumeration = CustomEnumerationManager.LoadEnumFile(System.IO.Path.Combine(CustomEnumerationManager.GetCustomEnumDirectoryPath, enumeration.Name & ".enum"))
                        m_Document.Application.ProjectManager.Project.CustomEnumerations.Enumerations.Add(newEnumeration)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Needs a single selection in a list of at least two items. The first item cannot move, so it
    ''' only gets focus back. Otherwise, an item at index 3 is removed and reinserted at 2. The
    ''' stored list picks up the change later, through the index mapping.
    ''' </summary>
    Private Sub MoveSelectedItemUp()
        If (m_SelectedListView Is Nothing) Then Return
        If (m_SelectedListView.SelectedItems.Count <> 1) Then Return
        If (m_SelectedListView.Items.Count < 2) Then Return

        If (m_SelectedListView.SelectedItems.Item(0).Index = 0) Then
            m_SelectedListView.FocusedItem = m_SelectedListView.Items(0)
            m_SelectedListView.Focus()
            Return
        End If

        Dim selectedIndex As Integer = m_SelectedListView.SelectedItems.Item(0).Index
        Dim item As ListViewItem = m_SelectedListView.Items(selectedIndex)
        m_SelectedListView.Items.Remove(item)
        m_SelectedListView.Items.Insert(selectedIndex - 1, item)
        m_SelectedListView.FocusedItem = item
        m_SelectedListView.Focus()
    End Sub

    ''' <summary>
    ''' Mirror of MoveSelectedItemUp. With a single item, or when the last item is selected, it only
    ''' restores focus. Otherwise the item moves from index i to i + 1.
    ''' </summary>
    Private Sub MoveSelectedItemDown()
        If (m_SelectedListView Is Nothing) Then Return
        If (m_SelectedListView.SelectedItems.Count <> 1) Then Return

        If (m_SelectedListView.Items.Count < 2) Then
            m_SelectedListView.FocusedItem = m_SelectedListView.Items(0)
            m_SelectedListView.Focus()
            Return
        End If

        If (m_SelectedListView.SelectedItems.Item(0).Index = m_SelectedListView.Items.Count - 1) Then
            m_SelectedListView.FocusedItem = m_SelectedListView.Items(m_SelectedListView.Items.Count - 1)
            m_SelectedListView.Focus()
            Return
        End If

        Dim selectedIndex As Integer = m_SelectedListView.SelectedItems(0).Index
        Dim item As ListViewItem = m_SelectedListView.Items(selectedIndex)
        m_SelectedListView.Items.Remove(item)
        m_SelectedListView.Items.Insert(selectedIndex + 1, item)
        m_SelectedListView.FocusedItem = item
        m_SelectedListView.Focus()
    End Sub

    ''' <summary>
    ''' Starts in-place editing of the single selected label when the view allows label editing;
    ''' BeforeLabelEdit may still cancel it.
    ''' </summary>
    Private Sub RenameSelectedItem()
        If (m_SelectedListView Is Nothing) Then Return
        If (m_SelectedListView.SelectedItems.Count <> 1) Then Return
        If (Not m_SelectedListView.LabelEdit) Then Return

        m_SelectedListView.SelectedItems.Item(0).BeginEdit()
    End Sub

    ''' <summary>
    ''' Blocks renaming of any port that the OK handler would not rename: non-exported ports and
    ''' ports whose block is not customizable.
    ''' </summary>
    Private Sub ListView_BeforeLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles lvwInputs.BeforeLabelEdit, lvwOutputs.BeforeLabelEdit
        Dim port As IPort = CType(CType(sender, ListView).Items(e.Item).Tag, IPort)
        If (Not port.Block.UserCustomizable) OrElse (Not TypeOf port Is ExportedPort) Then
            e.CancelEdit = True
        End If
    End Sub

    ''' <summary>
    ''' Tracking the focused list lets the toolbar act on it; while neither list has focus, the list
    ''' is Nothing and most commands disable.
    ''' </summary>
    Private Sub ListView_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles lvwInputs.Enter, lvwOutputs.Enter
        m_SelectedListView = CType(sender, ListView)
        ActivateCommandsForPorts()
    End Sub

    Private Sub ListView_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles lvwInputs.Leave, lvwOutputs.Leave
        m_SelectedListView = Nothing
        ActivateCommandsForPorts()
    End Sub

    ''' <summary>
    ''' A port that must be connected or already has external connections cannot be hidden, because
    ''' any attempt to change its check state is forced back to Checked. The rule is skipped while
    ''' m_ManualChange is set.
    ''' </summary>
    Private Sub ListView_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lvwInputs.ItemCheck, lvwOutputs.ItemCheck
        If (m_ManualChange) Then Return

        Dim port As Port = CType(CType(sender, ListView).Items.Item(e.Index).Tag, Port)
        If (port.MustBeConnected Or port.HasExternalConnections) Then
            e.NewValue = CheckState.Checked
        Else
            Return
        End If
    End Sub

    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvwInputs.SelectedIndexChanged, lvwOutputs.SelectedIndexChanged
        Dim listView As ListView = CType(sender, ListView)

        ActivateCommandsForPorts()
    End Sub

    ''' <summary>
    ''' Double-clicking an output opens the format creator for the selected ports, the same as the
    ''' Format command.
    ''' </summary>
    Private Sub lvwOutputs_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lvwOutputs.DoubleClick
        SetFormatOnSelectedPorts(Nothing, False)
    End Sub

    ''' <summary>
    ''' Stops the Format dropdown from opening when nothing is selected.
    ''' </summary>
    Private Sub utmMain_BeforeToolDropdown(ByVal sender As Object, ByVal e As BeforeToolDropdownEventArgs) Handles utmMain.BeforeToolDropdown
        If (e.Tool.Key = "Format") Then e.Cancel = (GetSelectedPorts.Length = 0)
    End Sub

    Private Sub utmMain_ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs) Handles utmMain.ToolClick
        Select Case e.Tool.Key
            Case "Rename"
                RenameSelectedItem()
            Case "MoveUp"
                MoveSelectedItemUp()
            Case "MoveDown"
                MoveSelectedItemDown()
            Case "Format", "CreateNewFormat"
                ' This algorithm is designed so that the format is defined once for all the ports.
                ' So we just take the first selected port and look for its format, and then apply 
                ' the recognized format to all the selected ports
                SetFormatOnSelectedPorts(Nothing, False)
                BuildFormatTools()
                ActivateCommandsForPorts()
            Case "ClearList"
                If (MessageBox.Show("Are-you sure you want to clear the list or recent formats?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes) Then Return
                ClearRecentFormats()
                BuildFormatTools()
                ActivateCommandsForPorts()
            Case "ClearFormat"
                SetFormatOnSelectedPorts(Nothing, True)
                ActivateCommandsForPorts()
            Case "RecentFormatList", "FavoriteFormatList"
                ' Each list entry's Tag holds a stored format configuration, which the helper
                ' turns back into a format before it is applied.
                SetFormatOnSelectedPorts(RecentFormatHelper.CreateFormatFromConfigurationElement(CType(e.ListToolItem.Tag, FormatConfigurationElement)), False)
                BuildFormatTools()
                ActivateCommandsForPorts()
            Case "ManageFavoriteFormats"
                Dim manager As New Formats.FavoriteFormatManager
                manager.Application = Application
                If (manager.ShowDialog <> Windows.Forms.DialogResult.OK) Then Return
                BuildFormatTools()
                ActivateCommandsForPorts()
            Case "AddToFavoriteFormats"
                ' The Tag was set by ActivateCommandsForPorts to the current format of the single
                ' selected port.
                RecentFormatHelper.AddToFavoriteFormats(CType(e.Tool.SharedProps.Tag, PortFormat))
                BuildFormatTools()
                ActivateCommandsForPorts()
            Case "CheckAll", "UncheckAll"
                ResetAllCheckBox(e.Tool.Key.Equals("CheckAll"))
        End Select
    End Sub

    ''' <summary>
    ''' When no list has focus, the list next to the focused search box is used. Focusing it and
    ''' running DoEvents lets the Enter handler set m_SelectedListView before the loop runs. Only
    ''' displayed items change, and unchecking still leaves required ports checked through
    ''' ItemCheck.
    ''' </summary>
    Private Sub ResetAllCheckBox(ByVal value As Boolean)
        If (m_SelectedListView Is Nothing) Then
            Select Case True
                Case Me.m_OutputSearchBox.Focused
                    Me.m_SelectedListView = Me.lvwOutputs
                Case Me.m_InputSearchBox.Focused
                    Me.m_SelectedListView = Me.lvwInputs
                Case Else
                    Return
            End Select
            Me.m_SelectedListView.Focus()
            System.Windows.Forms.Application.DoEvents()
        End If

        For Each item As ListViewItem In m_SelectedListView.Items
            item.Checked = value
        Next item
    End Sub

    ''' <summary>
    ''' With no format and forceNullFormat False, the creator dialog opens seeded with the first
    ''' selected port's current format, and its result goes to every selected port. With
    ''' forceNullFormat True and a Nothing format, the formats are cleared. Each port receives its
    ''' own clone, so ports never share one format instance.
    ''' </summary>
    Private Sub SetFormatOnSelectedPorts(ByVal format As PortFormat, ByVal forceNullFormat As Boolean)
        Dim ports As IPort() = GetSelectedPorts()
        If (ports.Length = 0) Then Return

        Dim success As Boolean = True

        If (forceNullFormat = False) AndAlso (format Is Nothing) Then
            format = CreateNewFormat(m_CurrentPortFormats(ports(0)), success)
        End If

        ' A cancelled creator dialog leaves success False, so the current formats stay as they
        ' were.
        If (success) Then
            For Each port As IPort In ports
                If (format Is Nothing) Then
                    m_CurrentPortFormats(port) = Nothing
                Else
                    m_CurrentPortFormats(port) = format.Clone
                End If
            Next

            If (format IsNot Nothing) Then Me.UpdateRecentFormatsAfterUsage(format)
        End If

        ' Update the selected items even if the format creation has been cancelled
        For Each item As ListViewItem In Me.m_SelectedListView.SelectedItems
            UpdatePortItem(item)
        Next item
    End Sub

    ''' <summary>
    ''' Returns the format from the dialog and sets success True on OK, which can also be Nothing if
    ''' the dialog produced none. On any other result it returns Nothing with success False, so
    ''' callers must check success rather than the return value.
    ''' </summary>
    Private Function CreateNewFormat(ByVal currentFormat As PortFormat, ByRef success As Boolean) As PortFormat
        Dim NewFormatDialog As New UIPlatforms.Formats.FormatCreator
        NewFormatDialog.Application = m_Document.Application
        NewFormatDialog.Format = currentFormat
        NewFormatDialog.ShowDialog()
        NewFormatDialog.Dispose()
        If NewFormatDialog.DialogResult = Windows.Forms.DialogResult.OK Then
            currentFormat = NewFormatDialog.Format

            ' Take this opportunity to also add the format to the recent formats list!
            If currentFormat IsNot Nothing Then Me.UpdateRecentFormatsAfterUsage(currentFormat)

            success = True
        Else
            success = False
            currentFormat = Nothing
        End If
        Return currentFormat
    End Function

    Private Sub UpdateRecentFormatsAfterUsage(formatUsed As PortFormat)
        RecentFormatHelper.AddToRecentFormats(formatUsed)
        BuildFormatTools()
        ActivateCommandsForPorts()
    End Sub

    ''' <summary>
    ''' Shows the port's current (not yet applied) format text in the second column, so it works
    ''' only on output items, which have that column.
    ''' </summary>
    Private Sub UpdatePortItem(ByVal item As ListViewItem)
        If (m_CurrentPortFormats(CType(item.Tag, IPort)) Is Nothing) Then
            item.SubItems(1).Text = String.Empty
        Else
            item.SubItems(1).Text = m_CurrentPortFormats(CType(item.Tag, IPort)).ToString(Block.Project)
        End If
    End Sub

    ''' <summary>
    ''' Writes a clone of the format straight to each selected output port, bypassing the
    ''' current-format dictionary.
    ''' </summary>
    Private Sub AssignFormatToSelection(ByVal format As PortFormat)
        Dim ports As IPort() = GetSelectedPorts()
        For Each port As IPort In ports
            If (TypeOf port Is IOutputPort) Then port.Format = format.Clone
        Next
    End Sub

    ''' <summary>
    ''' Returns the ports tagged on the selected items, or an empty array when no list has focus.
    ''' With zero selected items the array is declared with upper bound -1, which is also empty.
    ''' </summary>
    Private Function GetSelectedPorts() As IPort()
        If (m_SelectedListView Is Nothing) Then
            Return New IPort() {}
        End If
        Dim ports(m_SelectedListView.SelectedItems.Count - 1) As IPort
        For i As Integer = 0 To m_SelectedListView.SelectedItems.Count - 1
            ports(i) = CType(m_SelectedListView.SelectedItems(i).Tag, IPort)
        Next i
        Return ports
    End Function

    Private Sub ClearRecentFormats()
        RecentFormatHelper.ClearRecentFormats()
    End Sub

    ''' <summary>
    ''' Refills the recent and favorite list tools from the helper; called after any command that
    ''' can change either list.
    ''' </summary>
    Private Sub BuildFormatTools()
        ' Add the recently used elements
        Dim mruTool As ListTool = CType(utmMain.Tools("RecentFormatList"), ListTool)
        RecentFormatHelper.FillRecentFormatListTool(mruTool)

        ' Add the favorites
        Dim favoriteTool As ListTool = CType(utmMain.Tools("FavoriteFormatList"), ListTool)
        RecentFormatHelper.FillFavoriteFormatListTool(favoriteTool)
    End Sub

    ''' <summary>
    ''' Recomputes which toolbar commands are enabled from the focused list's selection. Rename and
    ''' the move commands need exactly one selected exported port on a customizable block.
    ''' </summary>
    Private Sub ActivateCommandsForPorts()
        Dim selectedList() As IPort = GetSelectedPorts()
        Dim blockCustomizable As Boolean = m_Block.UserCustomizable
        Dim isSelectedPort As Boolean = selectedList.Length > 0
        Dim isSelectedPortMoreThanOne As Boolean = selectedList.Length > 1
        Dim RenameEnable As Boolean = isSelectedPort AndAlso (Not isSelectedPortMoreThanOne) AndAlso blockCustomizable AndAlso TypeOf selectedList(0) Is ExportedPort
        ' A focused search box keeps Check All and Uncheck All enabled even though no list has
        ' focus, because ResetAllCheckBox can resolve the list from the search box.
        Dim PreviewActivateOn2003 As Boolean = m_InputSearchBox.Focused OrElse m_OutputSearchBox.Focused
        Dim FormatEnable As Boolean = isSelectedPort
        Dim MoveUpEnable As Boolean = isSelectedPort AndAlso blockCustomizable AndAlso (Not isSelectedPortMoreThanOne) AndAlso TypeOf selectedList(0) Is ExportedPort
        Dim MoveDownEnable As Boolean = isSelectedPort AndAlso blockCustomizable AndAlso (Not isSelectedPortMoreThanOne) AndAlso TypeOf selectedList(0) Is ExportedPort

        If (selectedList.Length > 0 AndAlso m_SelectedListView.SelectedItems(0).Index = 0) Then
            ' The first row is selected so prevent the user to move it out of range.
            MoveUpEnable = False
        End If

        ' Exported ports are kept above the standard ones. For example, with three exported
        ' outputs shown before the standard ones the boundary is 3, so the item at index 2 cannot
        ' move down.
        If (selectedList.Length > 0) Then
            If TypeOf selectedList(0) Is ExportedOutputPort AndAlso m_SelectedListView.SelectedItems(0).Index >= m_StandardOutputFirstIndex - 1 Then
                ' The last custom output is selected so prevent the user to move it out of range.
                MoveDownEnable = False
            ElseIf TypeOf selectedList(0) Is ExportedInputPort AndAlso m_SelectedListView.SelectedItems(0).Index >= m_StandardInputFirstIndex - 1 Then
                ' The last custom input is selected so prevent the user to move it out of range.
                MoveDownEnable = False
            End If
        End If

        ' Format is enabled only when every selected port is an output port and none is an
        ' ExportedInputPort.
        For Each port As IPort In selectedList
            If Not TypeOf port Is IOutputPort OrElse TypeOf port Is ExportedInputPort Then
                FormatEnable = False
            End If
        Next

        Dim format As PortFormat = Nothing

        ' Add to Favorites works only for a single selection, and its Tag carries that port's
        ' current format to the click handler.
        If (selectedList.Count() = 1) Then
            format = m_CurrentPortFormats(selectedList(0))
        End If

        utmMain.Tools("CheckAll").SharedProps.Enabled = m_SelectedListView IsNot Nothing OrElse PreviewActivateOn2003
        utmMain.Tools("UncheckAll").SharedProps.Enabled = m_SelectedListView IsNot Nothing OrElse PreviewActivateOn2003
        utmMain.Tools("Rename").SharedProps.Enabled = RenameEnable
        utmMain.Tools("Rename").SharedProps.Enabled = RenameEnable
        utmMain.Tools("Format").SharedProps.Enabled = FormatEnable
        utmMain.Tools("MoveUp").SharedProps.Enabled = MoveUpEnable
        utmMain.Tools("MoveDown").SharedProps.Enabled = MoveDownEnable
        utmMain.Tools("ClearList").SharedProps.Enabled = RecentFormatHelper.HasRecentFormats()
        utmMain.Tools("AddToFavoriteFormats").SharedProps.Enabled = format IsNot Nothing AndAlso (Not RecentFormatHelper.IsPartOfFavoriteFormats(format))
        utmMain.Tools("AddToFavoriteFormats").SharedProps.Tag = format
        utmMain.Tools("ManageFavoriteFormats").SharedProps.Enabled = RecentFormatHelper.HasFavoriteFormats()
    End Sub

    ''' <summary>
    ''' The caller lowercases the text because ReloadItems compares against lowercased item text.
    ''' The clear button is shown only while there is text to clear.
    ''' </summary>
    Private Sub m_InputSearchBox_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_InputSearchBox.ValueChanged
        m_StandardInputFirstIndex = ReloadItems(m_InputSearchBox.Text.ToLower, lvwInputs, m_InputPortItems, m_InputIndexMapping, GetType(ExportedInputPort))
        ActivateCommandsForPorts()
        m_InputSearchBox.ButtonsRight.Item(0).Visible = Not String.IsNullOrEmpty(m_InputSearchBox.Text)
    End Sub

    Private Sub m_OutputSearchBox_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_OutputSearchBox.ValueChanged
        m_StandardOutputFirstIndex = ReloadItems(m_OutputSearchBox.Text.ToLower, lvwOutputs, m_OutputPortItems, m_OutputIndexMapping, GetType(ExportedOutputPort))
        ActivateCommandsForPorts()
        m_OutputSearchBox.ButtonsRight.Item(0).Visible = Not String.IsNullOrEmpty(m_OutputSearchBox.Text)
    End Sub

    ''' <summary>
    ''' Clearing the box raises ValueChanged, which reloads every item before focus returns to the
    ''' list.
    ''' </summary>
    Private Sub m_InputSearchBox_EditorButtonClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles m_InputSearchBox.EditorButtonClick
        m_InputSearchBox.Clear()
        lvwInputs.Focus()
    End Sub

    Private Sub m_OutputSearchBox_EditorButtonClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles m_OutputSearchBox.EditorButtonClick
        m_OutputSearchBox.Clear()
        lvwOutputs.Focus()
    End Sub

    ''' <summary>
    ''' First folds the current on-screen order back into the stored list using the old mapping,
    ''' then refills the view with the items whose lowercased text contains searchText, rebuilding
    ''' the mapping as it goes. It returns the display index of the first item whose tag type is not
    ''' exactly excludedType. Example: stored AlphaOut and Beta (exported) and Alarm (standard) with
    ''' search "al" show AlphaOut at 0 and Alarm at 1, give the mapping {0→0, 2→1}, and return 1.
    ''' </summary>
    Private Function ReloadItems(ByVal searchText As String, ByVal list As ListView, ByVal items As List(Of ListViewItem), ByVal dic As Dictionary(Of Integer, Integer), ByVal excludedType As Type) As Integer
        If (list Is Nothing) OrElse (items.Count = 0) Then Return 0

        ' Suppresses ItemCheck handling while items are re-added; the Finally block clears the
        ' flag even if the reload throws.
        m_ManualChange = True
        Try
            Dim cont As Integer = -1
            Dim standardFirstIndex As Integer = items.Count
            Dim itemSelectedBefore As ListViewItem = If(list.SelectedItems.Count > 0, list.SelectedItems.Item(0), Nothing)
            Dim currentItemIndex As Integer = 0
            Dim orderedItems As List(Of ListViewItem) = GetCustomizedOrderedList(items, list, dic)
            items.Clear()
            items.AddRange(orderedItems)
            list.Items.Clear()
            dic.Clear()

            For Each portItem As ListViewItem In items
                If (portItem.Text.ToLower.Contains(searchText)) Then
                    cont = cont + 1
                    list.Items.Add(portItem)
                    If (standardFirstIndex = items.Count AndAlso (Not portItem.Tag.GetType Is excludedType)) Then standardFirstIndex = cont

                    dic(currentItemIndex) = cont
                End If
                currentItemIndex = currentItemIndex + 1
            Next

            ' The previous selection is kept if it is still shown; otherwise the first shown item
            ' is selected.
            If (list.Items.Count > 0) Then
                If (itemSelectedBefore Is Nothing) OrElse Not list.Items.Contains(itemSelectedBefore) Then itemSelectedBefore = list.Items.Item(0)
                itemSelectedBefore.Selected = True
            End If
            ' When no standard item is shown, the start value items.Count is capped at the
            ' displayed count. For example, two exported items shown out of five stored gives
            ' Min(2, 5) = 2.
            standardFirstIndex = Math.Min(list.Items.Count, standardFirstIndex)
            Return standardFirstIndex
        Finally
            m_ManualChange = False
        End Try
    End Function

    ''' <summary>
    ''' Builds the full order by taking each stored slot from its displayed position when the item
    ''' is shown, or keeping the stored item when it is hidden. Example: stored A, B, C with a
    ''' filter that shows A and C (mapping {0→0, 2→1}); after C is moved up the view reads C, A, and
    ''' the result is C, B, A.
    ''' </summary>
    Private Function GetCustomizedOrderedList(ByVal listStore As List(Of ListViewItem), ByVal listview As ListView, ByVal mapping As Dictionary(Of Integer, Integer)) As List(Of ListViewItem)
        Dim portList As New List(Of ListViewItem)
        For i As Integer = 0 To (listStore.Count - 1) Step 1
            If (mapping.ContainsKey(i)) Then
                portList.Add(listview.Items(mapping(i)))
            Else
                portList.Add(listStore(i))
            End If
        Next
        Return portList
    End Function

End Class
End Namespace
