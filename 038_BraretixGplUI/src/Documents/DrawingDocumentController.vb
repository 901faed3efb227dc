' Acts as the controller between a drawing document (a sheet of blocks, links, tags and exported
' ports) and its drawing form, the application's property editor, its command states and the undo
' history. It keeps the selection and zoom, and it creates or closes the view when the document is
' activated or the form closes. It also forwards debug-session and page-size changes to that view.
' User actions such as delete, duplicate, link, export a port, monitor outputs and save a snippet
' are grouped into composite commands and recorded for undo. These actions run inside a nested
' batch-update counter, and command enabling is refreshed only when the outermost batch ends.
' Document events that may arrive off the UI thread are marshalled onto the main form before they
' touch the view or the counter.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.Controls
Imports Braretix.Gpl.UI.Documents.Views
Imports Braretix.Gpl.UI.Forms
Imports Braretix.Gpl.UI.Panes.CodeLibrary
Imports Braretix.Shared.Platforms
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Win.Forms
Imports System.ComponentModel
Imports Braretix.Gpl.Model.CodeLibrary
Imports System.IO
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.UI.Documents

Namespace Documents

''' <summary>
''' Turns selection, editing, undo and debug actions on one drawing document into model changes and
''' undo commands, and keeps the drawing form in step with the document.
''' </summary>
Public Class DrawingDocumentController
    Inherits DocumentController
    Implements ISelectableObjects
    Implements Model.ICopyProjectDocument


