' Runs the main window's menu and command actions and coordinates the UI around them. Drawing
' commands act on the active DrawingDocumentController. Project explorer commands act on the model
' object stored in the active tree node's Tag. The class also builds the main window title, sets
' MDI tab images by lock state and keeps the recent-project list as a CR/LF-separated string in
' My.Settings, rebuilding the toolbar list from it. It also starts device setup on a thread-pool
' thread when the online device is not ready, and applies saved printer settings to the default
' print document.
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Globalization
Imports Infragistics.Win.UltraWinToolbars

Imports Infragistics.Win
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinTabbedMdi

Imports NLog
Imports NLog.Targets

Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Collections

Imports Braretix.Network.Data
Imports Braretix.Network.Win.Forms

Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.SystemDomain
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Commands

Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Documents.Views
Imports Braretix.Gpl.UI.Forms
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Win.Forms
Imports Braretix.Plugin

Partial Public Class GplApplication
    Implements IDisposable
#Region " InfraGistics objects "
#End Region

#Region " App custom objects "
#End Region

#Region " Public Interface "
#End Region

#Region " Menu actions definitions "

    ''' <summary>
    ''' Opens the help file returned by GetHelpFileNamePath at the given context id.
    ''' </summary>
    Public Sub ShowHelpContents(ByVal contextualHelpId As Integer)

        Braretix.Win.Forms.HelpProvider.ShowHelpUsingAPI(GetHelpFileNamePath(), contextualHelpId)
    End Sub

    Public Sub ShowHelpOnSelectedObject()
        ' AndAlso keeps the second test from touching a Nothing ProjectManager. With no active
        ' document, the overload without an argument opens the general help contents instead.
        If Not ProjectManager Is Nothing AndAlso Not ProjectManager.ActiveDocument Is Nothing Then
            Me.ProjectManager.ActiveDocument.ShowHelpOnSelectedObject()
        Else
            Me.ShowHelpContents()
        End If
    End Sub

    Public Sub ShowAboutBox()
        Dim aboutDialog As New AboutBox
        ' The about box is modal and owned by whichever form is active. A form shown with
        ' ShowDialog is not disposed when it closes, so it is disposed here.
        aboutDialog.ShowDialog(Form.ActiveForm)
        aboutDialog.Dispose()
    End Sub

    Public Sub ResetPropertyGridValue()
        Me.PropertyEditor.ResetSelectedProperty()
    End Sub

    ''' <summary>
    ''' Only Block instances with at least one output port are collected; other selected objects are
    ''' skipped. For example, a selection of three objects with two blocks, one having no output
    ''' ports, yields a list of one block. MonitorAllOutputs is called only when the list is not
    ''' empty.
    ''' </summary>
    Public Sub MonitorSelectedBlocksOutputs()
        If TypeOf m_ProjectManager.ActiveDocument Is DrawingDocumentController Then
            Dim drawing As DrawingDocumentController = DirectCast(m_ProjectManager.ActiveDocument, DrawingDocumentController)
            Dim objects As New List(Of Block)
            For Each obj As Object In drawing.SelectedObjects
                If TypeOf obj Is Block Then
                    If DirectCast(obj, Block).OutputPorts.Count > 0 Then
                        objects.Add(CType(obj, Block))
                    End If
                End If
            Next
            If objects.Count > 0 Then
                DirectCast(m_ProjectManager.ActiveDocument, DrawingDocumentController).MonitorAllOutputs(objects)
            End If
        End If
    End Sub

    Public Sub EncapsulateSelectionInCustomBlock()
        If TypeOf m_ProjectManager.ActiveDocument Is DrawingDocumentController Then
            Dim drawing As DrawingDocumentController = DirectCast(m_ProjectManager.ActiveDocument, DrawingDocumentController)
            ' False selects a plain custom block; EncapsulateSelectionInConditionalBlock passes
            ' True to the same method.
            drawing.EncapsulateSelectionInCustomBlock(False)
        End If
    End Sub

    Public Sub EncapsulateSelectionInConditionalBlock()
        If TypeOf m_ProjectManager.ActiveDocument Is DrawingDocumentController Then
            Dim drawing As DrawingDocumentController = DirectCast(m_ProjectManager.ActiveDocument, DrawingDocumentController)
            drawing.EncapsulateSelectionInCustomBlock(True)
        End If
    End Sub

    Public Sub AutoLinkSelectedBlocks()
        If TypeOf m_ProjectManager.ActiveDocument Is DrawingDocumentController Then
            Dim drawing As DrawingDocumentController = DirectCast(m_ProjectManager.ActiveDocument, DrawingDocumentController)
            ' A locked drawing is left untouched, so auto-linking never edits it.
            If Not drawing.Locked Then
                drawing.AutoLinkSelectedBlocks()
            End If
        End If
    End Sub

    Public Sub ShowDrawingParentLevel()
        Dim drawing As DrawingDocumentController = DirectCast(m_ProjectManager.ActiveDocument, DrawingDocumentController)
        If Not drawing Is Nothing Then
            ' Only a drawing whose document is a CompositeBlock has a parent level. The
            ' composite's own Document is the drawing that contains it, and that drawing's
            ' controller is activated. The composite block is then scrolled into view there.
            If TypeOf drawing.Document Is CompositeBlock Then
                Dim controller As DrawingDocumentController = DirectCast(ProjectManager.GetDocumentControllerFromDocument(DirectCast(drawing.Document, CompositeBlock).Document, True),  _
                            DrawingDocumentController)
                If Not controller Is Nothing Then
                    controller.Activate()
                    controller.EnsureGraphicalObjectVisible(drawing.Document, True)
                End If
            End If
        End If
    End Sub
#End Region

    Public Sub ViewSelectedDocumentInProjectExplorer()
        Dim selectedNode As UltraTreeNode = m_ProjectExplorer.ActiveNode
        ' The node's Tag holds the model object the node represents; nodes without a Tag are
        ' ignored.
        If Not (selectedNode Is Nothing OrElse selectedNode.Tag Is Nothing) Then
            ' CompositeBlock is tested first so its CanExposeInternalView check decides whether it
            ' opens, before the general IDocument branch is reached.
            If TypeOf selectedNode.Tag Is CompositeBlock Then
                If CType(selectedNode.Tag, CompositeBlock).CanExposeInternalView Then
                    m_ProjectManager.ActivateDocument(DirectCast(selectedNode.Tag, IDrawingDocument))
                End If
            ElseIf TypeOf selectedNode.Tag Is IDocument Then
                m_ProjectManager.ActivateDocument(DirectCast(selectedNode.Tag, IDocument))
            End If
        End If
    End Sub

    Public Sub ShowSelectedObjectInProjectExplorer()
        Dim selectedNode As UltraTreeNode = m_ProjectExplorer.ActiveNode
        If Not (selectedNode Is Nothing OrElse selectedNode.Tag Is Nothing) AndAlso _
            TypeOf selectedNode.Tag Is Shape Then
            ' Finds the controller of the drawing that owns the shape, activates it first, and
            ' then scrolls the shape into view in that drawing.
            Dim controller As DrawingDocumentController = DirectCast(m_ProjectManager.GetDocumentControllerFromDocument(DirectCast(selectedNode.Tag, Shape).Document, True),  _
                            DrawingDocumentController)
            m_ProjectManager.ActivateDocument(controller)
            controller.EnsureGraphicalObjectVisible(DirectCast(selectedNode.Tag, IGraphicalObject), True)
        End If

    End Sub

    Public Sub DeleteSelectedObjectInProjectExplorer()
        Dim selectedNode As UltraTreeNode = m_ProjectExplorer.ActiveNode
        If Not (selectedNode Is Nothing OrElse selectedNode.Tag Is Nothing) Then
            If TypeOf selectedNode.Tag Is Shape Then
                ' Remove records its changes into this CompositeCommand, and the whole command is
                ' then handed to the owning drawing's AddCommand as one unit. The drawing is read
                ' from the shape before Remove runs.
                Dim cmd As New CompositeCommand
                Dim drawing As IDrawingDocument = DirectCast(selectedNode.Tag, Shape).Document
                DirectCast(selectedNode.Tag, Shape).Remove(cmd)
                drawing.AddCommand(cmd)
            ElseIf TypeOf selectedNode.Tag Is IDocument Then

                ' Documents are removed from the project only after the user confirms. The default
                ' button is No, so pressing Enter keeps the document.
                If MessageBox.Show((String.Format(My.Resources.UI_Strings.GplApplication_ManageProjectContext_DeleteDocument, selectedNode.Text)), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    m_ProjectManager.Project.Documents.Remove(DirectCast(selectedNode.Tag, IDocument))
                End If
            End If
        End If
    End Sub

    Public Sub RenameSelectedObjectInProjectExplorer()
        Dim selectedNode As UltraTreeNode = m_ProjectExplorer.ActiveNode
        If Not (selectedNode Is Nothing OrElse selectedNode.Tag Is Nothing) Then
            ' Starts in-place editing of the node's label.
            selectedNode.BeginEdit()
        End If
    End Sub

    Public Sub DuplicateSelectedObjectInProjectExplorer()
        Dim selectedNode As UltraTreeNode = m_ProjectExplorer.ActiveNode
        If Not (selectedNode Is Nothing OrElse selectedNode.Tag Is Nothing) AndAlso _
            Not TypeOf selectedNode.Tag Is Shape Then
            ' Shapes are excluded above; only tags that are both IDocument and
            ' ICopyProjectDocument can be duplicated.
            If TypeOf selectedNode.Tag Is IDocument AndAlso TypeOf selectedNode.Tag Is ICopyProjectDocument Then
                m_ProjectManager.DuplicateDocument(CType(selectedNode.Tag, IDocument))
            End If
        End If
    End Sub

    Private Sub ClearText()
        Me.OutputWindow.Clear()
    End Sub

    Public Sub InvokeObjectAction(ByVal obj As Object, ByVal action As ObjectActionInfo)
        ' A NotSupportedException is shown to the user as an error box. Any other exception is
        ' only logged through ErrorManager, with no message box.
        Try
            action.InvokeAction(obj)
        Catch ex As System.NotSupportedException
            MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            ErrorManager.LogError(ex)
        End Try
    End Sub


    Private Sub m_ProjectManager_ActiveDocumentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ProjectManager.ActiveDocumentChanged
        ' The property editor is enabled only when the new active document is not locked. When the
        ' active document becomes Nothing, the editor keeps its previous state.
        If Not m_ProjectManager.ActiveDocument Is Nothing Then
            m_PropertyEditor.EnableControl(Not m_ProjectManager.ActiveDocument.Locked, True)
        End If
    End Sub

    Private Sub OnProjectResolved(ByVal sender As Object, ByVal e As EventArgs)
        Me.Toolbox.RefreshToolbox()
    End Sub

    Private Sub OnProjectResolving(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' The question is asked only when no earlier handler has cancelled and the resolution mode
        ' is ExplictResolution. Answering No sets Cancel to True.
        If Not e.Cancel AndAlso ProjectResolutionContextInjectionMonitor.GetCurrentContextResolutionMode() = ProjectResolutionMode.ExplictResolution Then
            Dim result As DialogResult = MessageBox.Show((String.Format(My.Resources.UI_Strings.Project_Resolution_IsResolving, Environment.NewLine)), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            e.Cancel = Not result = DialogResult.Yes
        End If
    End Sub

    'When the last MDI window is closed, set m_ProjectManager.ActiveDocument to null
    Private Sub CloseAllMdiForms()
        ' MdiChildren is read again on each pass and shrinks as children close, so counting down
        ' keeps the index inside the array.
        For i As Integer = m_MainForm.MdiChildren.Length - 1 To 0 Step -1
            m_MainForm.MdiChildren(i).Close()
        Next
        ' A child form can refuse to close. The active document is cleared only if every child
        ' actually closed.
        If m_MainForm.MdiChildren.Length = 0 AndAlso Not m_ProjectManager Is Nothing AndAlso Not m_ProjectManager.ActiveDocument Is Nothing Then
            m_ProjectManager.ActivateDocument(CType(Nothing, DocumentController))
        End If
    End Sub

    Public Sub RefreshMainFormText()
        If Not m_MainForm Is Nothing Then
            ' Calls from other threads are re-queued on the main form's thread with BeginInvoke,
            ' and the text is built there.
            If m_MainForm.InvokeRequired Then
                m_MainForm.BeginInvoke(New ActionCallback(AddressOf RefreshMainFormText))
            Else
                ' For example, project "Line1" with unsaved changes, device path "P" and a Beta
                ' release gives "Line1* (P) - " followed by company and product names and " BETA".
                ' When debugging is active, "   [Debugging]" is appended as well.
                Dim mainText As String = String.Empty
                If Not m_ProjectManager Is Nothing Then
                    mainText = m_ProjectManager.Project.Properties.Name
                    If m_ProjectManager.Project.HasChanged Then
                        mainText &= "*"
                    End If

                    If Not Me.DevicePlatform Is Nothing Then
                        mainText &= " (" & Me.DevicePlatform.Device.Path & ")"
                    End If
                    mainText &= " - "
                End If
                mainText &= String.Format("{0} {1}", OdmInfo.CompanyName, OdmInfo.ProductName)

                Select Case Startup.GplApplicationRuntimeManager.Instance.ReleaseMode
                    Case ReleaseMode.Alpha
                        mainText &= " ALPHA"
                    Case ReleaseMode.Beta
                        mainText &= " BETA"
                End Select

                If DebugActive Then
                    mainText &= "   [Debugging]"
                End If

                m_MainForm.Text = mainText
            End If
        End If
    End Sub

    Public Sub SetContextMenu(ByVal control As Control, ByVal contextMenu As MainContextMenu)
        ' Maps the enum to the toolbar's context menu keys. Any other value leaves the control's
        ' context menu unchanged.
        Select Case contextMenu
            Case MainContextMenu.Drawing
                m_ToolBars.SetContextMenuUltra(control, "DrawingContext")
            Case MainContextMenu.Project
                m_ToolBars.SetContextMenuUltra(control, "ProjectContext")
        End Select
    End Sub

    Public Sub RemoveContextMenu(ByVal control As Control)
        m_ToolBars.SetContextMenuUltra(control, Nothing)
    End Sub

    Public Sub EditObjectProperties(ByVal ParamArray objects() As Object)
        Me.PropertyEditor.SelectedObjects = objects
    End Sub

    ''' <summary>
    ''' Locked documents get the "Lock" image on the normal tab appearance, plus SelectedLockImage
    ''' for hot-track and selected when the form type defines it. Unlocked documents use the type's
    ''' Image (or Nothing) and SelectedImage. When the selected image property is absent, the
    ''' hot-track and selected images stay as they were.
    ''' </summary>
    Private Sub SetTabProperties(ByVal tab As MdiTab)
        If TypeOf tab.Form Is IDocumentView Then
            Dim controller As DocumentController = DirectCast(tab.Form, IDocumentView).DocumentController
            If controller.Locked Then
                tab.Settings.TabAppearance.Image = GetResourceImage("Lock")
                If CustomizablePropertyManager.Exists(tab.Form.GetType, "SelectedLockImage") Then
                    tab.Settings.HotTrackTabAppearance.Image = CustomizablePropertyManager.GetPropertyValue(tab.Form.GetType, "SelectedLockImage")
                    tab.Settings.SelectedTabAppearance.Image = CustomizablePropertyManager.GetPropertyValue(tab.Form.GetType, "SelectedLockImage")
                End If
            Else
                tab.Settings.TabAppearance.Image = If(CustomizablePropertyManager.Exists(tab.Form.GetType, "Image"), CustomizablePropertyManager.GetPropertyValue(tab.Form.GetType, "Image"), Nothing)

                If CustomizablePropertyManager.Exists(tab.Form.GetType, "SelectedImage") Then
                    tab.Settings.HotTrackTabAppearance.Image = CustomizablePropertyManager.GetPropertyValue(tab.Form.GetType, "SelectedImage")
                    tab.Settings.SelectedTabAppearance.Image = CustomizablePropertyManager.GetPropertyValue(tab.Form.GetType, "SelectedImage")
                End If
            End If
        End If
    End Sub

    Private Sub SetAllTabProperties()
        ' Applies SetTabProperties to every tab of every tab group.
        For Each group As MdiTabGroup In m_MdiManager.TabGroups
            For index As Integer = group.Tabs.Count - 1 To 0 Step -1
                SetTabProperties(group.Tabs(index))
            Next
        Next
    End Sub

    Private Sub VerifyMeasurementSystemSetting()
        ' A negative setting means no measurement system has been chosen yet. It is set once from
        ' the current region's IsMetric, and the stored value is used from then on.
        If My.Settings.MeasurementSystem < 0 Then
            If RegionInfo.CurrentRegion.IsMetric Then
                My.Settings.MeasurementSystem = MeasurementSystem.Metric
            Else
                My.Settings.MeasurementSystem = MeasurementSystem.US
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the selected tab in each tab group counts as visible. For example, two groups showing a
    ''' drawing and a non-document form give at most one entry, and only if the drawing's document
    ''' is of type T.
    ''' </summary>
    Public Function GetVisibleDocuments(Of T As IDocument)() As List(Of T)
        Dim documents As New List(Of T)
        For Each tabGroup As MdiTabGroup In MdiManager.TabGroups
            If Not tabGroup.SelectedTab Is Nothing AndAlso TypeOf tabGroup.SelectedTab.Form Is IDocumentView Then
                Dim controller As DocumentController = CType(tabGroup.SelectedTab.Form, IDocumentView).DocumentController
                If TypeOf controller.Document Is T Then documents.Add(DirectCast(controller.Document, T))
            End If
        Next
        Return documents
    End Function

    Private Sub RefreshProtectTool()
        Dim isCurrentProjectPasswordProtected As Boolean = False
        If Not ProjectManager Is Nothing AndAlso Not ProjectManager.Project Is Nothing Then
            isCurrentProjectPasswordProtected = ProjectManager.Project.PasswordProtected
        End If
        Dim ProtectTool As ButtonTool = DirectCast(ToolBars.Tools("ProtectProject"), ButtonTool)
        ' Images wider than 16 pixels go to the large appearance and others to the small one. The
        ' caption names the action the button will perform next.
        Dim image As Bitmap = If(isCurrentProjectPasswordProtected, GetApplicationImage("LockedLarge"), GetApplicationImage("UnlockedLarge"))
        If image.Width > 16 Then
            ProtectTool.SharedProps.AppearancesLarge.Appearance.Image = image
        Else
            ProtectTool.SharedProps.AppearancesSmall.Appearance.Image = image
        End If

        Dim newProtectCaption As String = If(isCurrentProjectPasswordProtected, "Unprotect Project", "Protect Project")
        ProtectTool.SharedProps.Caption = newProtectCaption
    End Sub

    Private Sub OnDevicePlatformChanged(ByVal e As EventArgs)
        ' A platform change also raises DeviceConnectionStateChanged with empty arguments, so
        ' connection listeners refresh along with platform listeners.
        RaiseEvent DevicePlatformChanged(Me, e)
        OnDeviceConnectionStateChanged(EventArgs.Empty)
    End Sub
    Private Sub OnDevicePlatformDeviceStateChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' A device state change forwards its arguments as a connection change and then
        ' recalculates which commands are enabled.
        OnDeviceConnectionStateChanged(e)
        ActivateOrDeactivateCommands()
    End Sub
    Private Sub OnDeviceConnectionStateChanged(ByVal e As EventArgs)
        RaiseEvent DeviceConnectionStateChanged(Me, e)
    End Sub

