' Hosts a graph editor control and a thumbnail box as a document window, and connects them to a
' DrawingDocumentController. Editor events such as drops, link creation or reconnection, property
' edits, copies and selection changes become model commands, grouped in CompositeCommand instances
' and pushed onto the controller's undo list. Controller events such as batch begin and end,
' selection, zoom and debug output values are mirrored back into the editor. The m_ManualUpdate
' flag stops a selection or zoom change made by one side from being echoed back by the other. The
' DocumentController property must be set before the form loads, because LoadDocument and the Load
' handler read from it.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration

Imports Braretix.Gpl.UI.Utils
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.UI.My.Resources
Imports Braretix.Gpl.Graphics
Imports Braretix.Gpl.UI.Panes.CodeLibrary

Namespace Documents.Views
    ''' <summary>
    ''' Most interface members are private explicit implementations, so callers reach them only
    ''' through IDocumentView or IDrawingDocumentView.
    ''' </summary>
    Public Class DrawingForm
        Implements IDrawingDocumentView

#Region " Windows Form Designer generated code "

        ''' <summary>
        ''' Only the designer initialisation runs here; the controller is attached later through the
        ''' DocumentController property.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

        End Sub
        ''' <summary>
        ''' Set to True while this form pushes a selection or zoom from one side to the other, so
        ''' the change event that comes back is ignored instead of starting the same update again.
        ''' </summary>
        Private m_ManualUpdate As Boolean
        ''' <summary>
        ''' Updated only by Lock and Unlock, so it always matches the editor lock state those
        ''' methods set; ShapeCopy reads it through Locked.
        ''' </summary>
        Private m_Locked As Boolean
        ''' <summary>
        ''' Declared WithEvents so the Handles m_DocumentController.* handlers move to the new
        ''' controller whenever this field is reassigned.
        ''' </summary>
        Private WithEvents m_DocumentController As DrawingDocumentController

        ''' <summary>
        ''' Holds screen coordinates taken from Cursor.Position on right mouse down; stays
        ''' Point.Empty until the first right click.
        ''' </summary>
        Private m_LastCursorPositionBeforeRightClick As Point = Point.Empty
        ''' <summary>
        ''' Checked by the DoubleClick handler so that only a left-button double click opens a
        ''' shape.
        ''' </summary>
        Private m_LastButtonClicked As MouseButtons

        ''' <summary>
        ''' We don't perform the action of printable shifted chars to avoid the code editor to show upon keydown event occurence
        ''' </summary>
        ''' <remarks></remarks>
        Private m_DisabledKeyDownAction As Boolean
        ''' <summary>
        ''' Read only in the Load handler, so a value assigned after Load does not reach the editor
        ''' through this form.
        ''' </summary>
        Private m_EditorFont As New Font("Tahoma", 8.25, FontStyle.Regular)

        ''' <summary>
        ''' Set when the editor raises PageLoaded; Show uses it to decide whether it must push the
        ''' document to the debugger itself.
        ''' </summary>
        Private m_PageLoaded As Boolean
#End Region

        Public Property EditorFont As Font
            Get
                Return m_EditorFont
            End Get
            Set(value As Font)
                m_EditorFont = value
            End Set
        End Property


        ''' <summary>
        ''' The setter casts with DirectCast, so any controller that is not a
        ''' DrawingDocumentController throws InvalidCastException. It then loads the document into
        ''' the editor at once, which dereferences the controller.
        ''' </summary>
        Public Property DocumentController As DocumentController Implements IDocumentView.DocumentController
            Get
                Return Me.m_DocumentController
            End Get
            Set(ByVal value As DocumentController)
                Me.m_DocumentController = DirectCast(value, DrawingDocumentController)
                Me.LoadDocument()
            End Set
        End Property

        Private Property IDocumentView_Text As String Implements IDocumentView.Text
            Get
                Return Me.Text
            End Get
            Set(ByVal Value As String)
                Me.Text = Value
            End Set
        End Property

        Public Property PageSize As System.Drawing.Size Implements IDrawingDocumentView.PageSize
            Get
                Return Me.editor.PageSize
            End Get
            Set(ByVal Value As System.Drawing.Size)
                Me.editor.PageSize = Value
            End Set
        End Property

        ''' <summary>
        ''' The setter sends the value to Lock or Unlock, which change the editor and m_Locked
        ''' together.
        ''' </summary>
        Private Property Locked As Boolean Implements IDrawingDocumentView.Locked
            Get
                Return Me.m_Locked
            End Get
            Set(ByVal Value As Boolean)
                If Value Then
                    Me.Lock()
                Else
                    Me.Unlock()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The visibility of the running-indicator label serves as the disabled-code indicator.
        ''' </summary>
        Private Property IDrawingDocumentView_DisabledCodeIndicatorVisible As Boolean Implements IDrawingDocumentView.DisabledCodeIndicatorVisible
            Get
                Return lblRunningIndicator.Visible
            End Get
            Set(ByVal Value As Boolean)
                lblRunningIndicator.Visible = value
            End Set
        End Property

        Private ReadOnly Property IDrawingDocumentView_LastCursorPositionBeforeRightClick As System.Drawing.Point Implements IDrawingDocumentView.LastCursorPositionBeforeRightClick
            Get
                Return Me.m_LastCursorPositionBeforeRightClick
            End Get
        End Property

        ''' <summary>
        ''' Converts the editor's Bounds rectangle to screen coordinates by calling
        ''' RectangleToScreen on the editor.
        ''' </summary>
        Public ReadOnly Property ScreenBounds As Rectangle Implements IDrawingDocumentView.ScreenBounds
            Get
                Return Me.editor.RectangleToScreen(Me.editor.Bounds)
            End Get
        End Property

#Region " Private Methods "

        ''' <summary>
        ''' Binds the thumbnail to the editor before placing it, because placement needs the
        ''' editor's scrollbar width. It then selects the controller itself, so nothing on the
        ''' canvas is selected, and subscribes to document property changes to keep the title
        ''' current.
        ''' </summary>
        Private Sub DrawingForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            Me.ThumbnailBox1.SetGraphEditor(Me.editor)
            ' The thumbnail sits at the right edge, just left of the vertical scrollbar. For
            ' example, a client width of 800, a scrollbar of 17 and a thumbnail width of 150 give
            ' X = 633. Y is unchanged.
            Me.SetThumnailLocation()
            Me.m_DocumentController.SelectedObjects = New Object() {Me.m_DocumentController}

            ' Despite the handler's name, it runs on every document property change and simply
            ' recomputes the title.
            AddHandler DirectCast(Me.m_DocumentController.Document, Braretix.Gpl.Model.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnDocumentNameChanged
            ' Cloning gives the editor its own Font instance, separate from the one held in
            ' EditorFont.
            Me.editor.Font = DirectCast(EditorFont.Clone(), Font)

            ' The designer icon is kept unless a customised Icon value exists for this form type.
            Dim iconValue = CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "Icon")
            If iconValue IsNot Nothing Then
                Me.Icon = DirectCast(iconValue, Icon)
            End If
        End Sub

        ''' <summary>
        ''' Applies page size and zoom before handing the document to the editor. CInt rounds the
        ''' controller zoom to the nearest integer, with .5 going to the even value, so 112.5
        ''' becomes 112.
        ''' </summary>
        Private Sub LoadDocument()
            Me.editor.PageSize = Me.m_DocumentController.Document.PageSize
            Me.editor.Zoom = CInt(Me.m_DocumentController.Zoom)
            Me.editor.Document = Me.m_DocumentController.Document
        End Sub

        Private Sub SetThumnailLocation()
            Me.ThumbnailBox1.Location = New Point(Me.ClientSize.Width - Me.editor.GetVerticalScrollbarWidth() - Me.ThumbnailBox1.Width, Me.ThumbnailBox1.Location.Y)
        End Sub

