' Wraps a drawing document, which is either a drawing sheet or a composite block, for the user
' interface. It owns the DrawingForm view, which is created on first activation and dropped when
' the form closes. It tracks the selected objects and links, the zoom and the page size, and it
' turns editing actions (delete, duplicate, link, export ports, encapsulate, save as snippet) into
' document changes recorded as CompositeCommand undo entries. A nesting counter pairs
' BeginBatchUpdate with FinishBatchUpdate, so the project manager's batch and the refresh of
' command states happen once per outermost batch; batch events from the document are posted to the
' main form's thread and feed the same counter. The handlers attached in the constructor for
' document, clipboard and debug-session events are detached in Dispose, and batch calls are
' ignored after that.
#Region " Imports "

Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.Forms
Imports Braretix.Gpl.UI.Panes.CodeLibrary
Imports Braretix.Gpl.UI.Documents.Views
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Forms
Imports Infragistics.Win.UltraWinToolbars
Imports NLog
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinDock
Imports PropertyChangedEventArgs = Braretix.Gpl.Model.PropertyChangedEventArgs
Imports INotifyPropertyChanged = Braretix.Gpl.Model.INotifyPropertyChanged

#End Region

Namespace Documents

    ''' <summary>
    ''' This class holds a DrawingDocument to handle its Views.
    ''' </summary>
    ''' <seealso cref="DrawingDocument">DrawingDocument Class</seealso>
    Public Class DrawingDocumentInfo : Inherits DocumentInfo
        Implements ISelectableObjects, ICopyProjectDocument