#Region " Fields "

    Private m_SelectedMasterShape As IGraphicalObject
    Private m_SelectedObjects As Object() = New Object() {}
    Private m_SelectedLinks() As Link = New Link() {}

    ''' <summary>
    ''' Zoom in percent; the setter clamps it to the range 10 to 1000.
    ''' </summary>
    Private m_Zoom As Double = 100
    Private m_View As IDrawingDocumentView
    ''' <summary>
    ''' Set only while the PageSize setter writes to the document, so the PropertyChanged echo of
    ''' that write is ignored and the view is not updated twice.
    ''' </summary>
    Private m_ManualChange As Boolean
    Private m_RemindeAddShapeError As Boolean = True
    ''' <summary>
    ''' Depth of nested BeginBatchUpdate calls; only the transitions from 0 to 1 and back to 0 have
    ''' side effects.
    ''' </summary>
    Private m_BatchUpdatesCount As Integer
    ''' <summary>
    ''' Set by Dispose so that later batch begin or finish calls, including marshalled ones still
    ''' queued, do nothing.
    ''' </summary>
    Private m_Disposed As Boolean

#End Region

#Region "Properites"


    <Browsable(False)>
    Public Property SelectedMasterShape As IGraphicalObject
        Get
            Return m_SelectedMasterShape
        End Get
        Set
            m_SelectedMasterShape = Value
        End Set
    End Property

    ''' <summary>
    ''' Selection shared with the property editor and with the command-enabling logic; it may hold
    ''' shapes, ports or other objects, and SelectedShapes filters it.
    ''' </summary>
    Public Property SelectedObjects As Object() Implements ISelectableObjects.SelectedObjects
        Get
            Return m_SelectedObjects
        End Get
        Set
            ' Nothing is normalised to an empty array, so readers such as SelectedShapes never
            ' have to check for Nothing.
            If Value Is Nothing Then
                m_SelectedObjects = New Object() {}
            Else
                m_SelectedObjects = Value
            End If

            Application.PropertyEditor.SelectedObjects = m_SelectedObjects

            ' During a batch, refreshing the command states is left to FinishBatchUpdate, which
            ' refreshes them once when the outermost batch ends.
            If Not IsInBatchUpdate Then Application.ActivateOrDeactivateCommands()
            OnSelectedObjectsChanged(EventArgs.Empty)
        End Set
    End Property

    <Browsable(False)>
    Public Property SelectedLinks As Link()
        Get
            Return m_SelectedLinks
        End Get
        Set
            If Value Is Nothing Then
                m_SelectedLinks = New Link() {}
            Else
                m_SelectedLinks = Value
            End If

            ' Links are kept apart from SelectedObjects and do not reach the property editor; only
            ' the command states depend on them.
            If Not IsInBatchUpdate Then Application.ActivateOrDeactivateCommands()
        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property SelectedShapes As IGraphicalObject()
        Get
            ' Returns a new array on each call, holding only the selected objects that are
            ' graphical objects and keeping their selection order.
            Dim l As List(Of IGraphicalObject) = New List(Of IGraphicalObject)

            For Each selected As Object In SelectedObjects
                If TypeOf selected Is IGraphicalObject Then
                    l.Add(CType(selected, IGraphicalObject))
                End If
            Next

            Return l.ToArray()
        End Get
    End Property

    <Browsable(False)>
    Public Shadows ReadOnly Property Document As IDrawingDocument
        Get
            Return CType(MyBase.Document, IDrawingDocument)
        End Get
    End Property

    <Utils.DCCategory("General_CategoryAttribute_Layout"), Utils.DCDescription("The zoom level of the programming sheet."), DefaultValue(100.0R)>
    Public Property Zoom As Double
        Get
            Return m_Zoom
        End Get

        Set
            ' Out-of-range values are clamped rather than rejected: 5 becomes 10 and 1500 becomes
            ' 1000, and ZoomChanged fires only if the clamped value differs from the current one.
            If Value < 10 Then Value = 10
            If Value > 1000 Then Value = 1000

            If m_Zoom <> Value Then
                m_Zoom = Value
                OnZoomChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Backed by the document itself, so the value stays with the document rather than with this
    ''' controller.
    ''' </summary>
    <Utils.DCCategory("General_CategoryAttribute_Layout"), Utils.DCDescription("The size of the programming sheet."), Editor(GetType(PageSizeEditor), GetType(System.Drawing.Design.UITypeEditor)), TypeConverter(GetType(PageSizeTypeConverter))>
    Public Property PageSize As Size
        Get
            Return Document.PageSize
        End Get

        Set
            ' The flag makes OnDocumentPropertyChanged skip the notification raised by this
            ' assignment; the view is then updated directly below.
            m_ManualChange = True
            Me.Document.PageSize = Value
            m_ManualChange = False

            If m_View IsNot Nothing Then
                m_View.PageSize = Value
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property View As IDocumentView
        Get
            Return m_View
        End Get
    End Property

    <Browsable(False)>
    Public Overrides Property Locked() As Boolean
        Get
            ' Precedence: an active debug session always locks, a debug build of the platform
            ' otherwise never locks, and otherwise only a composite block that is not
            ' user-customizable is locked.
            If Application.DebugActive Then
                Return True
            ElseIf Platforms.Platform.IsDebugVersion Then
                Return False
            ElseIf TypeOf Document Is CompositeBlock AndAlso Not (CType(Document, CompositeBlock).UserCustomizable) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ' The setter forwards the value to the view only and stores nothing, so the getter
            ' keeps returning the computed value.
            If Not (m_View Is Nothing) Then m_View.Locked = value
        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property IsCompositeBlock As Boolean
        Get
            Return TypeOf Document Is CompositeBlock
        End Get
    End Property

    <Browsable(False)>
    Public Overrides ReadOnly Property IsInBatchUpdate As Boolean
        Get
            ' True while at least one BeginBatchUpdate has not yet been matched by
            ' FinishBatchUpdate.
            Return m_BatchUpdatesCount > 0
        End Get
    End Property

#End Region

#Region " Public Events "

    Public Event SelectedObjectsChanged As ISelectableObjects.SelectedObjectsChangedEventHandler Implements ISelectableObjects.SelectedObjectsChanged

    Public Delegate Sub BatchUpdateStartedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Event BatchUpdateStarted As BatchUpdateStartedEventHandler

    Public Delegate Sub BatchUpdateFinishedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Event BatchUpdateFinished As BatchUpdateFinishedEventHandler

    Public Delegate Sub OutputValueReceivedEventHandler(ByVal sender As Object, ByVal e As OutputValueReceivedEventArgs)
    Public Event OutputValueReceived As OutputValueReceivedEventHandler

    Public Delegate Sub ZoomChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ZoomChanged As ZoomChangedEventHandler

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Subscribes to document, clipboard and application events; Dispose removes exactly this set
    ''' of handlers.
    ''' </summary>
    Public Sub New(ByVal application As GplApplication, ByVal document As IDrawingDocument)
        MyBase.New(application, document)

        AddHandler document.ShapeRemoved, AddressOf OnShapeRemoved
        AddHandler document.CommandsChanged, AddressOf OnDocumentCommandsChanged
        ' Clipboard changes reuse the commands-changed handler so that Paste is enabled or
        ' disabled as clipboard content comes and goes.
        AddHandler ClipboardMonitor.ClipboardDataAvailabilityChanged, AddressOf OnDocumentCommandsChanged
        AddHandler document.BatchUpdateStarted, AddressOf OnDocumentBatchUpdateStarted
        AddHandler document.BatchUpdateFinished, AddressOf OnDocumentBatchUpdateFinished
        ' Page-size and debug-enable updates reach the view only when the document raises the
        ' model's property-changed notifications.
        If TypeOf document Is Model.INotifyPropertyChanged Then
            AddHandler (CType(document, Model.INotifyPropertyChanged)).PropertyChanged, _
              AddressOf OnDocumentPropertyChanged
        End If

        AddHandler application.DebugSessionStarted, AddressOf OnDebugSessionStarted
        AddHandler application.DebugSessionFinished, AddressOf OnDebugSessionFinished
    End Sub

#End Region

#Region " Public And Override Methods "

    Public Overrides Sub Dispose()
        MyBase.Dispose()

        ' Set before the handlers are removed so that queued batch calls that run later are
        ' ignored.
        m_Disposed = True

        RemoveHandler Document.ShapeRemoved, AddressOf OnShapeRemoved
        If TypeOf Document Is Model.INotifyPropertyChanged Then
            RemoveHandler (CType(Document, Model.INotifyPropertyChanged)).PropertyChanged, _
              AddressOf OnDocumentPropertyChanged
        End If
        RemoveHandler Document.CommandsChanged, AddressOf OnDocumentCommandsChanged
        RemoveHandler ClipboardMonitor.ClipboardDataAvailabilityChanged, AddressOf OnDocumentCommandsChanged
        RemoveHandler Document.BatchUpdateStarted, AddressOf OnDocumentBatchUpdateStarted
        RemoveHandler Document.BatchUpdateFinished, AddressOf OnDocumentBatchUpdateFinished
        RemoveHandler Application.DebugSessionFinished, AddressOf OnDebugSessionFinished
        RemoveHandler Application.DebugSessionStarted, AddressOf OnDebugSessionStarted
    End Sub


    ''' <summary>
    ''' Nested calls only increase the count; the project manager batch and the BatchUpdateStarted
    ''' event are triggered once, by the outermost call.
    ''' </summary>
    Public Overrides Sub BeginBatchUpdate()
        If m_Disposed Then
            Return
        End If

        m_BatchUpdatesCount += 1

        If m_BatchUpdatesCount = 1 Then
            Application.ProjectManager.BeginBatchUpdate()
            OnBatchUpdateStarted(EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Each call must pair with a BeginBatchUpdate, normally in a Finally block, or IsInBatchUpdate
    ''' stays true and command refreshes stay suppressed.
    ''' </summary>
    Public Overrides Sub FinishBatchUpdate()
        If m_Disposed Then
            Return
        End If

        m_BatchUpdatesCount -= 1

        ' The count is clamped at zero, so an extra Finish call does not leave it negative and
        ' instead repeats the end-of-batch steps.
        If m_BatchUpdatesCount <= 0 Then
            m_BatchUpdatesCount = 0
            ' The controller's event is raised before the project manager batch ends, and command
            ' states are refreshed last, once the whole batch is complete.
            OnBatchUpdateFinished(EventArgs.Empty)
            Application.ProjectManager.FinishBatchUpdate()
            Application.ActivateOrDeactivateCommands()
        End If
    End Sub

#End Region

#Region " Protected Event Raisers "

    Protected Sub OnSelectedObjectsChanged(ByVal e As EventArgs)
        RaiseEvent SelectedObjectsChanged(Me, e)
    End Sub

    Private Sub OnBatchUpdateStarted(ByVal e As EventArgs)
        RaiseEvent BatchUpdateStarted(Me, e)
    End Sub

    Private Sub OnBatchUpdateFinished(ByVal e As EventArgs)
        RaiseEvent BatchUpdateFinished(Me, e)
    End Sub

    Private Sub OnOutputValueReceived(ByVal e As OutputValueReceivedEventArgs)
        Dim [out] As Model.Shapes.Blocks.IOutputPort = e.Output
        ' Values for ports that have no link are dropped, so listeners only see outputs that feed
        ' something.
        If [out].IsConnected() Then
            RaiseEvent OutputValueReceived(Me, e)
        End If
    End Sub

    Private Sub OnZoomChanged(ByVal e As EventArgs)
        RaiseEvent ZoomChanged(Me, e)
    End Sub

#End Region

#Region " Lifecycle "

    ''' <summary>
    ''' Runs as one batch and records a single composite undo command covering every link and shape
    ''' removed.
    ''' </summary>
    Public Sub DeleteSelectedObjects() Implements ISelectableObjects.DeleteSelectedObjects
        BeginBatchUpdate()

        Dim ccommand As New CompositeCommand
        Try
            ' Links are taken from the view's selection, not from SelectedLinks, and they are
            ' deleted before the shapes.
            Dim links As List(Of Link) = m_View.GetSelectedLinks()

            For Each link As Link In links
                link.Delete()
                ccommand.Commands.Add(New DeleteLink(link))
            Next

            For Each shape In SelectedObjects
                If TypeOf shape Is IRemovable Then
                    ' The removable object adds its own undo commands, including those for the
                    ' links it takes with it, to the composite command.
                    CType(shape, IRemovable).Remove(ccommand)
                    'add the removed shape in the composite command
                ElseIf TypeOf shape Is Model.Shapes.Blocks.ExportedPort Then
                    ' The undo command is created while the port still belongs to the composite
                    ' block, and the port is removed afterwards.
                    ccommand.Commands.Add(New RemoveExportedPort(CType(Document, CompositeBlock), shape))
                    CType(shape, Model.Shapes.Blocks.ExportedPort).Remove()
                End If
            Next

            ' If any removal throws, this is skipped and nothing is recorded, but the Finally
            ' block still closes the batch.
            AddUndoCommand(ccommand)
        Finally
            FinishBatchUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Failures are logged and not rethrown; the caller learns the outcome only from whether the
    ''' shape ended up in the collection.
    ''' </summary>
    Public Function AddShape(ByVal shape As Shape) As Boolean
        Try
            Document.Shapes.Add(shape)
        Catch ex As Exception
            ErrorManager.LogError(ex)
        End Try

        Return Document.Shapes.Contains(shape)
    End Function

    Public Function GetShapeWithOptions(ByVal shape As Shape) As List(Of Shape)
        Return Application.UIPlatform.AcquireShapesWithOptions(shape)
    End Function

    Public Sub SelectAll() Implements ISelectableObjects.SelectAll
        m_View.SelectAll()
    End Sub

    ''' <summary>
    ''' The view must exist before the base activation runs, and the property editor is re-pointed
    ''' at this document's selection because another document may have been active.
    ''' </summary>
    Public Overrides Sub Activate()
        CreateView()
        MyBase.Activate()
        Application.PropertyEditor.SelectedObjects = m_SelectedObjects
        ' The initial gridline and thumbnail visibility come from the checked state of the
        ' matching toolbar buttons.
        SetGridlinesVisible(CType(Application.ToolBars.Tools("Gridlines"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked)
        SetThumbnailVisible(CType(Application.ToolBars.Tools("Thumbnail"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked)

        m_View.Show()
    End Sub

    ''' <summary>
    ''' Following the property-grid convention, this pairs with ResetPageSize: the size counts as
    ''' changed, and can be reset, whenever it differs from the general settings default.
    ''' </summary>
    Protected Function ShouldSerializePageSize() As Boolean
        Return Not (PageSize = GeneralSettings.DrawingSheetPageSize)
    End Function

    Protected Sub ResetPageSize()
        PageSize = GeneralSettings.DrawingSheetPageSize
    End Sub

#End Region

#Region " Views "

    ''' <summary>
    ''' Creates the form only once; after it closes, OnDrawingFormClosed clears m_View so the next
    ''' Activate builds a new one.
    ''' </summary>
    Private Sub CreateView()
        If m_View Is Nothing Then
            m_View = New DrawingForm
            AddHandler CType(m_View, Form).Closed, AddressOf OnDrawingFormClosed

            m_View.DocumentController = Me
            m_View.SetMdiParent(Application.MainForm)

            ' Locking a client will be done punctually
            Dim docIsLocked As Boolean = (Application.DevicePlatform IsNot Nothing AndAlso Application.DevicePlatform.Debugger.Active)

            ' In debug builds of the platform, composite blocks that are not user-customizable
            ' stay editable, which matches the Locked getter.
            If Not Platforms.Platform.IsDebugVersion Then
                docIsLocked = docIsLocked Or (TypeOf Document Is CompositeBlock AndAlso Not CType(Document, CompositeBlock).UserCustomizable)
            End If
            m_View.Locked = docIsLocked
            ' During debugging, a composite block that is not enabled in debug shows the
            ' disabled-code indicator.
            If Application.DebugActive AndAlso TypeOf Document Is CompositeBlock Then
                m_View.DisabledCodeIndicatorVisible = Not CType(Document, CompositeBlock).IsEnabledInDebug
            End If
        End If
    End Sub

    Public Overrides Sub CloseView()
        ' Assumes the view exists; closing it triggers OnDrawingFormClosed, which clears the
        ' reference.
        m_View.Close()
    End Sub

    Private Sub OnDrawingFormClosed(ByVal sender As Object, ByVal e As EventArgs)
        ' The handler is detached before the reference is dropped so the closed form does not keep
        ' calling back into this controller.
        RemoveHandler CType(m_View, Form).Closed, AddressOf OnDrawingFormClosed
        m_View = Nothing
    End Sub

    Public Sub SetThumbnailVisible(ByVal visible As Boolean)
        If m_View IsNot Nothing Then m_View.SetThumbnailVisible(visible)
    End Sub

    Public Sub SetGridlinesVisible(ByVal visible As Boolean)
        If m_View IsNot Nothing Then m_View.SetGrilinesVisible(visible)
    End Sub

#End Region

#Region " ICommandableDocument Members "

    ''' <summary>
    ''' The undo-started notification comes first and the finished notification comes last, and the
    ''' Finally block ends the batch even if the document's undo throws.
    ''' </summary>
    Public Overrides Sub UndoLastCommand()
        Application.NotifyUndoStarted()
        BeginBatchUpdate()
        Try
            Document.UndoLastCommand()
        Finally
            FinishBatchUpdate()
            Application.NotifyUndoFinished()
        End Try
    End Sub

    ''' <summary>
    ''' Same bracketing as UndoLastCommand; the application gets the same undo notifications for
    ''' redo.
    ''' </summary>
    Public Overrides Sub RedoNextCommand()
        Application.NotifyUndoStarted()
        BeginBatchUpdate()
        Try
            Document.RedoNextCommand()
        Finally
            FinishBatchUpdate()
            Application.NotifyUndoFinished()
        End Try
    End Sub

#End Region

#Region " ICommandRecorder Members "

    Public Overrides Sub AddUndoCommand(ByVal command As Command)
        Document.AddCommand(command)
    End Sub

    ''' <summary>
    ''' Asks for a copy count, then pastes that many copies of the selection, stacked below it, as
    ''' one undoable step.
    ''' </summary>
    Public Sub DuplicateSelectedObjects()
        ' Placeholder value that the input dialog overwrites when it returns True.
        Dim count As Integer = Integer.MinValue

        If Not (InputDialog.GetData("Duplicate", "Number of copies", 1, 30, count, 1)) Then
            Return
        End If

        Dim ccommand As CompositeCommand = New CompositeCommand
        Dim goc As GraphicalObjectCollection = New GraphicalObjectCollection
        Dim orgRect As Rectangle
        ' The bounds of the original selection are the anchor for every copy.
        goc.AddRange(SelectedShapes)

        orgRect = goc.GetBounds()
        ' With more than one shape, 24 extra pixels separate the stacked copies. Example: bounds
        ' Y=100 and height 50 with two shapes gives a step of 74, so copies land at Y=174, 248 and
        ' 322.
        If goc.Count > 1 Then
            orgRect.Height += 24
        End If

        BeginBatchUpdate()
        ' Pending window messages are processed before the wait cursor is set.
        System.Windows.Forms.Application.DoEvents()
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim addedShapes As New GraphicalObjectCollection

            Dim mode As AutoIncrementMode = Application.AutoIncrementMode

            ' The snippet is rebuilt from the original selection on each pass, so every copy is
            ' taken from the originals and not from the previous copy.
            For i As Integer = 0 To count - 1
                Dim sp As CodeSnippetPlaceHolder = Model.CodeLibrary.CodeSnippetPlaceHolder.BuildFromObjects(goc, Application.DevicePlatform)

                ' Each paste adds its undo steps to the shared composite command, and the
                ' auto-increment flags are derived from the application's current mode.
                sp.AddCodeSnippetInDrawingDocument("Copy", Me.Document, New Point(orgRect.X, orgRect.Y + orgRect.Height * (i + 1)), _
                                                     AutoIncrementModeHelper.AllowsAutoIncrement(mode), _
                                                    True, True, ccommand, AutoIncrementModeHelper.AllowsAutoIncrementToPreconfiguredResources(mode), _
                                                    AutoIncrementModeHelper.PrefersPreconfiguredResources(mode))

                addedShapes.AddRange(sp.Snippet)
            Next

            ' Nothing goes into the undo history when no paste produced a command.
            If (ccommand.Commands.Count > 0) Then
                AddUndoCommand(ccommand)
            End If

            ' The copies replace the selection; inside the batch, the command refresh is left to
            ' FinishBatchUpdate.
            SelectedObjects = addedShapes.ToArray

        Finally

            Cursor.Current = Cursors.Default
            FinishBatchUpdate()

        End Try
    End Sub

#End Region

#Region " ICopyable Members "

    Public Overrides Sub Copy()
        Application.CopyManager.CopySelectedShapes(Me)
    End Sub

    Public Overrides Sub Cut()
        Application.CopyManager.CutSelectedShapes(Me)
    End Sub

    Public Overrides Sub Paste()
        Application.CopyManager.PasteShapes(Me)
    End Sub

#End Region

#Region " ICommandableDocument Members "

    Public Overrides Function CanCut() As Boolean
        ' Cut and Paste also need the sheet to be unlocked, while Copy only needs at least one
        ' selected shape.
        Return Not Locked AndAlso SelectedShapes.Length > 0
    End Function

    Public Overrides Function CanCopy() As Boolean
        Return SelectedShapes.Length > 0
    End Function

    Public Overrides Function CanPaste() As Boolean
        Return Not Locked AndAlso Application.CopyManager.IsSomethingCopied
    End Function

    Public Overrides Function CanDelete() As Boolean
        ' Delete is allowed when shapes or links are selected, which is why SelectedLinks is kept
        ' apart from SelectedObjects.
        Return Not Locked AndAlso (SelectedShapes.Length > 0 OrElse SelectedLinks.Length > 0)
    End Function

    Public Overrides Function CanUndo() As Boolean
        ' The lock state is passed to the document, which decides whether undo is possible.
        Return Document.CanUndo(Locked)
    End Function

    Public Overrides Function CanRedo() As Boolean
        Return Document.CanRedo(Locked)
    End Function

    Public Overrides Sub Print(ByVal document As System.Drawing.Printing.PrintDocument)
        m_View.Print(document)
    End Sub
#End Region

#Region "Updates"

    ''' <summary>
    ''' A composite block removed from this sheet is also removed from the project manager as a
    ''' document of its own.
    ''' </summary>
    Private Sub OnShapeRemoved(ByVal sender As Object, ByVal e As Model.Shapes.ShapeEventArgs)
        If TypeOf e.Shape Is CompositeBlock Then
            Application.ProjectManager.RemoveDocument(CType(e.Shape, IDocument))
        End If
    End Sub

    ''' <summary>
    ''' The same handler serves document command changes and clipboard availability changes; during
    ''' a batch, the refresh is left to FinishBatchUpdate.
    ''' </summary>
    Private Sub OnDocumentCommandsChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Not IsInBatchUpdate Then Application.ActivateOrDeactivateCommands()
    End Sub

    Private Sub OnDocumentPropertyChanged(ByVal sender As Object, ByVal e As Model.PropertyChangedEventArgs)
        If Not m_ManualChange Then
            ' The notification may arrive on another thread; it is re-posted to the UI thread with
            ' the same arguments and then handled there.
            If Application.MainForm.InvokeRequired Then
                Application.MainForm.BeginInvoke(New Action(Of Object, Model.PropertyChangedEventArgs)(AddressOf OnDocumentPropertyChanged), New Object() {sender, e})
            Else
                If m_View IsNot Nothing Then
                    ' Only page size and debug enablement affect the view; other properties are
                    ' ignored here.
                    If e.PropertyName = "PageSize" Then
                        m_View.PageSize = e.NewValue
                    ElseIf e.PropertyName = "IsEnabledInDebug" Then
                        m_View.DisabledCodeIndicatorVisible = Not e.NewValue
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Batch begin and finish from the document are both marshalled to the UI thread, so the
    ''' counter is only changed on that thread and in the order the document raised them.
    ''' </summary>
    Private Sub OnDocumentBatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs)
        If Application.MainForm.InvokeRequired Then
            Application.MainForm.BeginInvoke(New Action(Of Object, EventArgs)(AddressOf OnDocumentBatchUpdateStarted), New Object() {sender, e})
        Else
            BeginBatchUpdate()
        End If
    End Sub

    Private Sub OnDocumentBatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs)
        If Application.MainForm.InvokeRequired Then
            Application.MainForm.BeginInvoke(New Action(Of Object, EventArgs)(AddressOf OnDocumentBatchUpdateFinished), New Object() {sender, e})
        Else
            FinishBatchUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Formats the value with the port's format, using the current project, and raises
    ''' OutputValueReceived through OnOutputValueReceived, which drops values for unconnected ports.
    ''' </summary>
    Public Sub UpdateOutputValue(ByVal output As Model.Shapes.Blocks.IOutputPort, ByVal numericValue As Double)
        Dim formattedText As String
        If output.Format Is Nothing Then
            ' Without a format, the text passed on is the literal placeholder string and not the
            ' value.
            formattedText = "{0}"
        Else
            formattedText = output.Format.GetFormattedText(numericValue, Application.ProjectManager.Project, -1, True)
        End If

        Dim eventData As New OutputValueReceivedEventArgs(output, formattedText, numericValue)

        OnOutputValueReceived(eventData)

    End Sub

#End Region

#Region "Debug"

    Private Sub OnDebugSessionStarted(ByVal sender As Object, ByVal e As EventArgs)
        If m_View IsNot Nothing Then
            ' Any open view is locked for the whole session, and a composite block that is
            ' disabled in debug shows the indicator.
            m_View.Lock()
            If TypeOf Document Is CompositeBlock Then
                m_View.DisabledCodeIndicatorVisible = Not CType(Document, CompositeBlock).IsEnabledInDebug
            End If
        End If
    End Sub

    Private Sub OnDebugSessionFinished(ByVal sender As Object, ByVal e As EventArgs)
        If m_View IsNot Nothing Then
            ' The lock is recomputed from the Locked getter rather than simply removed, so sheets
            ' that are locked for other reasons stay locked.
            m_View.Locked = Me.Locked
            m_View.DisabledCodeIndicatorVisible = False
        End If
    End Sub

    Public Sub ClearDebugValues()
        If m_View IsNot Nothing Then
            m_View.ClearDebugValues()
        End If
    End Sub

    ' Starting the debugger would turn off or on the rounding. Add a new function to set this flag.
    Public Sub RoundDebugValues(roundOn As Boolean)
        ' Does nothing when no view is open.
        If m_View Is Nothing Then Return
        m_View.RoundDebugValues(roundOn)
    End Sub

#End Region

#Region " Links "

    ''' <summary>
    ''' Returns False without recording anything when the model refuses the link. When the caller
    ''' supplies a composite command, the link's undo steps are added to it and recording is left to
    ''' the caller; otherwise a new command is created and recorded here.
    ''' </summary>
    Public Function CreateLink(ByVal fromPort As IOutputPort, ByVal toPort As IInputPort, ByVal compositeCommand As CompositeCommand) As Boolean
        Dim [group] As Boolean

        If [Block].CreateLink(fromPort, toPort) Then
            If compositeCommand Is Nothing Then
                compositeCommand = New CompositeCommand
            Else
                [group] = True
            End If

            ' The recorded link is the one now entering the target port, as created by the call
            ' above.
            compositeCommand.Commands.Add(New CreateLink(toPort.GetIncomingLink()))

            ' Linking into an outgoing tag that has no name gives it a unique name derived from
            ' the source, when the user setting allows it, and that rename belongs to the same
            ' undo step.
            If TypeOf (CType(toPort, Model.Shapes.Blocks.IPort).Block) Is OutgoingTag Then
                Dim outgoingTag As OutgoingTag = CType(CType(toPort, Model.Shapes.Blocks.IPort).Block, OutgoingTag)
                If String.IsNullOrEmpty(outgoingTag.TagName) Then
                    If My.Settings.UpdateOutgoingTagName Then
                        GenerateOutgoingTagNameFromBlock(fromPort, toPort, compositeCommand)
                    End If
                End If
            End If

            If Not [group] Then AddUndoCommand(compositeCommand)

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Expects the target port to belong to an outgoing tag; the cast fails for any other block.
    ''' </summary>
    Public Sub GenerateOutgoingTagNameFromBlock(ByVal fromPort As IOutputPort, ByVal toPort As IInputPort, ByVal cmds As CompositeCommand)
        Dim outgoingTag As OutgoingTag = CType(CType(toPort, Model.Shapes.Blocks.IPort).Block, OutgoingTag)
        Dim oldValue As String = outgoingTag.TagName

        'garantie l'unicite
        Dim newValue As String = Document.TagManager.GenerateUniqueOutgoingTagName(fromPort)
        outgoingTag.TagName = newValue
        ' The old and new names are recorded so that undo restores the previous, usually empty,
        ' tag name.
        cmds.Commands.Add(New ChangeShapeProperty(New Model.PropertyChangedEventArgs(outgoingTag, "TagName", oldValue, newValue)))

    End Sub

    Public Sub HandleDoubleClickOnShape(ByVal shape As Shape)
        ' Only the first available action is run; a shape with no actions ignores the
        ' double-click.
        Dim actions As List(Of ObjectActionInfo) = ObjectActionManager.GetActionsForObject(shape)
        If actions.Count > 0 Then
            Application.InvokeObjectAction(shape, actions(0))
        End If
    End Sub

#End Region

#Region " Exported Inputs "

    ''' <summary>
    ''' Places the new port where the user last right-clicked, converted from screen to view client
    ''' coordinates.
    ''' </summary>
    Public Function CreateExportedInput(ByVal fromPort As IInputPort) As ExportedInputPort
        Return CreateExportedInput(m_View.PointToClient(m_View.LastCursorPositionBeforeRightClick), fromPort)
    End Function

    ''' <summary>
    ''' Creates an input port on the composite block being edited, either free-standing or wired to
    ''' an existing input, and records one undo command; it returns Nothing when the document is not
    ''' a composite block.
    ''' </summary>
    Public Function CreateExportedInput(ByVal location As Point, ByVal fromPort As IInputPort) As ExportedInputPort
        If Not IsCompositeBlock Then Return Nothing

        Dim ccommand As New CompositeCommand

        Dim block As CompositeBlock = CType(Document, CompositeBlock)
        Dim port As ExportedInputPort
        Dim portName As String

        If fromPort Is Nothing Then
            ' A free-standing port gets a unique name based on "Input1"; a wired port takes a name
            ' generated from the source port.
            portName = block.InputPorts.GetUniquePortName("Input1")
        Else
            portName = block.InputPorts.GenerateNameFromSourcePort(fromPort)
        End If

        If (fromPort Is Nothing) Then
            port = block.CreateExportedInput(portName, Model.Shapes.Blocks.PortType.Numeric, location)
        Else
            ' The creation and repositioning run in one batch so the intermediate position is not
            ' acted on separately.
            BeginBatchUpdate()
            Dim pos As Rectangle = m_View.GetGraphicalObjectScreenBounds(fromPort)
            pos = New Rectangle(m_View.PointToClient(pos.Location), pos.Size)

            port = block.CreateExportedInput(fromPort, portName)
            port.Top = pos.Top
            ' The port sits to the left of the source port, separated by three source-port widths.
            ' Example: source Left=300 and Width=10 with a port width of 40 gives Left = 300 - 40
            ' - 30 = 230.
            port.Left = pos.Left - port.Width - 3 * pos.Width
            ' The port then moves up or down to the nearest free slot near that row.
            AdjustObjectTopPositionToFirstAvailable(port)
            FinishBatchUpdate()
        End If

        ' The port is looked up again by name in the block's input collection for the undo record.
        ccommand.Commands.Add(New AddExportedPort(block, block.InputPorts(portName)))

        If fromPort IsNot Nothing Then
            ' The recorded link is the new one entering the wired source port.
            ccommand.Commands.Add(New CreateLink(fromPort.GetIncomingLink()))
        End If

        ' The block is the document being edited, so this adds to the same undo history as
        ' AddUndoCommand.
        block.AddCommand(ccommand)

        SelectedObjects = New Object() {port}

        Return port
    End Function

