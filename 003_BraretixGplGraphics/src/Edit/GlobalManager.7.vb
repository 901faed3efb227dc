' Turns mouse, wheel and key input on the graph editor control into editing gestures, and keeps
' the graphic shapes in step with shapes added to or removed from the document. A mouse down picks
' a MouseActions value with GetMouseActionType, narrows it by the lock flags in
' GetAdjustedMouseAction, and prepares a move, rubber-band select, link, relink or resize. Mouse
' moves then draw that action's preview, or scroll when the pointer leaves the image. Mouse up
' commits the action and sets MouseAction back to No. MouseAction, m_IsMouseDown, m_MouseMove and
' MousePoints carry state between these handlers, and IsManual is True only while a down or up is
' being handled.
Imports Braretix.Gpl.Graphics.Edit.Edit
Imports Braretix.Gpl.Serialization

Imports Braretix.Gpl.Graphics.Shapes.BlockShapes
Imports Braretix.Gpl.Graphics.Shapes.Links
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Edit.Links
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Graphics.Edit.Mouse
Imports Braretix.Gpl.Graphics.Edit.Links.Regions
Imports Braretix.Gpl.Graphics.Edit.Images
Imports Braretix.Gpl.Graphics.Edit.Events
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Links
Imports System.Drawing.Drawing2D
Imports Shape = Braretix.Gpl.Graphics.Shapes.Shape
Imports InputPort = Braretix.Gpl.Graphics.Shapes.Ports.InputPort
Imports Link = Braretix.Gpl.Graphics.Shapes.Ports.Link
Imports OutputPort = Braretix.Gpl.Graphics.Shapes.Ports.OutputPort
Imports Port = Braretix.Gpl.Graphics.Shapes.Ports.Port
Imports LinkCreatingEventArgs = Braretix.Gpl.Graphics.Edit.Events.LinkCreatingEventArgs