#Region " Fields "

        ''' <summary>
        ''' Holds whatever shape was set as the master shape; it is only stored and returned, with
        ''' no side effects.
        ''' </summary>
        Private m_SelectedMasterShape As IGraphicalObject

        ''' <summary>
        ''' Never Nothing: the setter turns Nothing into an empty array, so SelectedShapes and the
        ''' Can* checks can loop without a null test.
        ''' </summary>
        Private m_SelectedObjects As Object() = New Object() {}
        ''' <summary>
        ''' Never Nothing for the same reason: the SelectedLinks setter turns Nothing into an empty
        ''' array.
        ''' </summary>
        Private m_SelectedLinks As Link() = New Link() {}
        ''' <summary>
        ''' Zoom percentage, kept within 10 to 1000 by the Zoom setter.
        ''' </summary>
        Private m_Zoom As Double = 100.0
        ''' <summary>
        ''' Built by CreateView on the first Activate and reset to Nothing by OnDrawingFormClosed.
        ''' Several methods (DeleteSelectedObjects, SelectAll, CloseView, Print, the exported-port
        ''' overloads) call through it without checking, so they need an open view.
        ''' </summary>
        Private m_View As IDrawingDocumentView
        ''' <summary>
        ''' True only while the PageSize setter writes to the document, so OnDocumentPropertyChanged
        ''' ignores that echo and the view is updated once, by the setter itself.
        ''' </summary>
        Private m_ManualChange As Boolean
        Private m_RemindeAddShapeError As Boolean = True

        ''' <summary>
        ''' Depth of nested BeginBatchUpdate calls. Going from 0 to 1 opens the project manager
        ''' batch, and returning to 0 closes it.
        ''' </summary>
        Private m_BatchUpdatesCount As Integer
        ''' <summary>
        ''' Set by Dispose; once set, BeginBatchUpdate and FinishBatchUpdate return at once.
        ''' </summary>
        Private m_Disposed As Boolean

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Every handler attached here is detached in Dispose. One handler serves both document
        ''' command changes and clipboard availability changes, because both can change which edit
        ''' commands are enabled.
        ''' </summary>
        Public Sub New(application As GplApplication, document As IDrawingDocument)
            MyBase.New(application, document)
            AddHandler document.ShapeRemoved, AddressOf OnShapeRemoved
            AddHandler document.CommandsChanged, AddressOf OnDocumentCommandsChanged
            AddHandler ClipboardMonitor.ClipboardDataAvailabilityChanged, AddressOf OnDocumentCommandsChanged
            AddHandler document.BatchUpdateStarted, AddressOf OnDocumentBatchUpdateStarted
            AddHandler document.BatchUpdateFinished, AddressOf OnDocumentBatchUpdateFinished

            ' Property-change notification is optional. A document that does not implement the
            ' model's INotifyPropertyChanged never pushes PageSize or IsEnabledInDebug changes to
            ' the view.
            Dim npc As INotifyPropertyChanged = TryCast(document, INotifyPropertyChanged)
            If npc IsNot Nothing Then
                AddHandler npc.PropertyChanged, AddressOf OnDocumentPropertyChanged
            End If

            ' Debug sessions lock the view and show the disabled-code indicator, and the end of a
            ' session unlocks it again.
            AddHandler application.DebugSessionStarted, AddressOf OnDebugSessionStarted
            AddHandler application.DebugSessionFinished, AddressOf OnDebugSessionFinished
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Kept out of the property grid.
        ''' </summary>
        <Browsable(False)>
        Public Property SelectedMasterShape As IGraphicalObject
            Get
                Return m_SelectedMasterShape
            End Get
            Set(value As IGraphicalObject)
                m_SelectedMasterShape = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the selected objects. To clear the selection, use <code>Nothing</code>.
        ''' </summary>
        Public Property SelectedObjects As Object() Implements ISelectableObjects.SelectedObjects
            Get
                Return m_SelectedObjects
            End Get
            Set(value As Object())
                ' Nothing clears the selection by storing an empty array, which keeps the field's
                ' non-null rule.
                If value Is Nothing Then
                    m_SelectedObjects = New Object() {}
                Else
                    m_SelectedObjects = value
                End If

                ' The property editor always gets the new selection. The command-state refresh is
                ' skipped inside a batch because FinishBatchUpdate does it once at the end.
                Application.PropertyEditor.SelectedObjects = m_SelectedObjects
                If Not IsInBatchUpdate Then
                    Application.ActivateOrDeactivateCommands()
                End If

                ' Raised on every assignment, even when the array is the same or a batch is
                ' running.
                OnSelectedObjectsChanged(EventArgs.Empty)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the selected links.
        ''' </summary>
        <Browsable(False)>
        Public Property SelectedLinks As Link()
            Get
                Return m_SelectedLinks
            End Get
            Set(value As Link())
                ' Unlike SelectedObjects, a link change does not update the property editor and
                ' raises no event; it only refreshes command states outside a batch.
                If value Is Nothing Then
                    m_SelectedLinks = New Link() {}
                Else
                    m_SelectedLinks = value
                End If

                If Not IsInBatchUpdate Then
                    Application.ActivateOrDeactivateCommands()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets the selected shapes.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SelectedShapes As IGraphicalObject()
            Get
                ' Builds a new array on each read by keeping the entries of SelectedObjects that
                ' are IGraphicalObject, in selection order. Callers that read it several times,
                ' such as CanDelete, rebuild it each time.
                Dim lst As New List(Of IGraphicalObject)
                Dim o As Object

                For Each o In SelectedObjects
                    If TypeOf o Is IGraphicalObject Then
                        lst.Add(CType(o, IGraphicalObject))
                    End If
                Next o
                Return lst.ToArray()
            End Get
        End Property

        ''' <summary>
        ''' Gets the document of this DrawingDocumentInfo.
        ''' </summary>
        <Browsable(False)>
        Public Shadows ReadOnly Property Document() As IDrawingDocument
            Get
                ' The constructor takes an IDrawingDocument, so the base document can always be
                ' cast back here.
                Return CType(MyBase.Document, IDrawingDocument)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the Zoom level of this DrawingDocumentInfo.
        ''' </summary>
        <Utils.DCCategory("General_CategoryAttribute_Layout")>
        <Utils.DCDescription("The zoom level of the programming sheet.")>
        <DefaultValue(100.0)>
        Public Property Zoom As Double
            Get
                Return m_Zoom
            End Get
            Set(value As Double)
                ' Clamps the value first, so 5 is stored as 10 and 2500 as 1000. ZoomChanged is
                ' raised only when the clamped value differs from the current one, so setting 5
                ' twice raises it at most once.
                If value < 10 Then
                    value = 10
                ElseIf value > 1000 Then
                    value = 1000
                End If

                If m_Zoom <> value Then
                    m_Zoom = value
                    OnZoomChanged(EventArgs.Empty)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the size, in pixels, of the programming sheet for this document.
        ''' </summary>
        ''' <value>
        ''' A <see cref="Size"/> value representing the width and height, in pixels, of the programming sheet of this document.
        ''' </value>
        <TypeConverter(GetType(PageSizeTypeConverter))>
        <Editor("Braretix.Gpl.UI.Documents.PageSizeEditor", GetType(UITypeEditor))>
        <Utils.DCDescription("The size of the programming sheet.")>
        <Utils.DCCategory("General_CategoryAttribute_Layout")>
        Public Property PageSize As Size
            Get
                ' Page size lives in the document, not in this class; the getter reads it through.
                Return Document.PageSize
            End Get
            Set(value As Size)
                ' The flag is raised around the document write so the resulting property-changed
                ' event is ignored, and the open view is then set directly below.
                m_ManualChange = True
                Document.PageSize = value
                m_ManualChange = False
                ' With no view yet, only the document changes.
                If m_View IsNot Nothing Then
                    m_View.PageSize = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets the view of this document.
        ''' </summary>
        Public Overrides ReadOnly Property View() As IDocumentView
            Get
                Return m_View
            End Get
        End Property

        ''' <summary>
        ''' Checks run in order: an active debug session always locks, then a debug build of the
        ''' platform always unlocks, then a composite block that is not user customizable locks, and
        ''' anything else is unlocked. The setter stores nothing; it only forwards to the view, so a
        ''' set never changes what the getter returns.
        ''' </summary>
        <Browsable(False)>
        Public Overrides Property Locked() As Boolean
            Get
                If Application.DebugActive Then
                    Return True
                ElseIf Platform.IsDebugVersion Then
                    Return False
                ElseIf TypeOf Document Is CompositeBlock AndAlso Not CType(Document, CompositeBlock).UserCustomizable Then
                    Return True
                End If
                Return False
            End Get
            Set(value As Boolean)
                If m_View IsNot Nothing Then
                    m_View.Locked = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the current The <see cref="Document"> is a CompositeBlock
        ''' or a DrawingSheet.
        ''' </summary>
        ''' <value><see langword="true"/> if <see cref="Document"> is a CompositeBlock; otherwise <see langword="false"/>.</value>
        <Browsable(False)>
        Public ReadOnly Property IsCompositeBlock() As Boolean
            Get
                ' A false result means the document is not a composite block, which includes every
                ' drawing sheet.
                Return TypeOf Document Is CompositeBlock
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that specifies whether this document
        ''' is in the middle of a batch update.
        ''' </summary>
        <Browsable(False)>
        Public Overrides ReadOnly Property IsInBatchUpdate As Boolean
            Get
                ' Derived only from the nesting counter.
                Return m_BatchUpdatesCount > 0
            End Get
        End Property

#End Region

#Region " Events "

        ''' <summary>
        ''' Raised by the SelectedObjects setter through OnSelectedObjectsChanged.
        ''' </summary>
        Public Event SelectedObjectsChanged(sender As Object, e As EventArgs) Implements ISelectableObjects.SelectedObjectsChanged

        ''' <summary>
        ''' Occurs when <code>BeginBatchUpdate</code> is called on this document.
        ''' </summary>
        Public Event BatchUpdateStarted(sender As Object, e As EventArgs)
        ''' <summary>
        ''' Occurs when the last <code>FinishBatchUpdate</code> is called on this document.
        ''' </summary>
        Public Event BatchUpdateFinished(sender As Object, e As EventArgs)
        ''' <summary>
        ''' Occurs when Output value is received from device
        ''' </summary>
        Public Event OutputValueReceived(sender As Object, e As OutputValueReceivedEventArgs)
        ''' <summary>
        ''' Occurs when the zoom value of this document changes.
        ''' </summary>
        Public Event ZoomChanged(sender As Object, e As EventArgs)

#End Region

#Region " Methods "

        ''' <summary>
        ''' This method is always called when the document is removed from the ProjectManager.
        ''' </summary>
        Public Overrides Sub Dispose()
            ' The base class is disposed first. Then the flag is set, and the handlers from the
            ' constructor are detached from the document, the clipboard monitor and the
            ' application, so those sources stop calling into this instance.
            MyBase.Dispose()

            m_Disposed = True

            RemoveHandler Document.ShapeRemoved, AddressOf OnShapeRemoved

            Dim npc As INotifyPropertyChanged = TryCast(Document, INotifyPropertyChanged)
            If npc IsNot Nothing Then
                RemoveHandler npc.PropertyChanged, AddressOf OnDocumentPropertyChanged
            End If

            RemoveHandler Document.CommandsChanged, AddressOf OnDocumentCommandsChanged
            RemoveHandler ClipboardMonitor.ClipboardDataAvailabilityChanged, AddressOf OnDocumentCommandsChanged
            RemoveHandler Document.BatchUpdateStarted, AddressOf OnDocumentBatchUpdateStarted
            RemoveHandler Document.BatchUpdateFinished, AddressOf OnDocumentBatchUpdateFinished
            RemoveHandler Application.DebugSessionFinished, AddressOf OnDebugSessionFinished
            RemoveHandler Application.DebugSessionStarted, AddressOf OnDebugSessionStarted
        End Sub

        Public Overrides Sub BeginBatchUpdate()
            ' Prevents BeginBatchUpdate from being executed after the call to Dispose.
            ' May happen if shape updates for example may be triggered by
            ' commands that happen in other different Contexts (another thread).
            If m_Disposed Then
                Return
            End If

            ' The counter changes only while the object is not disposed.
            m_BatchUpdatesCount += 1

            ' Only the outermost call starts the project manager batch and raises
            ' BatchUpdateStarted. For example, Begin, Begin, Finish, Finish moves the count 1, 2,
            ' 1, 0: the start happens at the first call and the finish at the last.
            If m_BatchUpdatesCount = 1 Then
                Application.ProjectManager.BeginBatchUpdate()
                OnBatchUpdateStarted(EventArgs.Empty)
            End If
        End Sub

        Public Overrides Sub FinishBatchUpdate()
            If m_Disposed Then
                Return
            End If

            ' The count is clamped at zero. A Finish made when the count is already zero still
            ' runs the whole finish path once more.
            m_BatchUpdatesCount -= 1
            If m_BatchUpdatesCount <= 0 Then
                m_BatchUpdatesCount = 0
                ' Listeners hear BatchUpdateFinished before the project manager batch closes, and
                ' then command states are refreshed once for every change that skipped its refresh
                ' during the batch.
                OnBatchUpdateFinished(EventArgs.Empty)
                Application.ProjectManager.FinishBatchUpdate()
                Application.ActivateOrDeactivateCommands()
            End If
        End Sub

        Protected Sub OnSelectedObjectsChanged(e As EventArgs)
            RaiseEvent SelectedObjectsChanged(Me, e)
        End Sub

        Private Sub OnBatchUpdateStarted(e As EventArgs)
            RaiseEvent BatchUpdateStarted(Me, e)
        End Sub

        Private Sub OnBatchUpdateFinished(e As EventArgs)
            RaiseEvent BatchUpdateFinished(Me, e)
        End Sub

        Private Sub OnOutputValueReceived(e As OutputValueReceivedEventArgs)
            ' Values for outputs that are not connected are dropped without notifying listeners.
            If Not e.Output.IsConnected Then
                Return
            End If
            RaiseEvent OutputValueReceived(Me, e)
        End Sub

        Private Sub OnZoomChanged(e As EventArgs)
            RaiseEvent ZoomChanged(Me, e)
        End Sub

        Public Sub DeleteSelectedObjects() Implements ISelectableObjects.DeleteSelectedObjects
            ' The whole deletion runs in one batch and goes into one CompositeCommand, so a single
            ' undo restores links, shapes and exported ports together.
            BeginBatchUpdate()
            Dim cmds As New CompositeCommand

            Try
                ' Links come from the view's current selection rather than from m_SelectedLinks.
                ' Each link is deleted first and then recorded as a DeleteLink command.
                For Each selectedLink As Link In m_View.GetSelectedLinks()
                    selectedLink.Delete()
                    cmds.Commands.Add(New DeleteLink(selectedLink))
                Next

                Dim o As Object
                For Each o In SelectedObjects
                    ' Shapes add their own removal commands to cmds. An exported port gets its
                    ' RemoveExportedPort command built before it is removed, and building it casts
                    ' the document to CompositeBlock.
                    If TypeOf o Is Shape Then
                        CType(o, Shape).Remove(cmds)
                    ElseIf TypeOf o Is ExportedPort Then
                        cmds.Commands.Add(New RemoveExportedPort(CType(Document, CompositeBlock), CType(o, ExportedPort)))
                        CType(o, ExportedPort).Remove()
                    End If
                Next
                ' The undo entry is added inside the Try, so an exception skips it, while Finally
                ' still closes the batch.
                AddUndoCommand(cmds)
            Finally
                FinishBatchUpdate()
            End Try
        End Sub

        Public Function AddShape(shape As Shape) As Boolean
            Try
                ' Exceptions from the collection are logged instead of thrown.
                Document.Shapes.Add(shape)
            Catch ex As Exception
                ErrorManager.LogError(ex)
            End Try
            ' The result comes from checking membership after the add, so it is True whenever the
            ' shape ends up in the collection, including when it was already there.
            Return Document.Shapes.Contains(shape)
        End Function

        Public Sub SelectAll() Implements ISelectableObjects.SelectAll
            m_View.SelectAll()
        End Sub

        Public Overrides Sub Activate()
            ' The view must exist before the base activation runs. Gridline and thumbnail
            ' visibility are then copied from the "Gridlines" and "Thumbnail" toolbar toggle
            ' buttons, so the view matches them, and the form is shown last.
            CreateView()
            MyBase.Activate()
            Application.PropertyEditor.SelectedObjects = m_SelectedObjects
            Dim grid = CType(Application.ToolBars.Tools("Gridlines"), StateButtonTool)
            SetGridlinesVisible(grid.Checked)
            Dim thu = CType(Application.ToolBars.Tools("Thumbnail"), StateButtonTool)
            SetThumbnailVisible(thu.Checked)
            m_View.Show()
        End Sub

        ''' <summary>
        ''' Designer convention: PageSize is serialized only when it differs from the
        ''' GeneralSettings default.
        ''' </summary>
        Protected Function ShouldSerializePageSize() As Boolean
            Return PageSize <> GeneralSettings.DrawingSheetPageSize
        End Function
        Protected Sub ResetPageSize()
            ' Goes through the PageSize setter, so the document and any open view both get the
            ' default.
            PageSize = GeneralSettings.DrawingSheetPageSize
        End Sub

        Private Sub CreateView()
            ' Runs only when no form exists: the first activation and the first activation after
            ' the form closed.
            If m_View Is Nothing Then
                m_View = New DrawingForm
                AddHandler CType(m_View, Form).Closed, AddressOf OnDrawingFormClosed
                m_View.Document = Me
                m_View.SetMdiParent(Application.MainForm)

                ' Same lock rule as the Locked getter, except that debug state is read from the
                ' device platform's debugger instead of Application.DebugActive.
                Dim isInDebug As Boolean = Application.DevicePlatform IsNot Nothing AndAlso Application.DevicePlatform.Debugger.Active
                If isInDebug OrElse (Not Platform.IsDebugVersion AndAlso TypeOf Document Is CompositeBlock AndAlso Not (CType(Document, CompositeBlock)).UserCustomizable) Then
                    m_View.Locked = True
                Else
                    m_View.Locked = False
                End If

                ' While debugging, a composite block that is not enabled in debug shows the
                ' disabled-code indicator.
                If Application.DebugActive AndAlso TypeOf Document Is CompositeBlock Then
                    m_View.DisabledCodeIndicatorVisible = Not CType(Document, CompositeBlock).IsEnabledInDebug
                End If
            End If
        End Sub

        Public Overrides Sub CloseView()
            ' Needs an open view; closing the form then runs OnDrawingFormClosed.
            m_View.Close()
        End Sub

        Private Sub OnDrawingFormClosed(sender As Object, e As EventArgs)
            ' Detaches from the closed form and clears the field, so the next Activate builds a
            ' new form and the null-checked view calls do nothing in the meantime.
            RemoveHandler CType(m_View, Form).Closed, AddressOf OnDrawingFormClosed
            m_View = Nothing
        End Sub

        ''' <summary>
        ''' Does nothing when no view is open; Activate calls it again once the view exists.
        ''' </summary>
        Public Sub SetThumbnailVisible(visible As Boolean)
            If m_View IsNot Nothing Then
                m_View.SetThumbnailVisible(visible)
            End If
        End Sub

        Public Sub SetGridlinesVisible(visible As Boolean)
            If m_View IsNot Nothing Then
                m_View.SetGrilinesVisible(visible)
            End If
        End Sub

        Public Overrides Sub UndoLastCommand()
            ' The undo notifications wrap the batch. Finally makes sure the batch closes, which
            ' refreshes command states, and that undo-finished is reported even if the document's
            ' undo throws.
            Application.NotifyUndoStarted()
            BeginBatchUpdate()
            Try
                Document.UndoLastCommand()
            Finally
                FinishBatchUpdate()
                Application.NotifyUndoFinished()
            End Try
        End Sub

        Public Overrides Sub RedoNextCommand()
            ' Same bracketing as UndoLastCommand, and it raises the same undo-started and
            ' undo-finished notifications.
            Application.NotifyUndoStarted()
            BeginBatchUpdate()
            Try
                Document.RedoNextCommand()
            Finally
                FinishBatchUpdate()
                Application.NotifyUndoFinished()
            End Try
        End Sub

        Public Overrides Sub AddUndoCommand(command As Command)
            ' Goes into the document's command history, which CanUndo and CanRedo query.
            Document.AddCommand(command)
        End Sub

        Public Sub DuplicateSelectedObjects()
            Const title = "Duplicate"
            Const prompt As String = "Number of copies"
            Const min As Double = 1.0
            Const max As Double = 30.0
            Dim nbrOfCpy As Double = Integer.MinValue
            ' Asks for 1 to 30 copies with 1 as the default; cancelling returns before anything
            ' changes.
            If InputDialog.GetData(title, prompt, min, max, nbrOfCpy, 1.0) = False Then Return

            Dim cmds As New CompositeCommand
            Dim allObjs As New GraphicalObjectCollection
            allObjs.AddRange(SelectedShapes)

            ' Copies are stacked below the original bounds. With more than one object, 24 pixels
            ' are added as a gap. Example: bounds at (100,200) with height 50 and two objects give
            ' height 74, so copy 1 goes to (100,274) and copy 2 to (100,348).
            Dim bounds = allObjs.GetBounds()
            If allObjs.Count > 1 Then bounds.Height += 24
            BeginBatchUpdate()
            ' Processes pending window messages left by the dialog before the wait cursor is shown
            ' and the work starts.
            System.Windows.Forms.Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor
            Try
                Dim newObjs As New GraphicalObjectCollection
                For i As Integer = 0 To CInt(nbrOfCpy) - 1
                    ' Each copy is built from the original objects, not from the previous copy.
                    ' The auto-increment flags come from the application's mode, and every
                    ' addition's commands go into the shared cmds.
                    Dim cspBuilder = CodeSnippetPlaceHolder.BuildFromObjects(allObjs, Application.DevicePlatform)
                    cspBuilder.AddCodeSnippetInDrawingDocument("Copy", Document, New Point(bounds.X, bounds.Y + bounds.Height * (i + 1)), AutoIncrementModeHelper.AllowsAutoIncrement(Application.AutoIncrementMode), True, True, cmds, AutoIncrementModeHelper.AllowsAutoIncrementToPreconfiguredResources(Application.AutoIncrementMode))
                    newObjs.AddRange(cspBuilder.Snippet)
                Next

                ' An undo entry is added only when something was added. All the copies then become
                ' the selection.
                If cmds.Commands.Count > 0 Then
                    AddUndoCommand(cmds)
                End If
                SelectedObjects = newObjs.ToArray
            Finally
                ' The cursor is restored and the batch closed even if adding a snippet throws.
                System.Windows.Forms.Cursor.Current = Cursors.Default
                FinishBatchUpdate()
            End Try
        End Sub

        Public Overrides Sub Copy()
            Application.CopyManager.CopySelectedShapes(Me)
        End Sub

        Public Overrides Sub Cut()
            Application.CopyManager.CutSelectedShapes(Me)
        End Sub

        Public Overrides Sub Paste()
            Application.CopyManager.PasteShapes(Me)
        End Sub

        Public Overrides Function CanCut() As Boolean
            ' Cut needs an unlocked document and at least one selected shape.
            If Locked OrElse SelectedShapes.Length <= 0 Then
                Return False
            End If
            Return True
        End Function

        Public Overrides Function CanCopy() As Boolean
            ' Copy is allowed even when the document is locked, because it does not change it.
            Return SelectedShapes.Length > 0
        End Function

        Public Overrides Function CanPaste() As Boolean
            ' Paste needs an unlocked document and something in the copy manager.
            If Locked OrElse Not Application.CopyManager.IsSomethingCopied Then
                Return False
            End If
            Return True
        End Function

        Public Overrides Function CanDelete() As Boolean
            ' Delete is allowed with only links selected, since DeleteSelectedObjects handles
            ' links as well as shapes.
            If Locked OrElse (SelectedShapes.Length <= 0 AndAlso SelectedLinks.Length <= 0) Then
                Return False
            End If
            Return True
        End Function

        Public Overrides Function CanUndo() As Boolean
            ' The lock state is passed on, and the document decides whether undo is allowed under
            ' it.
            Return Document.CanUndo(Locked)
        End Function

        Public Overrides Function CanRedo() As Boolean
            Return Document.CanRedo(Locked)
        End Function

        Private Sub OnShapeRemoved(sender As Object, e As ShapeEventArgs)
            ' Removing a composite block shape also removes its document from the project manager.
            If TypeOf e.Shape Is CompositeBlock Then
                Application.ProjectManager.RemoveDocument(e.Shape)
            End If
        End Sub

        Private Sub OnDocumentCommandsChanged(sender As Object, e As EventArgs)
            ' Skipped during a batch, because FinishBatchUpdate refreshes command states at the
            ' end.
            If Not IsInBatchUpdate Then
                Application.ActivateOrDeactivateCommands()
            End If
        End Sub

        Private Sub OnDocumentPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' Ignores the echo caused by the PageSize setter; that check runs on the calling
            ' thread, before any marshalling.
            If m_ManualChange Then
                Return
            End If

            ' Events from another thread are posted to the main form's thread, where this handler
            ' runs again and takes the Else branch. The post is asynchronous, so the caller does
            ' not wait.
            If Application.MainForm.InvokeRequired Then
                Application.MainForm.BeginInvoke(New Action(Of Object, PropertyChangedEventArgs)(Sub(s, args) OnDocumentPropertyChanged(s, args)), sender, e)
            Else
                If m_View IsNot Nothing Then
                    ' Only PageSize and IsEnabledInDebug are applied to the view; every other
                    ' property name is ignored.
                    If e.PropertyName = "PageSize" Then
                        m_View.PageSize = CType(e.NewValue, Size)
                    ElseIf e.PropertyName = "IsEnabledInDebug" Then
                        m_View.DisabledCodeIndicatorVisible = Not e.NewValue
                    End If
                End If
            End If
        End Sub

        Private Sub OnDocumentBatchUpdateStarted(sender As Object, e As EventArgs)
            ' Batches on the document feed the same nesting counter, so UI refreshes are held back
            ' until they end. Because the calls are posted, the count changes only when the main
            ' thread handles each post.
            If Application.MainForm.InvokeRequired Then
                Application.MainForm.BeginInvoke(New Action(Of Object, EventArgs)(AddressOf OnDocumentBatchUpdateStarted), sender, e)
            Else
                BeginBatchUpdate()
            End If
        End Sub

        Private Sub OnDocumentBatchUpdateFinished(sender As Object, e As EventArgs)
            ' Marshalled the same way as the start event, so each posted Begin and Finish reaches
            ' the counter on the main thread.
            If Application.MainForm.InvokeRequired Then
                Application.MainForm.BeginInvoke(New Action(Of Object, EventArgs)(AddressOf OnDocumentBatchUpdateFinished), sender, e)
            Else
                FinishBatchUpdate()
            End If
        End Sub

        Public Sub UpdateOutputValue(output As IOutputPort, numericValue As Double)
            Dim textValue As String
            ' With no format, the text is the literal "{0}". Otherwise the format produces the
            ' text, and the value is narrowed to Single for both the text and the event.
            If output.Format Is Nothing Then
                textValue = "{0}"
            Else
                textValue = output.Format.GetFormattedText(CSng(numericValue), Application.ProjectManager.Project, -1, True)
            End If
            Dim e As New OutputValueReceivedEventArgs(output, textValue, CSng(numericValue))
            OnOutputValueReceived(e)
        End Sub

        Private Sub OnDebugSessionStarted(sender As Object, e As EventArgs)
            If m_View IsNot Nothing Then
                ' The view is locked no matter what the document is. A composite block that is not
                ' enabled in debug also shows the disabled-code indicator.
                m_View.Lock()
                If TypeOf Document Is CompositeBlock Then
                    m_View.DisabledCodeIndicatorVisible = Not CType(Document, CompositeBlock).IsEnabledInDebug
                End If
            End If
        End Sub

        Private Sub OnDebugSessionFinished(sender As Object, e As EventArgs)
            If m_View IsNot Nothing Then
                ' The lock is recomputed from the Locked getter, which checks debug state,
                ' platform build and customizability, and the indicator is always hidden.
                m_View.Locked = Locked

                m_View.DisabledCodeIndicatorVisible = False
            End If
        End Sub

        Public Sub ClearDebugValues()
            If m_View IsNot Nothing Then
                m_View.ClearDebugValues()
            End If
        End Sub

        Public Sub RoundDebugValues(roundOn As Boolean)
            If m_View IsNot Nothing Then
                m_View.RoundDebugValues(roundOn)
            End If
        End Sub

        Public Overrides Sub Print(document As PrintDocument)
            ' Needs an open view, which does the printing.
            m_View.Print(document)
        End Sub

        ''' <summary>
        ''' Creates a link between an output port and an input port
        ''' </summary>
        ''' <param name="fromPort">The output port on which the link will start.</param>
        ''' <param name="toPort">The input port on which the link will end.</param>
        ''' <param name="compositeCommand">A composite command string which contains other commands to be executed in next redo/undo scope.</param>
        ''' <returns>Returns <c>True</c> when the link is created.</returns>
        Public Function CreateLink(fromPort As IOutputPort, toPort As IInputPort, compositeCommand As CompositeCommand) As Boolean
            ' Nothing is recorded unless Block.CreateLink succeeds. The CreateLink command is
            ' built from the target port's incoming link, which is the link just made.
            If Block.CreateLink(fromPort, toPort) Then
                Dim hasComposedCommand As Boolean
                ' A caller-supplied composite collects the commands and the caller records it.
                ' Without one, a new composite is created and added to the undo history below.
                If compositeCommand Is Nothing Then
                    compositeCommand = New CompositeCommand
                Else
                    hasComposedCommand = True
                End If
                compositeCommand.Commands.Add(New CreateLink(toPort.GetIncomingLink()))

                ' special treatment for outgoing tags when auto update option is checked (setting)
                If TypeOf toPort.Block Is OutgoingTag AndAlso String.IsNullOrEmpty(CType(toPort.Block, OutgoingTag).TagName) Then
                    ' Only an outgoing tag with an empty name gets a generated one, and only when
                    ' the UpdateOutgoingTagName setting is on; named tags are never renamed here.
                    If My.Settings.UpdateOutgoingTagName Then
                        GenerateOutgoingTagNameFromBlock(fromPort, toPort, compositeCommand)
                    End If
                End If

                If Not hasComposedCommand Then AddUndoCommand(compositeCommand)
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' The tag manager derives a unique name from the source port, and the name is set at once.
        ''' A ChangeShapeProperty entry keeps the old and new names, so undo puts the previous name
        ''' back.
        ''' </summary>
        Public Sub GenerateOutgoingTagNameFromBlock(fromPort As IOutputPort, toPort As IInputPort, cmds As CompositeCommand)
            Dim tag As OutgoingTag
            Dim oldValue As String
            Dim newValue As String
            tag = CType(toPort.Block, OutgoingTag)
            oldValue = tag.TagName
            newValue = Document.TagManager.GenerateUniqueOutgoingTagName(fromPort)
            tag.TagName = newValue
            cmds.Commands.Add(New ChangeShapeProperty(New PropertyChangedEventArgs(tag, "TagName", oldValue, newValue)))
        End Sub

        ''' <summary>
        ''' Opens a form to modify a shape according to its type.
        ''' </summary>
        ''' <param name="shape">The shape to modify.</param>
        Public Sub HandleDoubleClickOnShape(shape As Shape)
            Dim actions = ObjectActionManager.GetActionsForObject(shape)
            ' If the object has no action or multiple actions we cannot
            ' perform any action directly on double click.
            If actions.Count > 0 Then
                ' With one or more actions, the first one in the list is invoked; with none, a
                ' double click does nothing.
                Application.InvokeObjectAction(shape, actions(0))
            End If
        End Sub

        Public Function CreateExportedInput(fromPort As IInputPort) As ExportedInputPort
            ' Uses the last position before the right-click, in client coordinates, and needs an
            ' open view.
            Return CreateExportedInput(m_View.PointToClient(m_View.LastCursorPositionBeforeRightClick), fromPort)
        End Function

        Public Function CreateExportedInput(location As Point, fromPort As IInputPort) As ExportedInputPort
            ' Only composite blocks have exported ports, so a drawing sheet gets Nothing and
            ' nothing is recorded.
            If Not IsCompositeBlock Then
                Return Nothing
            End If

            Dim cmd As New CompositeCommand
            Dim compositeBlock As CompositeBlock = CType(Document, CompositeBlock)
            Dim exportedInput As ExportedInputPort
            Dim portName As String
            ' Without a source port, the name is a unique variant of "Input1". With one, the name
            ' is derived from the source port.
            If fromPort Is Nothing Then
                portName = compositeBlock.InputPorts.GetUniquePortName("Input1")
            Else
                portName = compositeBlock.InputPorts.GenerateNameFromSourcePort(fromPort)
            End If
            ' Without a source, the port is created as a Message port at the given location. With
            ' one, it is placed level with the source and to its left, by the port's own width
            ' plus three source widths, and then moved vertically to free space. Example: source
            ' left 300 and width 10 with an exported width of 60 give left 300-60-30 = 210.
            If fromPort Is Nothing Then
                exportedInput = compositeBlock.CreateExportedInput(portName, PortType.Message, location)
            Else
                BeginBatchUpdate()
                Dim sourceBounds = m_View.GetGraphicalObjectScreenBounds(fromPort)
                sourceBounds = New Rectangle(m_View.PointToClient(sourceBounds.Location), sourceBounds.Size)
                exportedInput = compositeBlock.CreateExportedInput(fromPort, portName)
                exportedInput.Top = sourceBounds.Top
                exportedInput.Left = sourceBounds.Left - exportedInput.Width - (3 * sourceBounds.Width)
                AdjustObjectTopPositionToFirstAvailable(exportedInput)
                FinishBatchUpdate()
            End If
            ' The new port is found by name for AddExportedPort. The link between the source and
            ' the exported port is recorded through the source's incoming link, the whole entry
            ' goes into the composite block's history, and the new port becomes the selection.
            cmd.Commands.Add(New AddExportedPort(compositeBlock, compositeBlock.InputPorts(portName)))
            If fromPort IsNot Nothing Then
                cmd.Commands.Add(New CreateLink(fromPort.GetIncomingLink()))
            End If
            compositeBlock.AddCommand(cmd)
            SelectedObjects = {exportedInput}
            Return exportedInput
        End Function

        Public Function CreateExportedOutput(fromPort As IOutputPort) As ExportedOutputPort
            Return CreateExportedOutput(m_View.PointToClient(m_View.LastCursorPositionBeforeRightClick), fromPort)
        End Function

        Public Function CreateExportedOutput(location As Point, fromPort As IOutputPort) As ExportedOutputPort
            If Not IsCompositeBlock Then
                Return Nothing
            End If

            Dim cmd As New CompositeCommand
            Dim compositeBlock As CompositeBlock = CType(Document, CompositeBlock)
            Dim exportedOutput As ExportedOutputPort
            Dim portName As String
            If fromPort Is Nothing Then
                ' Same naming rule as the input case, with "Output1" as the base when there is no
                ' source port.
                portName = compositeBlock.OutputPorts.GetUniquePortName("Output1")
            Else
                portName = compositeBlock.OutputPorts.GenerateNameFromSourcePort(fromPort)
            End If

            If fromPort Is Nothing Then
                exportedOutput = compositeBlock.CreateExportedOutput(portName, PortType.Message, location)
            Else
                BeginBatchUpdate()

                Dim sourceBounds = m_View.GetGraphicalObjectScreenBounds(fromPort)
                sourceBounds = New Rectangle(m_View.PointToClient(sourceBounds.Location), sourceBounds.Size)
                exportedOutput = compositeBlock.CreateExportedOutput(fromPort, portName)
                exportedOutput.Top = sourceBounds.Top

                ' Placed to the right of the source: its right edge plus three source widths.
                ' Example: right 310 and width 10 give left 340.
                exportedOutput.Left = sourceBounds.Right + (3 * sourceBounds.Width)
                AdjustObjectTopPositionToFirstAvailable(exportedOutput)

                FinishBatchUpdate()
            End If
            cmd.Commands.Add(New AddExportedPort(compositeBlock, compositeBlock.OutputPorts(portName)))
            If fromPort IsNot Nothing Then
                ' Here the exported output receives the link, so the link comes from its own
                ' incoming link rather than from the source port's.
                cmd.Commands.Add(New CreateLink(exportedOutput.GetIncomingLink()))
            End If
            compositeBlock.AddCommand(cmd)
            SelectedObjects = {exportedOutput}
            Return exportedOutput
        End Function

        Public Sub EnsureGraphicalObjectVisible(obj As IGraphicalObject, blink As Boolean)
            ' Processes pending window messages before the view scrolls to the object.
            System.Windows.Forms.Application.DoEvents()
            m_View.EnsureGraphicalObjectVisible(obj, blink)
        End Sub

        Public Sub EnsureGraphicalObjectsVisible(items As List(Of IGraphicalObject), alwaysCenter As Boolean)
            m_View.EnsureGraphicalObjectsVisible(items, alwaysCenter)
        End Sub

        Public Function GetPortUnderMouse() As IPort
            Return m_View.GetPortUnderMouse()
        End Function

        Public Sub MonitorAllOutputs(blocks As List(Of Block))
            ' For every visible, unconnected output of each block, a new Monitor is linked through
            ' the view. The selection is cleared first and then set to the new monitors, and
            ' everything is one undo entry inside one batch.
            BeginBatchUpdate()

            Try
                SelectedObjects = Nothing
                Dim cmds As New CompositeCommand
                Dim comments = New List(Of IGraphicalObject)()
                For Each currentBlock In blocks
                    For Each output As IOutputPort In currentBlock.OutputPorts
                        If output.Visible AndAlso (Not output.IsConnected()) Then
                            Dim outputMonitor As New Monitor
                            comments.Add(outputMonitor)
                            m_View.LinkPortToBlock(output, outputMonitor, cmds)
                        End If
                    Next
                Next
                SelectedObjects = comments.ToArray()

                AddUndoCommand(cmds)
            Finally
                FinishBatchUpdate()
            End Try
        End Sub

        Public Sub LinkPortToBlock(port As IPort, blockSystemType As System.Type)
            Dim newBlock As Block

            ' An InternalConstantNumeric needs a value from the user, while other types are built
            ' with their parameterless constructor. A cancelled or invalid constant gives Nothing,
            ' and then nothing happens.
            If (blockSystemType Is GetType(InternalConstantNumeric)) Then
                newBlock = CreateInternalConstantNumeric()
            Else
                newBlock = CType(Activator.CreateInstance(blockSystemType), Block)
            End If

            If newBlock IsNot Nothing Then
                BeginBatchUpdate()

                Try
                    SelectedObjects = Nothing
                    ' No composite is passed, so the undo recording is left to the view's linking
                    ' code.
                    m_View.LinkPortToBlock(port, newBlock, Nothing)
                    ' After linking, the new block is moved vertically to the nearest free space.
                    AdjustObjectTopPositionToFirstAvailable(newBlock)

                    ' For an incoming tag, the user picks from the existing outgoing tag names
                    ' when there are any. Cancelling leaves the name unset, and the dialog is
                    ' disposed either way.
                    If TypeOf newBlock Is IncomingTag Then
                        Dim outgoingTagName As List(Of String) = NameTagTypeConverter.GetOutgoingTagNames(CType(newBlock, IncomingTag))
                        If outgoingTagName.Count > 0 Then
                            Dim Select_Dialog = New OutgoingTagSelection
                            Select_Dialog.TagNames = outgoingTagName
                            Select_Dialog.ShowDialog()
                            If Select_Dialog.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                CType(newBlock, IncomingTag).TagName = CType(Select_Dialog.cbOutgoingTags.SelectedItem, String)
                            End If
                            Select_Dialog.Dispose()
                        End If
                    End If

                Finally
                    FinishBatchUpdate()
                End Try
            End If
        End Sub

        Private Sub AdjustObjectTopPositionToFirstAvailable(obj As IGraphicalObject)
            ' Tries offsets in 12-pixel steps, alternating down and up: i from 0 to 60 gives 0, 0,
            ' +12, -12, +24, -24 and so on up to +360. The first rectangle that fits sets Top; if
            ' none fits, Top stays as it was. The region is disposed afterwards.
            Dim availableRegion As Region = BuildAvailableRegion(obj, 12)
            Dim sign As Integer
            For i As Integer = 0 To 60
                sign = CInt(IIf(i Mod 2 = 0, 1, -1))

                Dim increment As Integer = CInt(Math.Floor(i / 2) * 12)
                Dim bounds2 = New Rectangle(obj.Left, obj.Top + (sign * increment), obj.Width, obj.Bounds.Height)
                If (IsContainedInRegion(availableRegion, bounds2, 12)) Then
                    obj.Top = bounds2.Top
                    Exit For
                End If
            Next
            availableRegion.Dispose()
        End Sub

        Private Function BuildAvailableRegion(obj As IGraphicalObject, gridSize As Integer)
            ' The search area is a column as wide as the object that runs 30 grid cells above and
            ' below its top, which is 720 pixels for a 12-pixel grid. The bounds of every other
            ' shape that intersects it are cut out.
            Dim bounds As New Rectangle(obj.Left, obj.Top - (30 * gridSize), obj.Width, 60 * gridSize)
            Dim availableRegion As New Region(bounds)

            For Each shp As Shape In Document.Shapes
                If shp IsNot obj Then
                    If bounds.IntersectsWith(shp.Bounds) Then
                        availableRegion.Exclude(shp.Bounds)
                    End If
                End If
            Next

            ' In a composite block, exported input and output ports are cut out as well. Input
            ' ports that are not exported are skipped, while output ports are cast to ExportedPort
            ' directly.
            Dim compositeBlock = TryCast(Document, CompositeBlock)
            Dim exportedInput As ExportedInputPort
            If compositeBlock IsNot Nothing Then
                For Each igo As IInputPort In compositeBlock.InputPorts
                    exportedInput = TryCast(igo, ExportedInputPort)
                    If exportedInput Is Nothing Then
                        Continue For
                    End If
                    If exportedInput IsNot obj Then
                        If bounds.IntersectsWith(exportedInput.Bounds) Then
                            availableRegion.Exclude(exportedInput.Bounds)
                        End If
                    End If
                Next
                For Each igo As IPort In compositeBlock.OutputPorts
                    Dim exportedOutput As ExportedPort = CType(igo, ExportedPort)
                    If exportedOutput IsNot obj Then
                        If bounds.IntersectsWith(exportedOutput.Bounds) Then availableRegion.Exclude(exportedOutput.Bounds)
                    End If
                Next
            End If
            Return availableRegion
        End Function

        ''' <summary>
        ''' Samples points on a grid-size lattice starting at the rectangle's top-left corner, and
        ''' the rectangle fits only if every point lies in the region. Example: width 60, height 24
        ''' and grid 12 give i 0 to 4 and j 0 to 1, so 10 points. The far right and bottom edges are
        ''' not sampled.
        ''' </summary>
        Private Function IsContainedInRegion(targetRegion As Region, rect As Rectangle, gridSize As Integer) As Boolean
            Dim isVisible As Boolean = True
            For i As Integer = 0 To CInt(rect.Width / gridSize - 1)
                For j As Integer = 0 To CInt(rect.Height / gridSize - 1)
                    If Not targetRegion.IsVisible(New Point(rect.Left + (i * gridSize), rect.Top + (j * gridSize))) Then
                        isVisible = False
                        Exit For
                    End If
                Next
                If Not isVisible Then
                    Exit For
                End If
            Next
            Return isVisible
        End Function

        ''' <summary>
        ''' Encapsulate selected shape in one CustomBlock
        ''' </summary>
        ''' <param name="useConditional" >True if a Conditional block is to be added in the custom block</param>
        Public Sub EncapsulateSelectionInCustomBlock(useConditional As Boolean)
            Dim selObjs = SelectedShapes
            ' With no shapes selected, nothing is encapsulated.
            If selObjs.Length = 0 Then
                Return
            End If

            ' The encapsulator builds the new block and its command. The command is added to the
            ' document's history, and the new block becomes the selection.
            Dim customBlockEncapsulator = New CompositeBlockEncapsulator(Document, selObjs, useConditional)
            Dim custom = customBlockEncapsulator.Encapsulate()
            Document.AddCommand(customBlockEncapsulator.GetCompositeCommand())
            SelectedObjects = {custom}
        End Sub

        Public Sub AutoLinkSelectedBlocks()
            m_View.AutoLinkSelectedBlocks()
        End Sub

        Private Function CreateInternalConstantNumeric() As InternalConstantNumeric
            Dim constant As InternalConstantNumeric = Nothing
            Dim constantValue As Double = Double.NaN
            ' The allowed range comes from the device platform and is rounded to two decimals for
            ' the prompt. Cancelling returns Nothing.
            Dim platformRange As Range = Application.DevicePlatform.GetNumericValuesRange()

            If Not InputDialog.GetData(Of Double)("Link To Internal Constant",
                                                  "Enter the value of the constant",
                                                  Math.Round(platformRange.MinValue, 2),
                                                  Math.Round(platformRange.MaxValue, 2),
                                                  constantValue,
                                                  0.0,
                                                  Not (platformRange.MaxValue = Single.MaxValue)) Then
                Return Nothing
            End If

            Try
                ' The platform validates the value. An ArgumentOutOfRangeException shows its
                ' message and leaves constant as Nothing.
                Application.DevicePlatform.ValidateValue(constantValue)
                constant = New InternalConstantNumeric(constantValue)
            Catch ex As ArgumentOutOfRangeException
                MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Return constant
        End Function

        ''' <summary>
        ''' Saves selected shapes as a CodeSnippet in the Code Library.
        ''' </summary>
        Public Sub SaveSelectionAsCodeSnippet()
            Dim graphObjCol As New GraphicalObjectCollection()
            graphObjCol.AddRange(SelectedShapes())

            Dim selectionForm As New CodeLibraryNodeSelection()
            selectionForm.Application = Application

            ' With exactly one object, the snippet name is prefilled from that object's name.
            If graphObjCol.Count = 1 Then
                selectionForm.NodeName = graphObjCol(0).Name
            End If

            selectionForm.ShowDialog()
            selectionForm.Dispose()

            ' The dialog's results are read after it has closed and been disposed.
            If selectionForm.DialogResult = DialogResult.OK Then
                Dim cspBuilder = CodeSnippetPlaceHolder.BuildFromObjects(graphObjCol, Application.DevicePlatform)
                cspBuilder.KeepIndexes = selectionForm.KeepIndexes

                ' The file path is the selected library node's path joined with the chosen name
                ' plus the snippet extension.
                Dim fileName = selectionForm.NodeName + OdmInfo.CodeSnippetSaveExtensions
                Dim filePath = selectionForm.SelectedLibraryNode.Path
                filePath = Path.Combine(filePath, fileName)

                Dim snippetLink As New CodeLibrarySnippetLink(filePath)
                Try
                    ' Add a child to a code library node makes it a manager
                    Dim nodeToAttachLink As CodeLibraryNode = selectionForm.SelectedLibraryNode
                    ' When an existing file was overwritten, the node with that name is removed
                    ' first, so the library does not list the snippet twice.
                    If selectionForm.FileHasBeenOverwritten Then
                        ' If the selected node is overwritten, remove it
                        ' and replace it by a new CodeLibrarySnippetLink node
                        Dim toRemove = nodeToAttachLink.Nodes(selectionForm.NodeName)
                        nodeToAttachLink.Nodes.Remove(toRemove)
                    End If
                    ' The node is attached before the snippet is written, so a failed write needs
                    ' the rollback below.
                    nodeToAttachLink.Nodes.Add(snippetLink)
                    CodeLibraryStreamManager.Instance.SaveSnippet(cspBuilder, snippetLink.Path)
                Catch ex As IOException
                    ' On an IO failure, the newly attached link node is removed again and the
                    ' error is shown; any other exception propagates.
                    snippetLink.Remove()
                    MessageBox.Show(String.Format(My.Resources.UI_Strings.DrawingDocumentInfo_SaveSelectionAsCodeSnippet_UnexpectedError, Environment.NewLine + ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Show help specifically designed for the selected shape.
        ''' </summary>
        Public Sub ShowHelpOnSelectedObject()
            Dim selectedIGO = SelectedShapes
            ' The help map id comes from the ContextualHelpAttribute of the single selected
            ' shape's type, inherited ones included. With zero or several shapes selected, or no
            ' attribute, 0 is used.
            Dim mapId As Integer = 0
            If selectedIGO.Length = 1 Then
                Dim att() = selectedIGO(0).GetType().GetCustomAttributes(GetType(ContextualHelpAttribute), True)
                If att.Length >= 1 Then
                    mapId = CType(att(0), ContextualHelpAttribute).Key
                End If
            End If

            Braretix.Win.Forms.HelpProvider.ShowHelpUsingAPI(GplApplication.GetHelpFileNamePath(), mapId)
        End Sub

        Public Function CopyDocumentToProject(targetProject As Project) As IDocument Implements ICopyProjectDocument.CopyDocumentToProject
            ' Copying is delegated to the concrete DrawingDocument with the application's
            ' auto-increment flags, so the cast requires a DrawingDocument.
            Return CType(Document, DrawingDocument).CopyDocumentToProject(targetProject, AutoIncrementModeHelper.AllowsAutoIncrement(Application.AutoIncrementMode), AutoIncrementModeHelper.AllowsAutoIncrementToPreconfiguredResources(Application.AutoIncrementMode))
        End Function

#End Region

    End Class

End Namespace