#Region " MRU Project handling "
    Private Sub LoadMruProjects()
        ' Splitting on CR and LF separately with RemoveEmptyEntries stops each CRLF pair from
        ' producing a blank entry.
        Dim MruItems As String() = My.Settings.RecentProjectList.Split(New String() {vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim MruTool As ListTool = DirectCast(m_ToolBars.Tools("RecentProjectList"), ListTool)

        ' The toolbar tools behind the old list items are removed from the Tools collection before
        ' the list is cleared, so the "Project#n" keys can be added again below.
        For Each litem As ListToolItem In MruTool.ListToolItems
            m_ToolBars.Tools.Remove(m_ToolBars.Tools(litem.Key))
        Next
        MruTool.ListToolItems.Clear()

        Dim projectCount As Integer = 0
        For Each itemFile As String In MruItems
            itemFile = itemFile.Trim
            If Not System.IO.File.Exists(itemFile) Then
                ' Files that no longer exist are dropped from the setting without a rebuild, since
                ' a rebuild here would re-enter this method.
                RemoveProjectFromMru(itemFile, False)
            Else
                Try
                    ' Keys are numbered from 0 in the order the tools are added. An entry that
                    ' throws is skipped, and the remaining entries still load.
                    Dim newFileTool As New ButtonTool("Project#" & projectCount)
                    newFileTool.SharedProps.Caption = itemFile
                    newFileTool.SharedProps.ShowInCustomizer = False
                    newFileTool.SharedProps.Category = "File"
                    m_ToolBars.Tools.Add(newFileTool)
                    projectCount += 1

                    MruTool.ListToolItems.Add(newFileTool.Key, newFileTool.SharedProps.Caption)

                Catch ex As Exception

                End Try
            End If
        Next
    End Sub

    Public Function TrimMRUListToMaximum() As Integer
        Dim MruItems As String() = My.Settings.RecentProjectList.Split(New String() {vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        ' Keeps only the first MaximumRecentProjets entries, which are the most recent. For
        ' example, with a maximum of 5 and 7 stored paths, the first 5 are joined with CRLF and
        ' the menu is rebuilt.
        If MruItems.Length > My.Settings.MaximumRecentProjets Then
            Dim MruString As String = String.Join(vbCrLf, MruItems, 0, My.Settings.MaximumRecentProjets)
            My.Settings.RecentProjectList = MruString
            LoadMruProjects()
        End If
    End Function

    Private Sub AddProjectToMru(ByVal projectPath As String, ByVal rebuildAfter As Boolean)
        'If already in MRU, remove it then add it back to the top
        RemoveProjectFromMru(projectPath, False)
        ' Prepending puts the newest project at the top. Removing it first stops the same path
        ' from appearing twice.
        My.Settings.RecentProjectList = projectPath & vbCrLf & My.Settings.RecentProjectList
        TrimMRUListToMaximum()

        ' TrimMRUListToMaximum rebuilds the menu on its own only when it trims; this flag forces a
        ' rebuild in every case.
        If rebuildAfter Then
            LoadMruProjects()
        End If
    End Sub

    Private Sub RemoveProjectFromMru(ByVal projectPath As String, ByVal rebuildAfter As Boolean)
        Dim MruItems As String() = My.Settings.RecentProjectList.Split(New String() {vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim itemList As New ArrayList
        For Each itemFile As String In MruItems
            itemList.Add(itemFile)
        Next
        ' Matching is by exact string equality, and only the first occurrence is removed.
        If itemList.Contains(projectPath) Then
            itemList.Remove(projectPath)
        End If
        ' When the list becomes empty, ReDim to -1 produces an empty array, and the setting is
        ' stored as an empty string.
        ReDim MruItems(itemList.Count - 1)
        For i As Integer = 0 To itemList.Count - 1
            MruItems(i) = CStr(itemList(i))
        Next
        My.Settings.RecentProjectList = String.Join(vbCrLf, MruItems)

        If rebuildAfter Then
            LoadMruProjects()
        End If
    End Sub

    Private Sub ClearMruList()
        ' Clearing the setting and reloading leaves the recent-project menu empty.
        My.Settings.RecentProjectList = String.Empty
        LoadMruProjects()
    End Sub
#End Region

    Private Sub VerifyIfDeviceShouldBeSetup()
        If Not DevicePlatform Is Nothing Then
            If (DevicePlatform.DeviceIsOnline) Then
                Try
                    ' m_DeviceReadLocked stays True only while the device is queried, and it is
                    ' reset on both the normal path and the exception path.
                    m_DeviceReadLocked = True
                    Dim deviceReady As Boolean = DevicePlatform.IsDeviceReadyForGpl()
                    m_DeviceReadLocked = False
                    If Not deviceReady Then
                        ' A device that is online but not ready triggers setup; offline devices
                        ' and a Nothing platform are skipped.
                        StartDeviceSetup()
                    End If
                Catch ex As Exception
                    ErrorManager.LogError(ex)
                    m_DeviceReadLocked = False
                End Try
            End If
        End If
    End Sub

    Private Sub StartDeviceSetup()
        ' Queuing on the thread pool lets the caller return at once, while OnStartDeviceSetup
        ' shows the setup dialog.
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf OnStartDeviceSetup, Nothing)
    End Sub

    Private Sub OnStartDeviceSetup(ByVal state As Object)
        ' The flag is held True for as long as the setup dialog is open.
        m_DeviceReadLocked = True
        Using setup As New Utils.SetupDeviceForGpl
            setup.StartPosition = FormStartPosition.Manual
            ' Places the dialog's top-left corner at the main form's centre. For example, Left 100
            ' and Width 800 give 500.
            setup.Left = CInt(m_MainForm.Left + (m_MainForm.Width / 2))
            setup.Top = CInt(m_MainForm.Top + (m_MainForm.Height / 2))
            setup.Application = Me
            setup.TopMost = True
            setup.ShowDialog()
            m_DeviceReadLocked = False
        End Using
    End Sub

    Protected Sub OnUndoStarted(ByVal e As EventArgs)
        RaiseEvent UndoStarted(Me, e)
    End Sub

    Protected Sub OnUndoFinished(ByVal e As EventArgs)
        RaiseEvent UndoFinished(Me, e)
    End Sub

    ''' <summary>
    ''' Public entry points that raise UndoStarted and UndoFinished with empty arguments through the
    ''' protected On methods.
    ''' </summary>
    Public Sub NotifyUndoStarted()
        OnUndoStarted(EventArgs.Empty)
    End Sub

    Public Sub NotifyUndoFinished()
        OnUndoFinished(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Each saved printer setting is applied to m_DefaultPrintDocument's default page settings.
    ''' Orientation is always applied, while the other settings are applied only when present.
    ''' </summary>
    Private Sub InitPrinterSettings()
        'Initialize default printer name
        InitPrinterName()

        'Initialize default paper size
        InitPaperSize()

        'Initialize default paper source
        InitPaperSource()

        'Initialize default printer margins
        InitPrinterMargins()

        'Initialize default printer orientation
        m_DefaultPrintDocument.DefaultPageSettings.Landscape = My.Settings.PrinterLandscape
    End Sub

    Private Sub InitPrinterName()
        ' The saved name is skipped when it is empty or already current. It is applied only if it
        ' is among the installed printers, so a printer that no longer exists leaves the current
        ' default in place.
        If Not (String.IsNullOrEmpty(My.Settings.PrinterName) Or (My.Settings.PrinterName = m_DefaultPrintDocument.DefaultPageSettings.PrinterSettings.PrinterName)) Then
            If PrinterNameExists(My.Settings.PrinterName) Then
                m_DefaultPrintDocument.DefaultPageSettings.PrinterSettings.PrinterName = My.Settings.PrinterName
            End If
        End If
    End Sub

    Private Function PrinterNameExists(ByVal printerName As String) As Boolean
        ' Linear scan of the installed printer names, returning on the first equal name.
        For i As Integer = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            If printerName = System.Drawing.Printing.PrinterSettings.InstalledPrinters(i) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub InitPaperSize()
        If Not My.Settings.PrinterPaperSize Is Nothing Then
            m_DefaultPrintDocument.DefaultPageSettings.PaperSize = My.Settings.PrinterPaperSize
        End If
    End Sub

    Private Sub InitPaperSource()
        If Not My.Settings.PrinterPaperSource Is Nothing Then
            m_DefaultPrintDocument.DefaultPageSettings.PaperSource = My.Settings.PrinterPaperSource
        End If
    End Sub

    Private Sub InitPrinterMargins()
        If Not String.IsNullOrEmpty(My.Settings.PrinterMargins) Then
            ' The setting holds four integers separated by "|", in Margins constructor order:
            ' left, right, top, bottom. For example, "100|100|50|50" gives 100 on each side and 50
            ' at top and bottom.
            Dim marginsArray() As String = My.Settings.PrinterMargins.Split("|"c)
            Dim margins As System.Drawing.Printing.Margins = New System.Drawing.Printing.Margins(Integer.Parse(marginsArray(0)), Integer.Parse(marginsArray(1)), Integer.Parse(marginsArray(2)), Integer.Parse(marginsArray(3)))
            m_DefaultPrintDocument.DefaultPageSettings.Margins = margins
        End If
    End Sub

    ''' <summary>
    ''' Both helpers fetch a named bitmap through ResourceObjectStore, each with its own store name
    ''' and resource manager, and cast the result to Bitmap.
    ''' </summary>
    Public Shared Function GetApplicationImage(ByVal name As String) As Bitmap
        Return DirectCast(ResourceObjectStore.GetResourceObject(name, "ApplicationImages", My.Resources.Graphics.ApplicationImages.ResourceManager), Bitmap)
    End Function
    Public Shared Function GetResourceImage(ByVal name As String) As Bitmap
        Return DirectCast(ResourceObjectStore.GetResourceObject(name, "GplResourceImages", Global.Braretix.Gpl.UI.My.Resources.Resources.ResourceManager), Bitmap)
    End Function

End Class