#End Region

#Region " Graph Edit Event Handlers "

        ''' <summary>
        ''' Acts only on a GraphicalObjectDragInfo payload; any other payload does nothing here.
        ''' </summary>
        Private Sub editor_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles editor.DragDrop
            Dim dragInfo As GraphicalObjectDragInfo = DirectCast(e.Data.GetData(GetType(GraphicalObjectDragInfo)), GraphicalObjectDragInfo)
            If (dragInfo IsNot Nothing) Then
                If TypeOf (dragInfo.GraphicalObject) Is Shape Then
                    ' Cloning leaves the dragged source object unchanged, so each drop creates a
                    ' new shape. e.X and e.Y are screen coordinates, so they are converted to
                    ' editor client coordinates.
                    Dim droppedShape = DirectCast(dragInfo.GraphicalObject, Shape).Clone()
                    droppedShape.Location = Me.editor.ScreenToClient(New Point(e.X, e.Y))
                    'Check if CTRL key is pressed (bit 8 of e.KeyState)
                    If ((e.KeyState And 8) = 8) AndAlso m_DocumentController.Application.UIPlatform.IsShapeTypeSupportedForCreationWithOptions(droppedShape) Then
                        ' A Ctrl-drop of a supported shape asks the controller for a list of
                        ' option shapes. All of them are added in one CompositeCommand with the
                        ' batch flag, so they undo as one step, and they become the selection. A
                        ' Nothing or empty list adds nothing.
                        Dim res = m_DocumentController.GetShapeWithOptions(droppedShape)
                        If Not (res Is Nothing) AndAlso (res.Count > 0) Then
                            Dim cmd = New CompositeCommand()
                            Dim isBatchAdd As Boolean = True
                            For Each optionShape In res
                                cmd.Commands.Add(New AddShape(Me.m_DocumentController.Document, optionShape, isBatchAdd))
                            Next
                            cmd.Execute()
                            Me.m_DocumentController.AddUndoCommand(cmd)
                            Me.editor.Focus()
                            Me.m_DocumentController.SelectedObjects = res.ToArray()
                        End If
                    Else
                        ' On a plain drop the controller adds the shape itself; an AddShape undo
                        ' command is recorded afterwards, and only when the add succeeded.
                        If Me.m_DocumentController.AddShape(droppedShape) Then
                            Me.m_DocumentController.AddUndoCommand(New AddShape(Me.m_DocumentController.Document, droppedShape))
                            Me.editor.Focus()
                            Me.m_DocumentController.SelectedObjects = New Object() {droppedShape}
                        End If
                    End If

                ElseIf TypeOf (dragInfo.GraphicalObject) Is ExportedPort Then
                    ' Exported ports can only be dropped into a composite block document; any
                    ' other document shows an error and stops.
                    If Not Me.m_DocumentController.IsCompositeBlock Then
                        MessageBox.Show(UI_Strings.DrawingForm_DragDrop_NotCustomBlock,
                                        ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                    If TypeOf (dragInfo.GraphicalObject) Is ExportedInputPort Then
                        ' The drop point is converted to editor client coordinates; the second
                        ' argument is Nothing, and focus returns to the editor.
                        Me.m_DocumentController.CreateExportedInput(Me.editor.ScreenToClient(New Point(e.X, e.Y)), Nothing)
                        Me.editor.Focus()

                    ElseIf TypeOf (dragInfo.GraphicalObject) Is ExportedOutputPort Then
                        Me.m_DocumentController.CreateExportedOutput(Me.editor.ScreenToClient(New Point(e.X, e.Y)), Nothing)
                        Me.editor.Focus()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Any exception raised while reading the payload is ignored and treated as no drag info.
        ''' Graphical objects get All. A code library drag gets Copy only for a single non-folder
        ''' node; several items or a folder get None. With neither payload, e.Effect is left
        ''' unchanged.
        ''' </summary>
        Private Sub editor_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles editor.DragOver
            Dim dragInfo As GraphicalObjectDragInfo = Nothing
            Try
                dragInfo = DirectCast(e.Data.GetData(GetType(GraphicalObjectDragInfo)), GraphicalObjectDragInfo)
            Catch ex As Exception

            End Try
            If (dragInfo IsNot Nothing) Then
                e.Effect = DragDropEffects.All
            Else
                If e.Data.GetData(GetType(List(Of CodeLibraryDragInfo))) IsNot Nothing Then
                    Dim codeDragInfo = DirectCast(e.Data.GetData(GetType(List(Of CodeLibraryDragInfo))), List(Of CodeLibraryDragInfo))
                    If codeDragInfo.Count > 1 Then
                        e.Effect = DragDropEffects.None
                    Else
                        If TypeOf (codeDragInfo.Item(0).CodeLibraryNode) Is CodeLibraryFolder Then
                            e.Effect = DragDropEffects.None
                        Else
                            e.Effect = DragDropEffects.Copy
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Deletes the old links first and then creates the new ones, recording each step in one
        ''' composite undo command. FinishBatchUpdate sits in Finally, so it runs even if a delete
        ''' or create throws.
        ''' </summary>
        Private Sub editor_LinkReconnected(ByVal sender As Object, ByVal e As Braretix.Gpl.Graphics.Edit.Events.LinkReconnectedEventArgs) Handles editor.LinkReconnected
            Dim undoCommand = New CompositeCommand()
            Try
                For Each removedLink In e.LinksToRemove
                    removedLink.Delete()
                    undoCommand.Commands.Add(New DeleteLink(removedLink))
                Next

                For Each lkArgs In e.LinksToCreate
                    If Block.CreateLink(lkArgs.OutputPort, lkArgs.InputPort) Then
                        ' The undo command is built from the input port's incoming link after
                        ' creation, so it refers to the link object that actually exists.
                        undoCommand.Commands.Add(New CreateLink(lkArgs.InputPort.GetIncomingLink()))


                        ' When the new link feeds an unnamed OutgoingTag and the setting is on,
                        ' the controller derives a tag name and adds its own commands to the same
                        ' composite.
                        If TypeOf lkArgs.InputPort.Block Is OutgoingTag AndAlso
                            String.IsNullOrEmpty(DirectCast(lkArgs.InputPort.Block, OutgoingTag).TagName) AndAlso
                            My.Settings.UpdateOutgoingTagName Then
                            m_DocumentController.GenerateOutgoingTagNameFromBlock(lkArgs.OutputPort, lkArgs.InputPort, undoCommand)
                        End If
                    End If
                Next
                Me.DocumentController.AddUndoCommand(undoCommand)
            Finally
                Me.DocumentController.FinishBatchUpdate()
            End Try
        End Sub

        ''' <summary>
        ''' Needs exactly one selected object, which must be a Shape, and a last press of the left
        ''' button; a right-button double click is ignored.
        ''' </summary>
        Private Sub editor_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles editor.DoubleClick
            If Me.m_DocumentController.SelectedObjects.Length = 1 AndAlso
                TypeOf Me.m_DocumentController.SelectedObjects(0) Is Shape AndAlso
                Me.m_LastButtonClicked = MouseButtons.Left Then
                Me.m_DocumentController.HandleDoubleClickOnShape(DirectCast(Me.m_DocumentController.SelectedObjects(0), Shape))
            End If

        End Sub

        ''' <summary>
        ''' The controller validates and creates each requested link. Cancel is set for every
        ''' failure, so the editor drops it. The composite is registered even when no link
        ''' succeeded.
        ''' </summary>
        Private Sub editor_LinkCreating(ByVal sender As Object, ByVal e As Braretix.Gpl.Graphics.Edit.Events.LinksCreatingEventArgs) Handles editor.LinkCreating
            Dim undoCommand As New CompositeCommand()
            For Each linkArgs In e.Links
                linkArgs.Cancel = Not Me.m_DocumentController.CreateLink(linkArgs.OutputPort, linkArgs.InputPort, undoCommand)
            Next
            Me.m_DocumentController.AddUndoCommand(undoCommand)
        End Sub

        ''' <summary>
        ''' Each property change in the batch becomes one ChangeShapeProperty, so the whole batch
        ''' undoes as a single step.
        ''' </summary>
        Private Sub editor_ObjectsPropertyChanged(ByVal sender As Object, ByVal e As Braretix.Gpl.Graphics.Edit.Events.ObjectsPropertyChangedEventArgs) Handles editor.ObjectsPropertyChanged
            Dim undoCommand As New CompositeCommand()
            For Each pArgs In e.EventList
                undoCommand.Commands.Add(New ChangeShapeProperty(pArgs))
            Next
            Me.m_DocumentController.AddUndoCommand(undoCommand)
        End Sub

        Private Sub editor_SelectedShapesChanged(ByVal sender As Object, ByVal e As Braretix.Gpl.Graphics.Edit.Events.SelectionChangedEventArgs) Handles editor.SelectedShapesChanged
            ' Skipped while this form is itself setting the editor selection from the controller.
            If Not Me.m_ManualUpdate Then
                Me.EditSelectedShapesProperties()
            End If
        End Sub
        ''' <summary>
        ''' Maps each selected graphical link to its model link and replaces the controller's link
        ''' selection entirely.
        ''' </summary>
        Private Sub editor_SelectedLinksChanged(ByVal sender As Object, ByVal e As Braretix.Gpl.Graphics.Edit.Events.SelectionChangedEventArgs) Handles editor.SelectedLinksChanged
            Dim selLinks As IList(Of Link) = New List(Of Link)()

            For Each selLink In Me.editor.SelectedLinks.ToArray()
                selLinks.Add(selLink.LogicLink)
            Next

            Me.m_DocumentController.SelectedLinks = selLinks.ToArray()
        End Sub

        ''' <summary>
        ''' Builds the controller selection from the editor. It uses each shape's logic object when
        ''' one exists and the graphical shape otherwise. An empty selection falls back to the
        ''' controller itself, as in Load. The flag keeps SelectedObjectsChanged from rebuilding the
        ''' editor selection it came from.
        ''' </summary>
        Private Sub EditSelectedShapesProperties()
            Dim obj As New ArrayList()
            For Each selShape In Me.editor.SelectedShapes.ToArray()
                If selShape.LogicObject IsNot Nothing Then
                    obj.Add(selShape.LogicObject)
                Else
                    obj.Add(selShape)
                End If
            Next
            If obj.Count = 0 Then obj.Add(Me.m_DocumentController)
            Me.m_ManualUpdate = True
            Me.m_DocumentController.SelectedObjects = obj.ToArray()
            Me.m_ManualUpdate = False
        End Sub

        ''' <summary>
        ''' Ignored while the view is locked. The paste origin is the smallest X and the smallest Y,
        ''' taken separately. For example, copies at (40,100) and (10,200) paste from (10,100).
        ''' Entries with no object are skipped; if every entry is skipped, both coordinates stay at
        ''' Integer.MaxValue.
        ''' </summary>
        Private Sub editor_ShapeCopy(ByVal sender As Object, ByVal e As Braretix.Gpl.Graphics.Edit.Events.ShapeCopyCollectionEventArgs) Handles editor.ShapeCopy
            If Not Me.Locked Then
                Me.m_DocumentController.BeginBatchUpdate()
                Dim cmd = New CompositeCommand()

                Dim x = Integer.MaxValue
                Dim y = Integer.MaxValue
                Dim objects As List(Of IGraphicalObject) = New List(Of IGraphicalObject)
                For Each copyInfo As Braretix.Gpl.Graphics.Shapes.ShapeCopyInfo In e.ShapeCopyCollection
                    If Not copyInfo.Object Is Nothing Then

                        If copyInfo.Location.X < x Then
                            x = copyInfo.Location.X
                        End If
                        If copyInfo.Location.Y < y Then
                            y = copyInfo.Location.Y
                        End If

                        objects.Add(copyInfo.Object)
                    End If
                Next
                Try
                    ' One auto-increment mode is turned into three separate flags for the snippet
                    ' insertion through AutoIncrementModeHelper.
                    Dim autoIncrementMode = Me.m_DocumentController.Application.AutoIncrementMode
                    Dim placeholder As CodeSnippetPlaceHolder = CodeSnippetPlaceHolder.BuildFromObjects(objects, Me.m_DocumentController.Application.DevicePlatform)

                    placeholder.AddCodeSnippetInDrawingDocument("Copy", Me.m_DocumentController.Document, New Point(x, y), AutoIncrementModeHelper.AllowsAutoIncrement(autoIncrementMode), True,
                                                                True, Nothing,
                                                                AutoIncrementModeHelper.AllowsAutoIncrementToPreconfiguredResources(autoIncrementMode),
                                                                AutoIncrementModeHelper.PrefersPreconfiguredResources(autoIncrementMode))

                    ' The inserted snippet objects become the new selection.
                    Me.m_DocumentController.SelectedObjects = placeholder.Snippet.ToArray()
                    If cmd.Commands.Count > 0 Then
                        Me.m_DocumentController.AddUndoCommand(cmd)
                    End If
                Catch ex As Exception
                    ' Errors are logged, not rethrown; the Finally block pairs FinishBatchUpdate
                    ' with the BeginBatchUpdate above.
                    ErrorManager.LogError(ex)
                Finally
                    Me.m_DocumentController.FinishBatchUpdate()
                End Try
            End If
        End Sub

        Private Sub editor_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles editor.MouseWheel
            If My.Computer.Keyboard.CtrlKeyDown Then
                ' One wheel notch reports a Delta of 120 and changes zoom by 25. For example, a
                ' Delta of -240 lowers zoom by 50. Without Ctrl the wheel is left to the editor.
                Me.m_DocumentController.Zoom += e.Delta / 120.0 * 25
            End If
        End Sub

        Private Sub editor_SelectMasterChanged(ByVal sender As Object, ByVal e As Braretix.Gpl.Graphics.Edit.Events.SelectMasterChangedEventArgs) Handles editor.SelectedMasterChanged
            ' Only a non-Nothing master is passed on; clearing the master in the editor leaves the
            ' controller's previous value in place.
            If e.NewValue IsNot Nothing Then
                Me.m_DocumentController.SelectedMasterShape = DirectCast(e.NewValue.LogicObject, IGraphicalObject)
            End If
        End Sub

        Private Sub editor_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles editor.MouseUp
            ' Clears the flag that MouseDown sets, so typing works again once the button is
            ' released.
            m_DisabledKeyDownAction = False
        End Sub

        Private Sub editor_KeyPress(sender As Object, e As KeyPressEventArgs) Handles editor.KeyPress
            ' While a mouse button is held down, typed characters are ignored. Otherwise a
            ' printable character starts editing the current selection with that character and
            ' brings the property editor into view.
            If Not m_DisabledKeyDownAction Then

                If Char.IsControl(e.KeyChar) = False Then
                    'e.KeyChar is not a control key.
                    Me.m_DocumentController.Application.PropertyEditor.EditCurrentSelection(e.KeyChar.ToString())
                    Me.m_DocumentController.Application.ShowDockedControl(Me.m_DocumentController.Application.PropertyEditor)
                End If
            End If

        End Sub

        Private Sub editor_GotFocus(sender As Object, e As EventArgs) Handles editor.GotFocus
            ' Syncs the controller selection from the editor every time the editor gains focus.
            Me.EditSelectedShapesProperties()
        End Sub

        Private Sub editor_MouseDown(sender As Object, e As MouseEventArgs) Handles editor.MouseDown
            ' Records the button for the DoubleClick check and blocks KeyPress editing until
            ' MouseUp.
            m_LastButtonClicked = e.Button
            m_DisabledKeyDownAction = True
            If e.Button = MouseButtons.Right Then
                m_LastCursorPositionBeforeRightClick = Cursor.Position
            End If
        End Sub

        Private Sub editor_PageLoaded(sender As Object, e As EventArgs) Handles editor.PageLoaded

            If Me.DocumentController.Application.DebugActive Then

                ' Pushes the document to the debugger on a thread-pool task, so the UI thread does
                ' not wait; the task is not awaited, and its failures are not observed here.
                System.Threading.Tasks.Task.Run(Sub() Me.DocumentController.Application.DevicePlatform.Debugger.UpdateDocument(Me.DocumentController.Document))
            End If
            m_PageLoaded = True
        End Sub

#End Region

#Region " Document Controller Event Handlers "

        ''' <summary>
        ''' Ends the editor update that BatchUpdateStarted began through BeginUpdate below.
        ''' </summary>
        Private Sub m_DocumentController_BatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs) Handles m_DocumentController.BatchUpdateFinished
            Me.editor.EndUpdate()
        End Sub

        Private Sub m_DocumentController_BatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs) Handles m_DocumentController.BatchUpdateStarted
            Me.editor.BeginUpdate()
        End Sub

        ''' <summary>
        ''' Monitor blocks downstream of the output receive the value directly. Any other downstream
        ''' block makes the value appear on the output itself. For example, one link to a Monitor
        ''' and one to another block do both. An output with no links shows nothing.
        ''' </summary>
        Private Sub m_DocumentController_OutputValueReceived(sender As Object, e As OutputValueReceivedEventArgs) Handles m_DocumentController.OutputValueReceived
            Me.editor.DisplayFarDebugValues = My.Settings.DisplayDebugValuesOnInputs
            Dim displayOutputValue As Boolean
            For Each outLink In e.Output.GetOutgoingLinks()
                If TypeOf (outLink.ToPort.Block) Is Monitor Then
                    DirectCast(outLink.ToPort.Block, Monitor).SetMonitoredValue(e.NumericValue, e.FormattedValue)
                Else
                    displayOutputValue = True
                End If
            Next
            If displayOutputValue Then
                Me.editor.ShowValue(e.Output, e.NumericValue, e.FormattedValue)
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the editor selection from the controller's objects. A shape matches when its
        ''' LogicObject is the selected Shape, or when it is a SinglePort whose LogicPort is the
        ''' selected ExportedPort. Exit For leaves only the inner loop, so each graphical shape is
        ''' added at most once. Link selection is cleared here and not refilled.
        ''' </summary>
        Private Sub m_DocumentController_SelectedObjectsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_DocumentController.SelectedObjectsChanged
            If Not Me.m_ManualUpdate Then
                Me.m_ManualUpdate = True
                ' finished is True when the editor is not ready to draw; in that case BeginUpdate
                ' and EndUpdate are skipped.
                Dim finished = Not Me.editor.IsReadyToDraw()
                If Not finished Then
                    Me.editor.BeginUpdate()
                End If
                Me.editor.SelectedShapes.Clear()
                Me.editor.SelectedLinks.Clear()
                For Each graphShape In Me.editor.Shapes
                    For Each selObject In Me.m_DocumentController.SelectedObjects

                        If TypeOf (selObject) Is Shape Then
                            Dim selShape = DirectCast(selObject, Shape)
                            If graphShape.LogicObject Is selShape Then
                                Me.editor.SelectedShapes.Add(graphShape)
                                Exit For
                            End If
                        ElseIf TypeOf (selObject) Is ExportedPort AndAlso
                            (TypeOf graphShape Is Braretix.Gpl.Graphics.Shapes.Blocks.SinglePort) AndAlso CType(graphShape, Braretix.Gpl.Graphics.Shapes.Blocks.SinglePort).LogicPort Is selObject Then
                            Me.editor.SelectedShapes.Add(graphShape)
                            Exit For
                        End If
                    Next
                Next
                If Not finished Then
                    Me.editor.EndUpdate()
                End If
                Me.m_ManualUpdate = False
            End If
        End Sub

        Private Sub m_DocumentController_ZoomChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_DocumentController.ZoomChanged
            ' Copies the controller zoom into the editor unless this form set it; ZoomToRectangle
            ' raises the flag when it copies the editor zoom back.
            If Not Me.m_ManualUpdate Then
                Me.m_ManualUpdate = True
                Me.editor.Zoom = CInt(Me.m_DocumentController.Zoom)
                Me.m_ManualUpdate = False
            End If
        End Sub

        Private Sub OnDocumentNameChanged(ByVal sender As Object, ByVal e As Braretix.Gpl.Model.PropertyChangedEventArgs)
            ' Shape documents show their NamePath; other documents show their Name. Show uses the
            ' same rule.
            If TypeOf (Me.m_DocumentController.Document) Is Shape Then
                Me.Text = DirectCast(Me.m_DocumentController.Document, Shape).NamePath
            Else
                Me.Text = Me.m_DocumentController.Document.Name
            End If
        End Sub

#End Region

#Region " Document Interface "

        Private Sub IDocumentView_UpdateView() Implements IDocumentView.UpdateView
            ' Only ends the editor update; no matching BeginUpdate is made here.
            Me.editor.EndUpdate()
        End Sub

        Private Sub IDocumentView_SetMdiParent(ByVal parent As System.Windows.Forms.Form) Implements IDocumentView.SetMdiParent
            Me.MdiParent = parent
        End Sub

        ''' <summary>
        ''' Sets the title and the context menu, shows and activates the form, then focuses the
        ''' editor.
        ''' </summary>
        Private Sub IDocumentView_Show() Implements IDocumentView.Show
            If TypeOf Me.m_DocumentController.Document Is Shape Then
                Me.Text = DirectCast(Me.m_DocumentController.Document, Shape).NamePath
            Else
                Me.Text = Me.m_DocumentController.Document.Name
            End If
            m_DocumentController.Application.SetContextMenu(editor, Forms.MainContextMenu.Drawing)
            Me.Show()
            Me.Activate()
            Me.editor.Visible = True
            Me.editor.Focus()

            ' Before the page has loaded, editor_PageLoaded pushes the document to the debugger,
            ' so Show does it only once the page is loaded.
            If m_PageLoaded AndAlso Me.DocumentController.Application.DebugActive Then
                System.Threading.Tasks.Task.Run(Sub() Me.DocumentController.Application.DevicePlatform.Debugger.UpdateDocument(Me.DocumentController.Document))
            End If
        End Sub

        Private Sub IDocumentView_Close() Implements IDocumentView.Close
            Me.Close()
        End Sub

        Private Sub IDrawingDocumentView_DrawToBitmap(ByVal bitmap As System.Drawing.Bitmap, ByVal targetBounds As System.Drawing.Rectangle) Implements IDrawingDocumentView.DrawToBitmap
            Me.editor.DrawToBitmap(bitmap, targetBounds)
        End Sub

        Private Sub Lock() Implements IDrawingDocumentView.Lock
            ' Locking blocks both editing and drag-and-drop; Unlock restores both.
            Me.editor.LockType = EditorLockType.LockAll
            Me.editor.AllowDrop = False
            Me.m_Locked = True
        End Sub

        Private Sub Unlock() Implements IDrawingDocumentView.Unlock
            Me.editor.LockType = EditorLockType.NoLock
            Me.editor.AllowDrop = True
            Me.m_Locked = False
        End Sub
        Private Function IDrawingDocumentView_GetSelectedLinks() As List(Of Braretix.Gpl.Model.Shapes.Blocks.Link) Implements IDrawingDocumentView.GetSelectedLinks
            ' Returns a new list on each call, mapped from the editor's graphical links to their
            ' model links.
            Dim res As New List(Of Link)()
            For Each l In editor.SelectedLinks.ToArray()
                res.Add(l.LogicLink)
            Next
            Return res
        End Function
        Private Sub IDrawingDocumentView_ClearDebugValues() Implements IDrawingDocumentView.ClearDebugValues
            Me.editor.ClearValues()
        End Sub

        Private Sub IDrawingDocumentView_RoundDebugValues(ByVal roundOn As Boolean) Implements IDrawingDocumentView.RoundDebugValues
            Me.editor.PrintRoundValue = roundOn
        End Sub

        Private Sub IDrawingDocumentView_SelectAll() Implements IDrawingDocumentView.SelectAll
            ' Suppresses the per-change selection sync while selecting everything, then syncs the
            ' controller once.
            Me.m_ManualUpdate = True
            Me.editor.SelectShapes(Braretix.Gpl.Graphics.Edit.Enums.Selects.All)
            Me.m_ManualUpdate = False
            Me.EditSelectedShapesProperties()
        End Sub

        Private Function IDrawingDocumentView_PointToClient(ByVal point As System.Drawing.Point) As System.Drawing.Point Implements IDrawingDocumentView.PointToClient
            Return Me.editor.ScreenToClient(point)
        End Function

        Private Sub IDrawingDocumentView_EnsureGraphicalObjectVisible(obj As IGraphicalObject, blink As Boolean) Implements IDrawingDocumentView.EnsureGraphicalObjectVisible
            ' Scrolls the object into view, then blinks it or makes it the only selected shape.
            ' Exported ports are found through the port lookup rather than the shape lookup.
            Me.editor.EnsureVisible(obj)
            If blink Then
                Me.editor.BlinkShape(obj)
            Else
                If TypeOf (obj) Is Braretix.Gpl.Model.Shapes.Blocks.ExportedPort Then
                    Me.editor.SelectedShapes.Clear()
                    Me.editor.SelectedShapes.Add(Me.editor.GetPortFromLogicalPort(obj))
                Else
                    Me.editor.SelectedShapes.Clear()
                    Me.editor.SelectedShapes.Add(Me.editor.GetShapeFromLogicalShape(obj))
                End If
            End If

        End Sub

        Private Sub IDocumentView_Print(ByVal document As System.Drawing.Printing.PrintDocument) Implements IDocumentView.Print
            Me.editor.Print(document)
        End Sub

        Private Sub IDrawingDocumentView_EnsureGraphicalObjectsVisible(items As List(Of IGraphicalObject), alwaysCenter As Boolean) Implements IDrawingDocumentView.EnsureGraphicalObjectsVisible
            Me.editor.EnsureVisible(items, alwaysCenter)
        End Sub


        Private Function IDrawingDocumentView_GetPortUnderMouse() As Braretix.Gpl.Model.Shapes.Blocks.IPort Implements IDrawingDocumentView.GetPortUnderMouse
            ' Converts the current mouse screen position to editor coordinates and returns the
            ' port at that point.
            Return Me.editor.GetPortAt(Me.editor.ScreenToClient(Control.MousePosition))
        End Function

        Private Sub IDrawingDocumentView_LinkPortToBlock(port As Braretix.Gpl.Model.Shapes.Blocks.IPort, newBlock As Braretix.Gpl.Model.Shapes.Blocks.Block, compositeCommand As Braretix.Gpl.Model.Commands.CompositeCommand) Implements IDrawingDocumentView.LinkPortToBlock

            Dim logicPort = Me.editor.GetPortFromLogicalPort(port)
            If Not (logicPort Is Nothing) Then
                Dim posX, posY As Integer
                Dim isInput As Boolean = False
                ' isInput is True when the given port receives data. That covers an exported input
                ' on an inner block, an exported output on this document itself, or any
                ' IInputPort.
                If TypeOf port Is ExportedPort Then
                    If TypeOf port Is ExportedInputPort AndAlso Not port.Block Is Me.m_DocumentController.Document Then
                        isInput = True
                    ElseIf TypeOf port Is ExportedOutputPort AndAlso port.Block Is Me.m_DocumentController.Document Then
                        isInput = True
                    End If
                ElseIf TypeOf port Is IInputPort Then
                    isInput = True
                End If

                Dim portBounds As Rectangle = logicPort.GetBounds()
                ' An input port puts the new block six grid cells to its left, less the block
                ' width; otherwise it goes six cells to the right. For example, a grid width of
                ' 10, a port Left of 200 and a block width of 40 give X = 100.
                posX = CInt(IIf(isInput, portBounds.Left - 6 * (Me.editor.GridSize.Width) - newBlock.Width, portBounds.Right + 6 * (Me.editor.GridSize.Width)))
                ' Single-input and single-output blocks align their top with the port; other
                ' blocks move up by twice the port height. For example, Top 300 and Height 8 give
                ' 284.
                posY = CInt(IIf(TypeOf newBlock Is ISingleInput Or TypeOf newBlock Is ISingleOutput, portBounds.Top, portBounds.Top - (portBounds.Height * 2)))

                newBlock.Location = New Point(posX, posY)

                Dim batchUpdate As Boolean
                ' When the caller passes a composite, the caller registers the undo step;
                ' otherwise this method creates the composite and registers it itself.
                If compositeCommand Is Nothing Then
                    compositeCommand = New CompositeCommand()
                Else
                    batchUpdate = True
                End If

                compositeCommand.Commands.Add(New AddShape(Me.m_DocumentController.Document, newBlock))


                ' A limited resource takes the first free index for its resource type; when none
                ' is left, the index is set to 0 and a warning is logged.
                If TypeOf (newBlock) Is Braretix.Gpl.Model.Shapes.Blocks.ILimitedResource Then
                    Dim limitedResource = DirectCast(newBlock, Braretix.Gpl.Model.Shapes.Blocks.ILimitedResource)
                    Try
                        limitedResource.Index = Me.DocumentController.Application.ProjectManager.Project.ResourceManager.GetFirstResourceIndex(limitedResource.ResourceType)
                    Catch ex As Braretix.Gpl.Model.Configuration.NoMoreResourceAvailableException
                        'leave the index on 1
                        limitedResource.Index = 0
                        ErrorManager.LogMessage("The number of the block '" & newBlock.Name & "' cannot be auto incremented since no more resources are available. The number has been kept to 1.", "Auto Increment Block Number", MessageSeverity.Warning)
                    End Try

                End If

                ' The link runs from the new block's first output to the port, or from the port to
                ' the new block's first input, so the block must have a port at index 0 on the
                ' side used.
                If Me.m_DocumentController.AddShape(newBlock) Then
                    If (isInput) Then
                        Me.m_DocumentController.CreateLink(DirectCast(newBlock.OutputPorts(0), IOutputPort), DirectCast(port, IInputPort), compositeCommand)
                    Else
                        Me.m_DocumentController.CreateLink(DirectCast(port, IOutputPort), DirectCast(newBlock.InputPorts(0), IInputPort), compositeCommand)
                    End If
                    If batchUpdate = False Then
                        Me.m_DocumentController.AddUndoCommand(compositeCommand)
                    End If

                    ' The new block is added to the existing editor selection without clearing it.
                    Me.editor.SelectedShapes.Add(Me.editor.GetShapeFromLogicalShape(newBlock))
                End If
            End If
        End Sub

        Private Sub IDrawingDocumentView_ZoomToRectangle(ByVal rect As System.Drawing.Rectangle, ByVal fitType As WindowFitType) Implements IDrawingDocumentView.ZoomToRectangle
            ' Fits the editor to the region, then copies the resulting zoom into the controller.
            ' The raised flag stops ZoomChanged from writing that zoom back to the editor.
            Me.editor.FitWindowToLogicRegion(rect, fitType)
            Me.m_ManualUpdate = True
            Me.m_DocumentController.Zoom = Me.editor.Zoom
            Me.m_ManualUpdate = False
        End Sub

        Private Function IDocumentView_ContainsPoint(ByVal screenPoint As System.Drawing.Point) As Boolean Implements IDocumentView.ContainsPoint
            ' Converts the screen point with the editor's PointToClient and tests the result
            ' against the editor's Bounds.
            Return Me.editor.Bounds.Contains(Me.editor.PointToClient(screenPoint))
        End Function
        ''' <summary>
        ''' Returns an image of the current selection in the view.
        ''' </summary>
        Protected Function IDrawingDocumentView_GetImageFromSelection() As System.Drawing.Image Implements IDrawingDocumentView.GetImageFromSelection
            Return Me.editor.GetImageFromSelection()
        End Function
        ''' <summary>
        ''' Returns the screen bounds of the given object in the view.
        ''' </summary>
        Protected Function IDrawingDocumentView_GetGraphicalObjectScreenBounds(ByVal obj As Object) As System.Drawing.Rectangle Implements IDrawingDocumentView.GetGraphicalObjectScreenBounds
            ' An object that is neither an IPort nor a Shape leaves an empty rectangle. Both
            ' corners are converted to screen coordinates separately, so width and height are
            ' measured in screen space.
            Dim logicshapeBounds As Rectangle
            If TypeOf obj Is IPort Then
                logicshapeBounds = Me.editor.GetPortFromLogicalPort(DirectCast(obj, IPort)).GetBounds()

            ElseIf TypeOf obj Is Shape Then
                logicshapeBounds = Me.editor.GetShapeFromLogicalShape(DirectCast(obj, Shape)).GetBounds()
            End If
            Dim p1 = Me.editor.ClientToScreen(logicshapeBounds.Location)
            Dim p2 = Me.editor.ClientToScreen(New Point(logicshapeBounds.Right, logicshapeBounds.Bottom))
            Return (New Rectangle(p1.X, p1.Y, p2.X - p1.X, p2.Y - p1.Y))
        End Function
        Private Sub IDrawingDocumentView_SetThumbnailVisible(ByVal visible As Boolean) Implements IDrawingDocumentView.SetThumbnailVisible
            ' Only toggles visibility; the thumbnail's position is set once in Load.
            Me.ThumbnailBox1.Visible = visible
        End Sub

        Private Sub IDrawingDocumentView_SetGrilinesVisible(ByVal visible As Boolean) Implements IDrawingDocumentView.SetGrilinesVisible
            Me.editor.GridVisible = visible
        End Sub
#End Region

        Public Sub AutoLinkSelectedBlocks() Implements IDrawingDocumentView.AutoLinkSelectedBlocks
            ' Link generation is carried out entirely by the editor's own method for the selected
            ' blocks.
            editor.AutoLinksGenerationForSelectedBlocks()
        End Sub


    End Class

End Namespace