#End Region

#Region " Exported Outputs "

    Public Function CreateExportedOutput(ByVal fromPort As IOutputPort) As ExportedOutputPort
        Return CreateExportedOutput(m_View.PointToClient(m_View.LastCursorPositionBeforeRightClick), fromPort)
    End Function

    ''' <summary>
    ''' Mirror of CreateExportedInput for outputs: the port is placed to the right of the source,
    ''' and the recorded link is the one entering the new exported port.
    ''' </summary>
    Public Function CreateExportedOutput(ByVal location As Point, ByVal fromPort As IOutputPort) As ExportedOutputPort
        If Not IsCompositeBlock Then Return Nothing

        Dim ccommand As New CompositeCommand

        Dim block As CompositeBlock = CType(Document, CompositeBlock)
        Dim port As ExportedOutputPort
        Dim portName As String

        If fromPort Is Nothing Then
            ' Free-standing ports get a unique name based on "Output1".
            portName = block.OutputPorts.GetUniquePortName("Output1")
        Else
            portName = block.OutputPorts.GenerateNameFromSourcePort(fromPort)
        End If

        If (fromPort Is Nothing) Then
            port = block.CreateExportedOutput(portName, Model.Shapes.Blocks.PortType.Numeric, location)
        Else
            BeginBatchUpdate()
            Dim pos As Rectangle = m_View.GetGraphicalObjectScreenBounds(fromPort)
            pos = New Rectangle(m_View.PointToClient(pos.Location), pos.Size)

            port = block.CreateExportedOutput(fromPort, portName)
            port.Top = pos.Top
            ' Example: source Right=310 and Width=10 gives Left = 310 + 30 = 340, three
            ' source-port widths beyond its right edge.
            port.Left = pos.Right + 3 * pos.Width
            AdjustObjectTopPositionToFirstAvailable(port)
            FinishBatchUpdate()
        End If

        ccommand.Commands.Add(New AddExportedPort(block, block.OutputPorts(portName)))

        If fromPort IsNot Nothing Then
            ccommand.Commands.Add(New CreateLink(port.GetIncomingLink()))
        End If

        block.AddCommand(ccommand)

        SelectedObjects = New Object() {port}

        Return port
    End Function

    Public Sub EnsureGraphicalObjectVisible(ByVal obj As IGraphicalObject, ByVal blink As Boolean)
        EnsureGraphicalObjectVisible(obj, blink, True)
    End Sub

    ''' <summary>
    ''' The view must exist; with focusView False, the form is not brought forward before scrolling.
    ''' </summary>
    Public Sub EnsureGraphicalObjectVisible(ByVal obj As IGraphicalObject, ByVal blink As Boolean, ByVal focusView As Boolean)
        If focusView Then
            m_View.Show()
        End If
        System.Windows.Forms.Application.DoEvents() ' Ensures the correct scrollbar display.
        m_View.EnsureGraphicalObjectVisible(obj, blink)
    End Sub

    Public Sub EnsureGraphicalObjectsVisible(ByVal items As List(Of IGraphicalObject), ByVal alwaysCenter As Boolean)
        m_View.EnsureGraphicalObjectsVisible(items, alwaysCenter)
    End Sub

    Public Function GetPortUnderMouse() As IPort
        Return m_View.GetPortUnderMouse()
    End Function

#End Region

    ''' <summary>
    ''' Adds a Monitor to each visible, unconnected output port of the given blocks, selects the new
    ''' monitors and records the whole operation as one undo command.
    ''' </summary>
    Public Sub MonitorAllOutputs(ByVal blocks As List(Of Block))
        BeginBatchUpdate()
        Try

            ' The selection is cleared first so that what the view does while linking starts from
            ' an empty selection.
            SelectedObjects = Nothing

            Dim ccommand As CompositeCommand = New CompositeCommand
            Dim monitors As List(Of IGraphicalObject) = New List(Of IGraphicalObject)

            For Each block As Block In blocks
                For Each port As IOutputPort In block.OutputPorts
                    ' When the MonitorEqualOnlyOnPort setting is on, no monitor is added to any
                    ' port.
                    If port.Visible AndAlso Not GeneralSettings.MonitorEqualOnlyOnPort Then
                        If Not port.IsConnected Then
                            Dim monitor As Model.Shapes.Blocks.Monitor = New Model.Shapes.Blocks.Monitor
                            monitors.Add(monitor)

                            ' The view places and links the monitor and adds its undo steps to the
                            ' shared command.
                            m_View.LinkPortToBlock(port, monitor, ccommand)
                        End If
                    End If
                Next
            Next

            SelectedObjects = monitors.ToArray
            ' The command is recorded even when no monitor was added.
            AddUndoCommand(ccommand)

        Finally
            FinishBatchUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Creates a block of the given type, linked to the port through the view, and for incoming
    ''' tags lets the user choose an existing outgoing tag name.
    ''' </summary>
    Public Sub LinkPortToBlock(ByVal port As IPort, ByVal blockSystemType As Type)
        ' Determines the "generic" type corresponding to the given blockSystemType.
        ' This system type can then be used to create the "generic" block without knowing what's its concrete type.

        blockSystemType = Model.Platforms.Platform.ResolveInheritedTypeSurrogate(Application.DevicePlatform, blockSystemType)

        Dim block As Block

        ' Internal constants need a value from the user; creating them returns Nothing on cancel
        ' or on a rejected value, and then nothing is added.
        If blockSystemType Is GetType(InternalConstantNumeric) Then
            block = CreateInternalConstantNumeric()
        Else
            ' Any other block type is created through its parameterless constructor.
            block = CType(Activator.CreateInstance(blockSystemType), Block)
        End If
        If block IsNot Nothing Then

            BeginBatchUpdate()
            Try

                SelectedObjects = Nothing
                m_View.LinkPortToBlock(port, block, Nothing)
                ' The new block then moves vertically to the nearest free slot.
                AdjustObjectTopPositionToFirstAvailable(block)

                If TypeOf block Is IncomingTag Then
                    ' The dialog only appears when at least one outgoing tag name exists; on
                    ' cancel, the tag keeps its default name.
                    Dim names As List(Of String) = NameTagTypeConverter.GetOutgoingTagNames(CType(block, IncomingTag))
                    If names.Count > 0 Then
                        Dim form As OutgoingTagSelection = New OutgoingTagSelection
                        form.TagNames = names
                        form.ShowDialog()
                        If (form.DialogResult = DialogResult.OK) Then
                            CType(block, IncomingTag).TagName = CType(form.cbOutgoingTags.SelectedItem, String)
                        End If
                        form.Dispose()
                    End If
                End If

            Finally
                FinishBatchUpdate()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Tries vertical offsets of 0, 0, +12, -12, +24, -24 and so on up to ±360 pixels, in 12-pixel
    ''' grid steps, and moves the object to the first one whose sampled points all lie in free
    ''' space. If none fits, Top stays unchanged.
    ''' </summary>
    Private Sub AdjustObjectTopPositionToFirstAvailable(ByVal obj As IGraphicalObject)
        Dim region As Region = CType(BuildAvailableRegion(obj, 12), Region)

        ' The offsets at most reach the ±360-pixel window that BuildAvailableRegion covers (30
        ' grid cells on each side).
        For n As Integer = 0 To 60 'Limite le decalage au 60eme bloc
            Dim sign As Integer = CInt(IIf((n Mod 2) = 0, 1, -1))
            Dim offset As Integer = sign * CInt(Math.Floor(n / 2) * 12)
            Dim newPos As Rectangle = New Rectangle(obj.Left, obj.Top + offset, obj.Width, obj.Bounds.Height)

            If (IsContainedInRegion(region, newPos, 12)) Then
                obj.Top = newPos.Top
                Exit For
            End If
        Next

        ' The region holds a native GDI+ resource and is released once the search ends.
        region.Dispose()
    End Sub

    ''' <summary>
    ''' Declared without a return type, so it returns Object and the caller casts it back to Region.
    ''' </summary>
    Private Function BuildAvailableRegion(ByVal obj As IGraphicalObject, ByVal gridSize As Integer)
        ' The window is as wide as the object and spans 30 grid cells above and below its top.
        Dim bounds As Rectangle = New Rectangle(obj.Left, obj.Top - (30 * gridSize), obj.Width, 60 * gridSize)
        Dim region As Region = New Region(bounds)

        ' Every other shape that overlaps the window is cut out of the free region.
        For Each locatedObj As Shape In Document.Shapes
            If (locatedObj IsNot obj) AndAlso (bounds.IntersectsWith(locatedObj.Bounds)) Then
                region.Exclude(locatedObj.Bounds)
            End If
        Next

        ' On a composite block, exported ports are not among the sheet's shapes, so they are
        ' excluded separately.
        If TypeOf Document Is CompositeBlock Then

            For Each inputPort As IInputPort In CType(Document, CompositeBlock).InputPorts
                Dim port As ExportedInputPort = TryCast(inputPort, ExportedInputPort)
                If (port IsNot Nothing) AndAlso (port IsNot obj) AndAlso (bounds.IntersectsWith(port.Bounds)) Then
                    region.Exclude(port.Bounds)
                End If
            Next

            For Each port As ExportedPort In CType(Document, CompositeBlock).OutputPorts
                If (port IsNot obj) AndAlso (bounds.IntersectsWith(port.Bounds)) Then
                    region.Exclude(port.Bounds)
                End If
            Next

        End If

        Return region
    End Function

    ''' <summary>
    ''' Tests only sample points on a grid starting at the rectangle's top-left corner, not every
    ''' pixel. Example: width 48 and gridSize 12 give x offsets 0, 12, 24 and 36, so the right edge
    ''' itself is not tested.
    ''' </summary>
    Private Function IsContainedInRegion(ByVal region As Region, ByVal rect As Rectangle, ByVal gridSize As Integer) As Boolean
        Dim containsRegion As Boolean = True

        ' The loop bounds are Double and are converted to Integer for the loop.
        For i As Integer = 0 To (CDbl(rect.Width) / CDbl(gridSize)) - 1
            For j As Integer = 0 To (CDbl(rect.Height) / CDbl(gridSize)) - 1
                If Not region.IsVisible(New Point(rect.Left + i * gridSize, rect.Top + j * gridSize)) Then
                    containsRegion = False
                    Exit For
                End If
            Next

            If Not containsRegion Then
                Exit For
            End If
        Next
        Return containsRegion
    End Function

    ''' <summary>
    ''' Does nothing when no shapes are selected.
    ''' </summary>
    Public Sub EncapsulateSelectionInCustomBlock(ByVal useConditional As Boolean)
        Dim objects() As IGraphicalObject = SelectedShapes

        If (objects.Length <> 0) Then
            ' The encapsulator replaces the selection with a new composite block in the document.
            Dim encapsulator As New CompositeBlockEncapsulator(Document, objects, useConditional)
            Dim createdBlock As CompositeBlock = encapsulator.Encapsulate()

            ' The operation also contains the links creation.
            Document.AddCommand(encapsulator.GetCompositeCommand())

            ' Now selects the created block.
            SelectedObjects = New Object() {createdBlock}
        End If
    End Sub

    Public Sub AutoLinkSelectedBlocks()
        m_View.AutoLinkSelectedBlocks()
    End Sub

    Private Function CreateInternalConstantNumeric() As InternalConstantNumeric
        Dim block As InternalConstantNumeric = Nothing
        Dim constant As Double = Double.NaN
        ' The dialog limits come from the platform's numeric range, rounded to two decimals.
        Dim range As Range = Application.DevicePlatform.GetNumericValuesRange()

        ' The last argument is True only when the range maximum is not Single.MaxValue.
        If InputDialog.GetData(Of Double)("Link To Internal Constant", "Enter the value of the constant", Math.Round(CDbl(range.MinValue), 2), Math.Round(CDbl(range.MaxValue), 2), constant, 0, range.MaxValue <> Single.MaxValue) Then
            Try
                ' The platform validates the value once more; an out-of-range value is reported to
                ' the user and the method returns Nothing.
                Application.DevicePlatform.ValidateValue(constant)
                block = New InternalConstantNumeric(constant)

            Catch ex As ArgumentOutOfRangeException
                MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try
        End If

        Return block
    End Function

    ''' <summary>
    ''' Saves the selected shapes as a snippet file under the code-library folder the user chooses,
    ''' and adds a matching node to the library tree.
    ''' </summary>
    Public Sub SaveSelectionAsCodeSnippet()
        Dim goc As GraphicalObjectCollection = New GraphicalObjectCollection
        goc.AddRange(SelectedShapes)
        Dim saveForm As CodeLibraryNodeSelection = New CodeLibraryNodeSelection
        saveForm.Application = Application
        ' For a single shape, the shape's name is offered as the default snippet name.
        If goc.Count = 1 Then
            saveForm.NodeName = goc(0).Name
        End If
        saveForm.ShowDialog()
        saveForm.Dispose()
        If saveForm.DialogResult = DialogResult.OK Then
            Dim codeSnippet As CodeSnippetPlaceHolder = Model.CodeLibrary.CodeSnippetPlaceHolder.BuildFromObjects(goc, Application.DevicePlatform)
            ' The KeepIndexes choice from the dialog is stored on the snippet before it is saved.
            codeSnippet.KeepIndexes = saveForm.KeepIndexes

            ' The file name is the chosen node name plus the snippet extension, placed inside the
            ' selected library node's folder.
            Dim codeSnippetFileName As String = saveForm.NodeName & OdmInfo.CodeSnippetSaveExtensions
            Dim fileName As String = saveForm.SelectedLibraryNode.Path
            fileName = Path.Combine(fileName, codeSnippetFileName)

            Dim snippetLink As CodeLibrarySnippetLink = New CodeLibrarySnippetLink(fileName)

            Try
                Dim parentNode As CodeLibraryNode = saveForm.SelectedLibraryNode
                ' When an existing file is overwritten, the old node is removed first so the tree
                ' does not show the snippet twice.
                If saveForm.FileHasBeenOverwritten Then
                    'get the old node
                    Dim oldNode As CodeLibraryNode = parentNode.Nodes(saveForm.NodeName)
                    'and remove it
                    parentNode.Nodes.Remove(oldNode)
                End If

                parentNode.Nodes.Add(snippetLink)
                CodeLibraryStreamManager.Instance.SaveSnippet(codeSnippet, snippetLink.Path)


            Catch ex As System.IO.IOException
                ' On an I/O failure, the node just added is removed again before the error is
                ' shown.
                snippetLink.Remove()
                MessageBox.Show(String.Format(My.Resources.UI_Strings.DrawingDocumentInfo_SaveSelectionAsCodeSnippet_UnexpectedError, (Environment.NewLine & ex.Message)), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try


        End If
    End Sub

    ''' <summary>
    ''' Uses a help key only when exactly one shape is selected. A key computed from the object
    ''' wins; the type's fixed key is used when that key is 0, and 0 is passed when neither gives a
    ''' key.
    ''' </summary>
    Public Overrides Sub ShowHelpOnSelectedObject()
        Dim key As Integer = 0
        Dim selected As IGraphicalObject() = SelectedShapes
        If selected.Length = 1 Then
            Dim obj As IGraphicalObject = selected(0)

            Dim attributes() As Object = obj.GetType.GetCustomAttributes(GetType(Model.Shapes.DynamicContextualHelpAttribute), True)
            If (attributes.Length >= 1) Then
                key = CType(attributes(0), Model.Shapes.DynamicContextualHelpAttribute).GetKey(obj)
            End If

            If key = 0 Then
                attributes = obj.GetType.GetCustomAttributes(GetType(Model.Shapes.ContextualHelpAttribute), True)
                If (attributes.Length >= 1) Then
                    key = CType(attributes(0), Model.Shapes.ContextualHelpAttribute).Key
                End If
            End If
        End If

        HelpProvider.ShowHelpUsingAPI(GplApplication.GetHelpFileNamePath(), key)
    End Sub

#Region "Copy to projects"

    ''' <summary>
    ''' Copies the whole drawing document into another project, applying the same three
    ''' auto-increment options that duplication uses.
    ''' </summary>
    Public Function CopyDocumentToProject(ByVal targetProject As Project) As IDocument Implements ICopyProjectDocument.CopyDocumentToProject
        Return CType(Document, DrawingDocument).CopyDocumentToProject(targetProject, AutoIncrementModeHelper.AllowsAutoIncrement(Application.AutoIncrementMode), AutoIncrementModeHelper.AllowsAutoIncrementToPreconfiguredResources(Application.AutoIncrementMode), AutoIncrementModeHelper.PrefersPreconfiguredResources(Application.AutoIncrementMode))
    End Function

#End Region

End Class

End Namespace