Namespace Edit
Partial Public Class GlobalManager
    Implements IDisposable


    ''' <summary>
    ''' A left press chooses and prepares a gesture. A right press changes the selection, refreshes
    ''' the window and ends with no gesture running. In read-only mode only the mouse state is
    ''' recorded and MouseDown is raised.
    ''' </summary>
    Private Sub EditorMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        m_IsMouseDown = True
        m_Updating = False
        ImageManager.StopBlink()
        PrintMouseDownInfo(e)
        MousePoints(Points.MouseDown) = New System.Drawing.Point(e.X, e.Y)
        MousePoints.ResetPoints(e)
        AutoLinkManager.ResetMovingPortCollections()
        ' Keeping the last event lets the L key and CancelMouseIcon reuse the pointer's button,
        ' clicks and delta later.
        m_MouseMove = e

        If m_IsReadOnly Then
        Else

            ' Focus is taken so that the Delete, Escape, F5 and L keys reach EditorKeyDown. The
            ' first press also refreshes the whole printing region once.
            If m_GraphEditor.Focused = False Then m_GraphEditor.Focus()
            If GraphicsInitialized = False Then
                Refresh(GetLogicPrintingRegion(), Nothing)
                GraphicsInitialized = True
            End If

            IsManual = True



            Dim resultTouchedObject As Object = GetTouchedObject(e)

            m_ShapeTouched = Nothing
            m_LinkTouched = Nothing

            ' Button is a flag value, so a press with both buttons runs this branch and the
            ' right-button branch below.
            If e.Button And System.Windows.Forms.MouseButtons.Left Then
                Dim action As ActionDialog = GetMouseActionType(e, resultTouchedObject)

                MouseAction = action.Index
                ' m_MouseDownRegion keeps the action as picked, because the lock adjustment below
                ' may still change MouseAction.
                m_MouseDownRegion = action.Index
                ' The clicked port is saved before the lock adjustment, so it is recorded even
                ' when the action is later narrowed to MoveItems or SelectItems.
                SaveClickedPort(m_MouseEventHolder.Object)

                If action.IsRefresh Then
                    Dim r2 As RectangleF = GetLogicPrintingRegion()
                    ' The region comes from the logic printing rectangle at the current zoom
                    ' Percent, and Using disposes it after the refresh.
                    Using region As Region = action.GetRegions(r2.Location, Percent, r2)
                        Refresh(region, Nothing)
                    End Using
                End If
                MouseAction = GetAdjustedMouseAction(MouseAction)

                If Logger.IsDebugEnabled Then Logger.Debug("Mouse Down Invokes action {0}.", MouseAction.ToString())
                ' Resize actions have no case of their own and reach PrepareResize through
                ' IsResizing. No prepares nothing.
                Select Case MouseAction
                    Case MouseActions.MoveItems : m_ImageManager.PrepareMovingSelectedItems(e)
                    Case MouseActions.SelectItems : m_ImageManager.PrepareSelectingItems(e, m_MousePoints)
                    Case MouseActions.LinkInputPort, MouseActions.LinkOutputPort : PrepareLink(e)
                    Case MouseActions.RelinkInputPort, MouseActions.RelinkOutputPort : PrepareLink(e)
                    Case Else
                        If IsResizing(MouseAction) Then
                            PrepareResize(e)
                        End If
                End Select
            End If

            If e.Button And MouseButtons.Right Then
                Select Case MouseAction
                    Case MouseActions.SelectItems : SelectItemsByRectangle(m_MousePoints.GetMouseRectangle(e))
                    Case Else

                        ' Clicking an item that is already selected, or clicking empty space,
                        ' leaves the selection as it is here. Empty space is handled after this
                        ' block.
                        If resultTouchedObject Is Nothing OrElse resultTouchedObject.Selected Then
                        Else
                            If TypeOf resultTouchedObject Is Shape Then
                                ' With Shift or Ctrl held, the touched shape is added to the
                                ' selection. Otherwise it replaces the selection.
                                If My.Computer.Keyboard.ShiftKeyDown OrElse My.Computer.Keyboard.CtrlKeyDown Then

                                    m_RegionManager.AddSelection(m_SelectedShapes, CType(resultTouchedObject, Shape))
                                Else
                                    m_RegionManager.ExchangeSelection(m_SelectedShapes, CType(resultTouchedObject, Shape))
                                End If
                            ElseIf TypeOf resultTouchedObject Is Link Then
                                ' Manual is set to True only when there were selected links to
                                ' clear, and it is set back to False once the touched link is
                                ' added.
                                m_SelectedLinks.Manual = m_SelectedLinks.Count > 0
                                m_SelectedLinks.ClearItems()
                                m_SelectedLinks.Add(CType(resultTouchedObject, Link))
                                m_SelectedLinks.Manual = False
                            End If
                        End If
                End Select
                ' A right press on empty space clears both the shape and the link selections.
                If resultTouchedObject Is Nothing Then
                    m_SelectedLinks.Manual = True
                    m_SelectedShapes.Clear()
                    m_SelectedLinks.ClearItems()
                    m_SelectedLinks.Manual = False
                End If
                Refresh(PointManager.GetLogicWindowRectangle(), Nothing)
                ' Resetting MouseAction means a right press never leaves a gesture running for the
                ' following moves and mouse up.
                MouseAction = MouseActions.No

            End If

        End If
        IsManual = False
        RaiseEvent MouseDown(Me, e)

    End Sub

    ''' <summary>
    ''' Sets m_MouseEventHolder.Object to the far end of the dragged link, so its output port when
    ''' the grabbed port is an input port, and the reverse. The CType cast needs Object to be a Link
    ''' at that point. The links to move are the grabbed port's selected links, or all of its links
    ''' when none is selected. For example, a port with three links and one selected relinks only
    ''' that one, and with none selected it relinks all three. Each chosen link is then selected,
    ''' brought to the front and added to results.Links.
    ''' </summary>
    Private Sub PrepareRelink(ByVal e As System.Windows.Forms.MouseEventArgs, ByRef results As ActionDialog)
        If TypeOf m_MouseEventHolder.Port Is InputPort Then
            m_MouseEventHolder.Object = CType(m_MouseEventHolder.Object, Link).OutputPort

        ElseIf TypeOf m_MouseEventHolder.Port Is OutputPort Then
            m_MouseEventHolder.Object = CType(m_MouseEventHolder.Object, Link).InputPort
        End If
        RelinkItems.Clear()
        For Each l As Link In m_MouseEventHolder.Port.Links
            If l.Selected Then
                RelinkItems.Add(l)
            End If
        Next
        If RelinkItems.Count = 0 Then
            For Each l As Link In m_MouseEventHolder.Port.Links
                RelinkItems.Add(l)
            Next
        End If
        SaveSelectedLinks(results, Nothing, True)

        m_SelectedLinks.Manual = True
        For Each l As Link In RelinkItems
            m_SelectedLinks.Add(l)
            m_Links.BringToFront(l)
            results.Links.Add(l)
        Next
        m_SelectedLinks.Manual = False
    End Sub

    ''' <summary>
    ''' Maps each action once by the lock flags. LockLinkCreation turns link actions into MoveItems
    ''' and relink actions into SelectItems. LockShapeMove turns MoveItems into SelectItems, and
    ''' LockShapeResize turns any resize into No. A link action that became MoveItems is not checked
    ''' again against LockShapeMove.
    ''' </summary>
    Private Function GetAdjustedMouseAction(ByVal index As MouseActions) As MouseActions

        If m_LockType <> EditorLockType.NoLock Then
            Select Case index
                Case MouseActions.LinkInputPort, MouseActions.LinkOutputPort
                    index = CType(If((m_LockType And EditorLockType.LockLinkCreation) > 0, MouseActions.MoveItems, index), MouseActions)
                Case MouseActions.MoveItems
                    index = CType(If((m_LockType And EditorLockType.LockShapeMove) > 0, MouseActions.SelectItems, index), MouseActions)

                Case MouseActions.RelinkInputPort, MouseActions.RelinkOutputPort
                    index = CType(If((m_LockType And EditorLockType.LockLinkCreation) > 0, MouseActions.SelectItems, index), MouseActions)
                Case Else
                    If IsResizing(index) Then
                        index = CType(If((m_LockType And EditorLockType.LockShapeResize) > 0, MouseActions.No, index), MouseActions)
                    End If
            End Select

        End If
        Return index
    End Function

    ''' <summary>
    ''' Runs only when debug logging is enabled. Any exception raised while building the message is
    ''' logged and swallowed, so logging cannot break the mouse-down handling.
    ''' </summary>
    Private Sub PrintMouseDownInfo(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Logger.IsDebugEnabled Then
            Try
                Dim logicPoint As Point = PointManager.GetLogicPointFromMouseEvent(e)
                Logger.Debug(String.Format("MouseDown at  index {3} and logic Point: {0} from window point {1} and virtual point {2}",
                            logicPoint.ToString, New Point(e.X, e.Y).ToString,
                            (PointManager.GetScrollPoint + New Point(e.X, e.Y)).ToString, Fields.GetIndexPoint(logicPoint)))
            Catch ex As Exception
                Logger.Debug("While writing the mouse down point", ex)

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the given shape or link exists and is selected. The shape is checked
    ''' first, and either argument may be Nothing.
    ''' </summary>
    Private Function IsRefresh(ByVal shape As Shape, ByVal link As Link) As Boolean
        If shape IsNot Nothing AndAlso shape.Selected Then
            Return True
        ElseIf link IsNot Nothing AndAlso link.Selected Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub m_GraphEditor_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GraphEditor.MouseLeave
        UpdateGraphicsInCaseMouseUpFailed()
    End Sub

    ''' <summary>
    ''' Covers the case where the button was released outside the control. A gesture still running,
    ''' or the pressed flag still set, is cleared and the editor image is redrawn.
    ''' </summary>
    Private Sub UpdateGraphicsInCaseMouseUpFailed()
        If MouseAction.Equals(MouseActions.No) = False OrElse m_IsMouseDown Then
            m_IsMouseDown = False
            RedrawGraphEditorImage()
            MouseAction = MouseActions.No
        End If

    End Sub

    Private Sub GraphEditor_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_GraphEditor.MouseMove
        ' Skips repeated move events at the same coordinates as the last stored event. The very
        ' first move, when m_MouseMove is Nothing, always passes.
        If m_MouseMove Is Nothing OrElse ((m_MouseMove.X.Equals(e.X) AndAlso m_MouseMove.Y.Equals(e.Y)) = False) Then
            EditorMouseMove(sender, e)
        End If

    End Sub

    ''' <summary>
    ''' Cancels a drag in progress before PointManager scrolls or zooms, so the drag preview does
    ''' not become out of step with the view.
    ''' </summary>
    Public Sub WheelOn(ByVal e As System.Windows.Forms.MouseEventArgs)
        If IsMouseDown Then
            CancelMouseMoveAction()
        End If
        PointManager.MouseWheel(Me, e)
    End Sub

    ''' <summary>
    ''' MoveBackground returns how far the view shifted, and an empty point means no scroll
    ''' happened. The current action's preview is rebuilt from DynamicMouseDown minus that shift.
    ''' For example, (100,80) minus (0,20) gives an event at (100,60). The Case Else branch is
    ''' reached only for resize actions, because NeedScroll lets only drag actions and resizes
    ''' through.
    ''' </summary>
    Private Sub WhenScroll(ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim s As Point = m_ImageManager.MoveBackground(e)
        If s.IsEmpty = False Then
            UpdateBaseImage()

            Dim l As Point = m_MousePoints(Points.DynamicMouseDown) - s
            Dim evt As New System.Windows.Forms.MouseEventArgs(e.Button, e.Clicks, l.X, l.Y, e.Delta)

            Select Case MouseAction
                Case MouseActions.MoveItems
                    m_ImageManager.UpdateBackgroundImage(evt)

                Case MouseActions.SelectItems
                    m_ImageManager.PrepareSelectingItems(evt, m_MousePoints)

                Case MouseActions.LinkInputPort, MouseActions.LinkOutputPort, MouseActions.RelinkInputPort,
                     MouseActions.RelinkOutputPort
                    PrepareLink(evt)
                Case Else
                    PrepareResize(evt)
            End Select
            RaiseEvent ImageRedrawn(Me, New RedrawEventArgs(True))

        End If

    End Sub


    Private Sub EditorMouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        m_MouseMove = e

        ' Pressing the left or right button does nothing here. Moving with no button held means
        ' the release was missed, so any stale gesture is cleared.
        If e.Button = Windows.Forms.MouseButtons.Left Or e.Button = MouseButtons.Right Then

        Else
            UpdateGraphicsInCaseMouseUpFailed()
        End If
        ' Scrolling is checked before the read-only test, and its redraw replaces the normal
        ' preview for this move.
        If NeedScroll(e) Then
            WhenScroll(e)
            Return
        End If

        If m_IsReadOnly Then
            Return
        End If

        Select Case MouseAction
            ' With no gesture running, the move only updates hover feedback for the region under
            ' the pointer.
            Case MouseActions.No : MouseAtRegion(e)

            ' Link previews get the horizontal distance from the drag start, scaled by zoom, and
            ' the bounds of the touched port.
            Case MouseActions.LinkInputPort, MouseActions.LinkOutputPort : m_ImageManager.DrawLink(e, HorizontalDistanceMoved(MousePoints(Points.DynamicMouseDown), e), m_TouchedPortBounds)
            Case MouseActions.SelectItems : m_ImageManager.DrawSelectedRectangle(e)
            Case MouseActions.MoveItems : m_ImageManager.DrawSelectedItems(e, My.Computer.Keyboard.CtrlKeyDown, AutoLinkManager.IsMovingPortSelected())

            Case MouseActions.RelinkInputPort : m_ImageManager.DrawLink(e, HorizontalDistanceMoved(MousePoints(Points.DynamicMouseDown), e), m_TouchedPortBounds)
            Case MouseActions.RelinkOutputPort : m_ImageManager.DrawMultipleLinks(e, HorizontalDistanceMoved(MousePoints(Points.DynamicMouseDown), e))

            Case Else
                If IsResizing(MouseAction) Then
                    m_ImageManager.DrawResizeImage(e, MouseAction, Me)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Builds link requests from the ports matched by topology. When the owner is an input port it
    ''' is the input side, otherwise the owner is the output side. Nothing happens when there are no
    ''' matches, and the links are created in one BeginUpdate/EndUpdate batch.
    ''' </summary>
    Public Sub AutoLinksGenerationForSelectedBlocks()

        Dim couplingItems As List(Of CouplingPortHolder(Of Port)) = AutoLinkManager.GetCouplingByTopology()
        If couplingItems Is Nothing OrElse couplingItems.Count = 0 Then
            Return
        End If


        Dim creatingLinkCollection As New List(Of LinkCreatingEventArgs)
        For Each l As CouplingPortHolder(Of Port) In couplingItems
            If TypeOf l.Owner Is InputPort Then
                creatingLinkCollection.Add(New LinkCreatingEventArgs(
                    CType(l.Owner.LogicPort, IInputPort), CType(l.Target.LogicPort, IOutputPort)))
            Else
                creatingLinkCollection.Add(New LinkCreatingEventArgs(
                    CType(l.Target.LogicPort, IInputPort), CType(l.Owner.LogicPort, IOutputPort)))
            End If
        Next
        If creatingLinkCollection.Count > 0 Then
            BeginUpdate()
            CreatingLinks(creatingLinkCollection)
            EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Runs after a move. When a moving port is selected, the input and output couplings gathered
    ''' during the drag become link requests, with the owner as the input side or output side
    ''' respectively. The collections are reset before the links are created, so the same couplings
    ''' are not used again.
    ''' </summary>
    Private Sub PortsLink()
        If AutoLinkManager.IsMovingPortSelected() Then

            Dim l As New List(Of LinkCreatingEventArgs)

            For Each couplingMouseMove As CouplingPortHolder(Of Port) In AutoLinkManager.MouseMoveInputPortCoupling
                l.Add(New LinkCreatingEventArgs(
                    CType(couplingMouseMove.Owner.LogicPort, IInputPort), CType(couplingMouseMove.Target.LogicPort, IOutputPort)))
            Next

            For Each couplingMouseMove As CouplingPortHolder(Of Port) In AutoLinkManager.MouseMoveOutputPortCoupling
                l.Add(New LinkCreatingEventArgs(
                    CType(couplingMouseMove.Target.LogicPort, IInputPort), CType(couplingMouseMove.Owner.LogicPort, IOutputPort)))
            Next
            AutoLinkManager.ResetMovingPortCollections()
            If l.Count > 0 Then
                BeginUpdate()
                CreatingLinks(l)
                EndUpdate()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Orders ports by the Y value of Location, top to bottom, through the default comparer. It has
    ''' the shape of a Comparison for use in a sort.
    ''' </summary>
    Private Function OnSortElementsByOffset(ByVal element1 As Port, ByVal element2 As Port) As Integer
        Return Collections.Comparer.Default.Compare(element1.Location.Y, element2.Location.Y)
    End Function

    ''' <summary>
    ''' True when any bit of the four resize flags is set in index. Each comparison with CType(True,
    ''' Boolean) simply tests its condition.
    ''' </summary>
    Private Function IsResizing(ByVal index As MouseActions) As Boolean
        If CType(True, Boolean) = (index And MouseActions.ResizeTopLeftRightAndBottonSide) > 0 _
        Then
            Return True
        ElseIf CType(True, Boolean) = (index And MouseActions.ResizeBottomSide) > 0 Then
            Return True
        ElseIf CType(True, Boolean) = (index And MouseActions.ResizeLeftSide) > 0 Then
            Return True
        ElseIf CType(True, Boolean) = (index And MouseActions.ResizeRightSide) > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Scrolling is needed only when the pointer is outside the image while a drag gesture or a
    ''' resize is running.
    ''' </summary>
    Private Function NeedScroll(ByRef e As System.Windows.Forms.MouseEventArgs) As Boolean
        If m_ImageManager.IsMouseOutside(e) = False Then
            Return False
        End If

        Select Case MouseAction
            Case MouseActions.LinkInputPort, MouseActions.LinkOutputPort, MouseActions.MoveItems,
                 MouseActions.SelectItems, MouseActions.RelinkInputPort, MouseActions.RelinkOutputPort
                Return True
            Case Else
                If IsResizing(MouseAction) Then
                    Return True
                Else
                    Return False
                End If
        End Select


    End Function

    Private Function HorizontalDistanceMoved(ByVal p As Point, ByVal e As System.Windows.Forms.MouseEventArgs) As Integer
        ' Divides the pixel distance by zoom and rounds it. For example, moving from X=100 to
        ' X=160 at m_Percent 1.5 gives 60 / 1.5 = 40.
        Return CInt(Math.Abs(e.X - p.X) / m_Percent)
    End Function

    Private Function IsMouseMoved(ByVal p As Point, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        ' Uses the larger of the X and Y offsets, with a six-pixel threshold. From (10,10), a
        ' release at (14,16) gives 6 and counts as a click, while (17,10) gives 7 and counts as a
        ' move.
        Return Math.Max(Math.Abs(e.X - p.X), Math.Abs(e.Y - p.Y)) > 6
    End Function


    Private Sub GraphEditor_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_GraphEditor.MouseUp
        If Logger.IsDebugEnabled Then Logger.Debug("Mouse is up with action {0} at point ({1}, {2}).", MouseAction.ToString, e.X, e.Y)
        EditorMouseUp(sender, e)
    End Sub

    Private Sub m_GraphEditor_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GraphEditor.LostFocus
        ' Clearing the pressed flag stops the L key from picking link candidates once the control
        ' no longer has focus.
        m_IsMouseDown = False
    End Sub

    ''' <summary>
    ''' Commits the current gesture. The Finally block always redraws if needed, disposes the drag
    ''' images, sets MouseAction to No, restores the cursor, clears IsManual and raises MouseUp.
    ''' Only after that is a captured exception thrown again.
    ''' </summary>
    Private Sub EditorMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim exp As Exception = Nothing
        If m_IsReadOnly = False Then
            ' Starts from m_IsRegionNeedUpdate, and a resize without real movement also sets it so
            ' that the preview gets cleared.
            Dim needRedrawScreen As Boolean = m_IsRegionNeedUpdate
            Try

                m_IsMouseDown = False

                Dim initialSelectingRectangle As System.Drawing.Rectangle = MousePoints.GetMouseRectangle(e)

                IsManual = True

                Cursor.Current = Cursors.WaitCursor
                Select Case MouseAction
                    Case MouseActions.LinkInputPort, MouseActions.LinkOutputPort, MouseActions.RelinkInputPort, MouseActions.RelinkOutputPort
                        AddLink(e, HorizontalDistanceMoved(MousePoints(Points.DynamicMouseDown), e))

                    Case MouseActions.SelectItems

                        ' A rectangle with a non-empty size selects by area. A zero-size rectangle
                        ' is treated as a plain click on the touched item.
                        If initialSelectingRectangle.Size.IsEmpty = False Then

                            SelectItemsByRectangle(Rectangle.Round(initialSelectingRectangle))
                        Else
                            TreatTouchedItemWithMouseUp(initialSelectingRectangle)
                        End If
                        RaiseEvent SelectedRegionChanged(Me, New SelectionRegionChangedEventArgs(initialSelectingRectangle, PointManager.GetLogicRectangleFromMouseEvent(initialSelectingRectangle)))
                    Case MouseActions.MoveItems
                        ' A release within six pixels of the press is a click, not a move. In both
                        ' cases PortsLink then creates any links gathered during the drag.
                        If IsMouseMoved(MousePoints(Points.MouseDown), e) = False Then
                            TreatTouchedItemWithMouseUp(MousePoints.GetMouseRectangle(e))
                        Else
                            MoveItems(MousePoints(Points.SnapUp), MousePoints(Points.DynamicMouseDown), e)
                        End If
                        PortsLink()
                        ResetLinkiMode()

                    Case MouseActions.No

                    Case Else
                        If IsResizing(MouseAction) Then
                            ' Resizing is measured from DynamicMouseDown. Below the threshold no
                            ' resize is applied and only the screen is redrawn.
                            If IsMouseMoved(MousePoints(Points.DynamicMouseDown), e) Then

                                ResizeItems(MousePoints(Points.DynamicMouseDown), e, MouseAction)
                            Else
                                needRedrawScreen = True
                            End If
                        End If

                End Select


            Catch ex As Exception
                exp = ex
            Finally

                If needRedrawScreen Then
                    RedrawGraphEditorImage()
                End If
                ImageManager.DisposeImagesWhenMouseUp()

                MouseAction = MouseActions.No

                Cursor.Current = Cursors.Default
                IsManual = False
                RaiseEvent MouseUp(Me, e)
            End Try
            If exp IsNot Nothing Then
                Throw exp
            End If
        Else
            ' In read-only mode nothing is committed. The pressed flag is cleared and MouseUp is
            ' still raised.
            m_IsMouseDown = False
            RaiseEvent MouseUp(Me, e)
        End If

    End Sub

    Private Sub GraphEditor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_GraphEditor.KeyDown
        EditorKeyDown(sender, e)
    End Sub

    ''' <summary>
    ''' Ignored while read-only or disposed. Delete and Escape cancel a running gesture, and F5
    ''' redraws the editor image.
    ''' </summary>
    Private Sub EditorKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If m_IsReadOnly OrElse Me.Disposed Then
            Return
        End If
        Select Case e.KeyCode
            Case Keys.Delete, Keys.Escape
                If MouseAction <> MouseActions.No Then
                    CancelMouseMoveAction()
                End If
            Case Keys.F5
                RedrawGraphEditorImage()
            Case Keys.L

                ' L picks link candidates at the last mouse position, but only while a button is
                ' held and Ctrl is not pressed.
                If m_IsMouseDown AndAlso e.Control = False Then
                    AutoLinkManager.SelectingLinkCandidates(m_MouseMove)
                End If

            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Resets the couplings gathered during the drag, ends the gesture, refreshes the window,
    ''' restores the hover cursor and disposes the drag images.
    ''' </summary>
    Public Sub CancelMouseMoveAction()
        AutoLinkManager.ResetMovingPortCollections()
        MouseAction = MouseActions.No
        Refresh(PointManager.GetLogicWindowRectangle(), Nothing)
        CancelMouseIcon()
        ImageManager.DisposeImagesWhenMouseUp()
    End Sub

    ''' <summary>
    ''' Builds an event at the cursor's current client position, reusing the last event's button,
    ''' clicks and delta, so the hover cursor matches where the pointer is now. It does nothing
    ''' before any mouse event has been seen.
    ''' </summary>
    Private Sub CancelMouseIcon()

        If m_MouseMove Is Nothing Then
            Return
        End If
        Dim p As Point = m_GraphEditor.PointToClient(System.Windows.Forms.Cursor.Position)
        MouseAtRegion(New System.Windows.Forms.MouseEventArgs(m_MouseMove.Button, m_MouseMove.Clicks, p.X, p.Y, m_MouseMove.Delta))
    End Sub

    Private Sub m_Document_ShapeAdded(ByVal sender As Object, ByVal e As Braretix.Gpl.Model.Shapes.ShapeEventArgs) Handles m_Document.ShapeAdded
        If m_IsReadOnly OrElse Me.Disposed Then
        Else
            ' New graphic shapes get their neighbour links set up. Blocks also have their links
            ' reloaded, and then the editor image is redrawn.
            AddShape(e.Shape).SetupNeighborship()
            If TypeOf e.Shape Is Block Then
                ReloadBlockLinks(CType(e.Shape, Block))
            End If

            RedrawGraphEditorImage()
        End If


    End Sub


    Private Sub m_Document_ShapeRemoved(ByVal sender As Object, ByVal e As Braretix.Gpl.Model.Shapes.ShapeEventArgs) Handles m_Document.ShapeRemoved
        If m_IsReadOnly OrElse Me.Disposed Then
        Else
            RemoveModelShape(e.Shape)
            ' The redraw after removing a shape is skipped while IsUpdating() is True.
            If IsUpdating() = False Then
                RedrawGraphEditorImage()
            End If
        End If

    End Sub
End Class
End Namespace
