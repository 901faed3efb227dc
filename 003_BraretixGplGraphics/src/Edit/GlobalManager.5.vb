' Implements the editor's interaction layer: building a drag-cursor image, rubber-band and
' command-driven selection, hit-testing the shape under the mouse before any link, arrow-key and
' mouse moves or copies, resizing, and sizing the scrollable workspace around the page. Mouse and
' keyboard input is converted to logic coordinates through m_PointManager and then applied to the
' shapes in m_Shapes and the selections in m_SelectedShapes and m_SelectedLinks. Changes to
' geometry are reported as one ObjectsPropertyChanged event per operation, carrying the before and
' after bounds of every shape touched, and then the affected area is repainted. Batch changes are
' bracketed by BeginUpdate/EndUpdate or by the m_Updating flag, and the touched shape or link is
' held in m_ShapeTouched/m_LinkTouched between mouse down and mouse up.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Edit.Events
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Graphics.Edit.Links
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Collections
Imports Enums = Braretix.Gpl.Graphics.Edit.Enums
Imports MouseEventArgs = System.Windows.Forms.MouseEventArgs
Imports Shape = Braretix.Gpl.Graphics.Shapes.Shape
Imports Block = Braretix.Gpl.Graphics.Shapes.Blocks.Block
Imports Link = Braretix.Gpl.Graphics.Shapes.Ports.Link

Namespace Edit
Partial Public Class GlobalManager
    Implements IDisposable

#Region "methods"

    ''' <summary>
    ''' Builds a drag cursor: a 70% opaque copy of value drawn at (16,16) on a canvas 64 pixels
    ''' larger in each direction, the description text below it and the arrow cursor at the top
    ''' left. For a 32x32 image the result is 96x96 with the text starting at (8,56). Any exception
    ''' is swallowed and whatever result holds at that point is returned, which is Nothing if the
    ''' failure came before the canvas was created; the caller owns the returned bitmap.
    ''' </summary>
    Public Function GetCursorSourceImage(value As Bitmap, description As String) As Bitmap
        Dim result As Bitmap = Nothing
        Try
            ' The faded copy is disposed at the end of the Using block; only result outlives it.
            Using imgTransparent As Bitmap = Images.ImageManager.ChangeImageOpacity(value, 0.7F)
                result = New Bitmap((imgTransparent.Width + 64), (imgTransparent.Height + 64))

                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(result)
                    g.DrawImage(imgTransparent, New Point(16, 16))
                    g.SmoothingMode = SmoothingMode.AntiAlias
                    g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
                    ' The text goes at y = 24 + value.Height, which is 8 pixels below the bottom
                    ' edge of the image drawn at y = 16; it uses this class's Font.
                    g.DrawString(description, Font, Brushes.Black, New Point(8, 24 + value.Height))
                    g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SystemDefault
                    ' The arrow is drawn last, so it sits on top of the image at the canvas
                    ' origin.
                    Cursors.Arrow.Draw(g, New Rectangle(Point.Empty, Cursors.Arrow.Size))
                End Using

            End Using
        Catch ex As Exception

        End Try
        Return result
    End Function

#Region "Add Shapes"

    ''' <summary>
    ''' Keeps m_Shapes free of duplicates; adding a shape that is already present does nothing.
    ''' </summary>
    Private Sub AddShape(shape As Shape)
        If Not m_Shapes.Contains(shape) Then
            m_Shapes.Add(shape)
        End If
    End Sub

#End Region

#Region "Draw selection rectangle"

    ''' <summary>
    ''' rect is in mouse coordinates; GetSelectedShapes and GetSelectedLinks convert it to logic
    ''' coordinates. Ctrl toggles the hits in and out of the selection, Shift adds them, and with
    ''' neither key the current selection is first recorded in action before the hits are unioned
    ''' in.
    ''' </summary>
    Private Sub SelectItemsByRectangle(rect As Rectangle)
        Dim action As ActionDialog = New ActionDialog(False)
        Dim selectedshapes As List(Of Shape) = GetSelectedShapes(rect)
        Dim selectedLinks As LinkDictionary = GetSelectedLinks(rect)
        For Each item In selectedshapes
            action.Shapes.Add(item)
        Next
        For Each link As Link In selectedLinks
            action.Links.Add(link)
        Next
        ' Manual stays True only while the link selection is being rewritten and is reset once
        ' both selections are updated.
        m_SelectedLinks.Manual = True

        ' When both Ctrl and Shift are held, Ctrl wins and the selection is toggled.
        If My.Computer.Keyboard.ShiftKeyDown OrElse My.Computer.Keyboard.CtrlKeyDown Then
            If My.Computer.Keyboard.CtrlKeyDown Then
                m_RegionManager.XorSelection(m_SelectedShapes, selectedshapes)
                m_RegionManager.XorSelection(m_SelectedLinks, selectedLinks)
            Else
                m_RegionManager.UnionSelection(m_SelectedShapes, selectedshapes)
                m_RegionManager.UnionSelection(m_SelectedLinks, selectedLinks)
            End If
        Else
            SaveSelectedObjects(action, Nothing, Nothing, True)
            m_RegionManager.UnionSelection(m_SelectedShapes, selectedshapes)
            m_RegionManager.UnionSelection(m_SelectedLinks, selectedLinks)
        End If
        m_SelectedLinks.Manual = False
        ' A rectangle pick leaves no single shape as the current SelectedShape.
        SelectedShape = Nothing
        ' When action asks for a refresh, only its regions are repainted. The mouse rectangle is
        ' widened by Percent on every side before conversion, e.g. (10,10,50,20) with Percent 1
        ' becomes (9,9,52,22).
        If action.IsRefresh Then
            Dim logicPrintingRegion As RectangleF = GetLogicPrintingRegion()

            Using region As Region = action.GetRegions(logicPrintingRegion.Location, Percent, PointManager.GetLogicRectanglefFromMouseEvent(New RectangleF(rect.X - Percent, rect.Y - Percent, rect.Width + 2 * Percent, rect.Height + 2 * Percent)), logicPrintingRegion)
                Refresh(region, Nothing)
            End Using
        Else
            ' Without a refresh request, the rectangle is redrawn one pixel wider and taller so
            ' its right and bottom edges are included.
            RedrawGraphEditorImage(New Rectangle(rect.Location, New Size(rect.Size.Width + 1, rect.Height + 1)))
        End If
        selectedLinks.Clear()
        selectedLinks = Nothing
        selectedshapes.Clear()
        selectedshapes = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Converts the mouse position to a logic point and hit-tests there.
    ''' </summary>
    Private Function GetTouchedObject(e As MouseEventArgs) As Object
        Return GetTouchedObject(m_PointManager.GetLogicPointFromMouseEvent(e))
    End Function

    ''' <summary>
    ''' Shapes take precedence over links, and the links are searched only when no shape is hit.
    ''' Returns Nothing when neither is hit.
    ''' </summary>
    Private Function GetTouchedObject(e As Point) As Object
        Dim result As Object
        Dim shape As Object = GetTouchedShape(e)

        If shape IsNot Nothing Then
            result = shape
        Else
            ' Clearing first means m_MouseTouchedLinks holds only the links found at this point.
            m_MouseTouchedLinks.Clear()
            result = GetTouchedLink(e, m_MouseTouchedLinks)
        End If
        Return result
    End Function

    Private Function GetTouchedShape(e As MouseEventArgs) As Shape
        ' This overload converts through the scroll point and then out of zoom, unlike the mouse
        ' overload of GetTouchedObject.
        Dim pointtoFind As Point = m_PointManager.GetPoint(m_PointManager.GetScrollPoint(e), PointConvertMode.FromZoom)
        Return GetTouchedShape(pointtoFind)
    End Function

    Private Function GetTouchedShape(e As Point) As Shape
        Dim result As Shape

        ' Searches from the end of m_Shapes, so the last entry under the point wins. The hit shape
        ' is moved to the front, which means hit-testing reorders m_Shapes.
        For index As Integer = (m_Shapes.Count - 1) To 0 Step -1
            Dim shape As Shape = m_Shapes(index)

            ' MouseAtRegion returns a flag set in Index; only the InSide bit counts as a hit.
            If (shape.MouseAtRegion(e).Index And MouseInShape.InSide) > 0 Then
                ' m_IsManual is True only for the duration of the BringToFront call.
                m_IsManual = True
                m_Shapes.BringToFront(shape)
                m_IsManual = False
                result = shape

                Return result
            End If
        Next

        result = Nothing
        Return result
    End Function

    Private Function GetSelectedShapes(rectRegion As Rectangle) As List(Of Shape)
        ' Returns a new list, in m_Shapes order, of every shape that intersects the logic-space
        ' rectangle; the list is empty when nothing intersects.
        Dim pointToFind As Rectangle = m_PointManager.GetLogicRectangleFromMouseEvent(rectRegion)
        Dim selectedShapes As List(Of Shape) = New List(Of Shape)()

        For Each objectShape As Shape In m_Shapes

            If objectShape.IntersectWith(pointToFind) Then
                selectedShapes.Add(objectShape)
            End If
        Next

        Return selectedShapes
    End Function

    ''' <summary>
    ''' Selects items according to specified criteria.
    ''' </summary>
    ''' <param name="index">The index.</param>
    Public Sub SelectShapes(index As Selects)
        BeginUpdate()

        Select Case index
            Case Selects.All

                m_SelectedShapes.Clear()

                For Each shape As Shape In m_Shapes
                    m_SelectedShapes.Add(shape)
                Next

            Case Selects.None
                m_SelectedShapes.Clear()
            Case Selects.Inverse
                ' Inverse collects the shapes whose Selected flag is false, then clears
                ' m_SelectedShapes and fills it with exactly those shapes.
                Dim tmpSelectedItems As List(Of Shape) = New List(Of Shape)()

                For Each shape As Shape In m_Shapes

                    If Not shape.Selected Then
                        tmpSelectedItems.Add(shape)
                    End If
                Next

                m_SelectedShapes.Clear()

                For Each shape As Shape In tmpSelectedItems
                    m_SelectedShapes.Add(shape)
                Next

                tmpSelectedItems.Clear()
        End Select

        SelectedShape = Nothing

        EndUpdate()
        ' Raised after EndUpdate with the final selection count, including when index matches no
        ' case and the selection is unchanged.
        RaiseEvent SelectedShapesChanged(Me, New SelectionChangedEventArgs(True, True, m_SelectedShapes.Count))
    End Sub

    ''' <summary>
    ''' On mouse up, a shape that was already selected when it was pressed is toggled out of the
    ''' selection if Shift or Ctrl is held. The previous selection is recorded in action first, and
    ''' the refresh happens even if that step throws. Otherwise the editor is fully redrawn when the
    ''' mouse rectangle has any width or height; Size.IsEmpty is true only when both are zero.
    ''' </summary>
    Private Sub TreatTouchedItemWithMouseUp(rectMouse As Rectangle)

        If (m_ShapeTouched IsNot Nothing) AndAlso m_ShapeTouchedSelected AndAlso (My.Computer.Keyboard.ShiftKeyDown OrElse My.Computer.Keyboard.CtrlKeyDown) Then
            Dim action As ActionDialog = New ActionDialog(False)

            Try
                SaveSelectedShapes(action, Nothing, False)

                m_SelectedShapes.Remove(m_ShapeTouched)
            Catch ex As Exception

            End Try

            Dim logicPrintingRegion As RectangleF = GetLogicPrintingRegion()

            Using region As Region = action.GetRegions(logicPrintingRegion.Location, Percent, logicPrintingRegion)
                Refresh(region, Nothing)
            End Using
        Else

            If Not rectMouse.Size.IsEmpty Then
                RedrawGraphEditorImage()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the hit in m_ShapeTouched or m_LinkTouched and clears the other. Returns True only
    ''' when nothing was touched. Any object that is not a Shape is cast to Link, so other types
    ''' throw InvalidCastException.
    ''' </summary>
    Private Function ResetTouchedObject(touchedShape As Object) As Boolean
        Dim result As Boolean
        m_ShapeTouched = Nothing
        m_LinkTouched = Nothing

        If touchedShape IsNot Nothing Then

            If TypeOf touchedShape Is Shape Then
                m_ShapeTouched = TryCast(touchedShape, Shape)
            Else
                m_LinkTouched = DirectCast(touchedShape, Link)
            End If
            result = False
        Else
            result = True
        End If
        Return result
    End Function

    Private Sub DeselectAll()
        m_SelectedLinks.ClearItems()
        m_SelectedShapes.Clear()
    End Sub

    ''' <summary>
    ''' A shape can become the master only when it is already selected and neither Ctrl nor Shift is
    ''' held.
    ''' </summary>
    Private Function IsMasterSettable(shape As Shape) As Boolean
        Return shape.Selected AndAlso Not My.Computer.Keyboard.CtrlKeyDown AndAlso Not My.Computer.Keyboard.ShiftKeyDown
    End Function

    ''' <summary>
    ''' Trigger a KeyDown event. 
    ''' </summary>
    ''' <param name="sender">Object sender. </param>
    ''' <param name="e">Keyboard arguments. </param>
    Friend Sub KeyDown(sender As Object, e As KeyEventArgs)
        ' Masking out the Control bit lets Ctrl+arrow reach the arrow case. A plain arrow with a
        ' selection moves the shapes one grid cell, unless LockShapeMove is set, in which case
        ' nothing happens. Ctrl+arrow, or an arrow with an empty selection, scrolls, and every
        ' other key is passed to MoveScrollbar with its full KeyData.
        Select Case e.KeyData And Not Keys.Control

            Case Keys.Left, Keys.Up, Keys.Right, Keys.Down
                MouseAction = MouseActions.No

                If (e.KeyData And Keys.Control) = 0 AndAlso m_SelectedShapes.Count > 0 Then

                    If (m_LockType And EditorLockType.LockShapeMove) = 0 Then
                        MoveSelectedShapes(e.KeyData)
                    End If
                Else
                    MoveScrollbar(e.KeyData)
                End If

            Case Else
                MoveScrollbar(e.KeyData)

        End Select
    End Sub

    Private Sub PrepareResize(e As MouseEventArgs)
        m_ImageManager.PrepareSelectingItems(e, MousePoints)
    End Sub

    ''' <summary>
    ''' With Ctrl held, the drag copies instead of moving. Each selected shape yields a
    ''' ShapeCopyInfo at its location plus the drag offset, using LogicPort for a SinglePort and
    ''' LogicObject for everything else. The selection is then cleared and the copying is left to
    ''' ShapeCopy handlers. Without Ctrl, every selected shape moves and a single event reports all
    ''' their old and new bounds.
    ''' </summary>
    Private Sub MoveItems(snapUpPoint As Point, pointDown As Point, e As MouseEventArgs)
        BeginUpdate()

        Dim points() As PointF = GetCoordinates(snapUpPoint, pointDown, e)

        If My.Computer.Keyboard.CtrlKeyDown Then
            ' The offset is the rounded release point minus the rounded press point, e.g.
            ' (30.6,5.2) and (10.4,5.6) give (31,5)-(10,6) = (21,-1).
            Dim coeff As Point = Point.Round(points(1)) - Point.Round(points(0))
            Dim listItems As PowerList(Of ShapeCopyInfo) = New PowerList(Of ShapeCopyInfo)()

            For Each shape As Shape In m_SelectedShapes
                Dim location As Point = shape.Location + coeff

                If TypeOf shape Is SinglePort Then
                    listItems.Add(New ShapeCopyInfo(DirectCast(DirectCast(shape, SinglePort).LogicPort, IGraphicalObject), location))
                Else
                    listItems.Add(New ShapeCopyInfo(shape.LogicObject, location))
                End If
            Next

            m_SelectedShapes.Clear()
            RaiseEvent ShapeCopy(Me, New ShapeCopyCollectionEventArgs(listItems))
        Else
            Dim eventArgs As ObjectsPropertyChangedEventArgs = New ObjectsPropertyChangedEventArgs("Bounds")
            Dim rect1 As Rectangle
            Dim rect2 As Rectangle

            For Each shape As Shape In m_SelectedShapes
                rect1 = shape.GetBounds()
                shape.Move(points(0), points(1), Me, True)
                rect2 = shape.GetBounds()
                ShapeChangedBound.Add(shape)
                eventArgs.EventList.Add(New Model.PropertyChangedEventArgs(shape.LogicObject, "Bounds", rect1, rect2))
            Next


            RaiseEvent ObjectsPropertyChanged(Me, eventArgs)
        End If

        EndUpdate()
    End Sub

    ''' <summary>
    ''' Returns {press, release} in logic coordinates. Each point is its snap offset added to
    ''' snapUppoint, minus the scroll remainder held in points(1), then converted out of zoom. For
    ''' example, a snapped release of (100,60) with a remainder of (4,2) becomes (96,58) before the
    ''' zoom conversion.
    ''' </summary>
    Private Function GetCoordinates(snapUppoint As Point, pointDown As Point, e As MouseEventArgs) As PointF()
        Dim points(1) As PointF
        points(0) = PointManager.GetSnapedPoint(snapUppoint, e) + snapUppoint
        points(1) = PointManager.GetScrollRemaiderPoint()
        points(0) = New PointF(points(0).X - points(1).X, points(0).Y - points(1).Y)
        Dim point1() As PointF = New PointF() {PointManager.GetSnapedPoint(snapUppoint, pointDown) + snapUppoint, m_PointManager.GetPoint(points(0), PointConvertMode.FromZoom)}
        point1(0) = New PointF(point1(0).X - points(1).X, point1(0).Y - points(1).Y)
        point1(0) = m_PointManager.GetPoint(point1(0), PointConvertMode.FromZoom)
        Return point1
    End Function

    ''' <summary>
    ''' Moves every selected shape by the difference between the two points and reports all old and
    ''' new bounds in one event. Unlike MoveItems, it does not call BeginUpdate itself.
    ''' </summary>
    Private Sub MoveSelectedShapes(pointFrom As Point, pointTo As Point)
        Dim objectPropertyChangedEventArgs As Events.ObjectsPropertyChangedEventArgs =
                New Events.ObjectsPropertyChangedEventArgs("Bounds")

        For Each shape As Shape In m_SelectedShapes
            Dim rect1 As Rectangle = shape.GetBounds()
            shape.Move(pointFrom, pointTo, Me, True)
            Dim rect2 As Rectangle = shape.GetBounds()
            m_ShapeChangedBound.Add(shape)
            objectPropertyChangedEventArgs.EventList.Add(New Model.PropertyChangedEventArgs(shape.LogicObject, "Bounds",
                                                                                            rect1, rect2))
        Next

        RaiseEvent ObjectsPropertyChanged(Me, objectPropertyChangedEventArgs)
    End Sub

    Private Sub MoveSelectedShapes(index As Keys)
        BeginUpdate()

        ' Starts from twice the grid size and offsets the target by one grid cell, so the shift is
        ' exactly one cell. With a 10x10 grid and Up, the shift goes from (20,20) to (20,10),
        ' which is (0,-10). A key value matching no case, such as one with the Shift bit set,
        ' leaves a zero shift, but the event is still raised.
        Dim pointSize As Point = New Point(Size(Sizes.Grid).Width, Size(Sizes.Grid).Height)
        Dim pointStep As Point = New Point(pointSize.X * 2, pointSize.Y * 2)
        Dim pointTo As Point = pointStep

        Select Case index
            Case Keys.Up
                pointTo.Y -= pointSize.Y
            Case Keys.Down
                pointTo.Y += pointSize.Y
            Case Keys.Left
                pointTo.X -= pointSize.X
            Case Keys.Right
                pointTo.X += pointSize.X
        End Select

        MoveSelectedShapes(pointStep, pointTo)
        EndUpdate()
    End Sub

    Private Sub MoveScrollbar(index As Keys)
        m_PointManager.MoveScrollbarTo(index)
    End Sub

    Private Sub ResizeItems(pointDown As PointF, e As MouseEventArgs, action As MouseActions)

        ' A single ShapeResize computes the edge deltas from the dynamic mouse-down point, so
        ' every selected shape gets the same east, west, south and north change.
        Dim shapeResize As ShapeResize = New ShapeResize(Me, MousePoints(Points.DynamicMouseDown), e, action)
        ' m_Updating stays True through the whole batch and is cleared before the single redraw.
        m_Updating = True
        Dim eventArgs As ObjectsPropertyChangedEventArgs = New ObjectsPropertyChangedEventArgs("Bounds")

        For Each shape As Shape In m_SelectedShapes
            Dim rect As Rectangle = shape.GetBounds()
            shape.ResizeShape(shapeResize.DeltaEast, shapeResize.DeltaWest, shapeResize.DeltaSouth, shapeResize.DeltaNorth)
            m_ShapeChangedBound.Add(shape)
            Dim rect1 As Rectangle = shape.GetBounds()
            eventArgs.EventList.Add(New Model.PropertyChangedEventArgs(shape.LogicObject, "Bounds", rect, rect1))
        Next

        RaiseEvent ObjectsPropertyChanged(Me, eventArgs)
        m_Updating = False
        RedrawGraphEditorImage()
    End Sub

    Public Sub SelfResize(items As List(Of Block))
        m_Updating = True
        Dim args As Events.ObjectsPropertyChangedEventArgs = New Events.ObjectsPropertyChangedEventArgs("Bounds")

        ' The editor image's Graphics is passed to each block's SelfResize and is disposed once
        ' every block has been handled.
        Using gr As System.Drawing.Graphics = ImageManager.GetImageGraphicsByIndex(Enums.Images.EditorImage, False)

            For Each block As Block In items
                Dim rect As Rectangle = block.GetBounds()
                block.SelfResize(gr)
                Dim rect1 As Rectangle = block.GetBounds()

                args.EventList.Add(New Model.PropertyChangedEventArgs(block.LogicObject, "Bounds", rect, rect1))
            Next
        End Using

        RaiseEvent ObjectsPropertyChanged(Me, args)
        m_Updating = False
        RedrawGraphEditorImage()
    End Sub

    ''' <summary>
    ''' Resizes only the selected shapes that are Blocks and does nothing when there are none.
    ''' </summary>
    Public Sub SelfResize()
        Dim listItems As List(Of Block) = New List(Of Block)()

        For Each shape As Shape In SelectedShapes

            If TypeOf shape Is Block Then
                Dim block As Block = TryCast(shape, Block)
                listItems.Add(DirectCast(shape, Block))
            End If
        Next

        If listItems.Count > 0 Then
            SelfResize(listItems)
        End If
    End Sub

    Public Sub WindowResize(clientSize As Size, windowSize As Size, useOldValue As Boolean)

        ' Ignored when read-only or when the zoom percent is not positive; otherwise the whole
        ' logic printing region is refreshed.
        If Not m_IsReadOnly AndAlso m_Percent > 0.0F Then
            m_PointManager.WindowResize(clientSize, windowSize, useOldValue)
            Refresh(GetLogicPrintingRegion(), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the scrollable workspace size around the page and writes it, followed by
    ''' UpdatePageLocation, only when it differs from the current size.
    ''' </summary>
    Friend Sub PageResize(pageSizeChanged As Boolean)

        If m_GraphEditor Is Nothing Then
            Return
        End If

        Dim gridSize As Size = Size(Sizes.Grid)
        Dim pageRectangle As Rectangle = New Rectangle(PointManager(Locations.Page), Size(Sizes.Page))
        Dim sbSize As Size = Size(Sizes.WorkSpace)
        Dim clientSize As Size = Size(Sizes.Client)

        ' Also guards the division by Percent used below.
        If Percent <= 0.0F OrElse clientSize.Width = 0 OrElse clientSize.Height = 0 Then
            Return
        End If

        Dim newsbSize As Size

        If pageSizeChanged Then
            ' The workspace becomes the page enlarged by 5%, plus the scrollbar thickness and a
            ' margin of two grid cells. Fractional results are rounded when converted to Integer.
            newsbSize = New Size((VScrollbar1.Width + pageRectangle.Size.Width * 1.05) + 2 * gridSize.Width,
                                 (HScrollbar1.Height + pageRectangle.Size.Height * 1.05) + 2 * gridSize.Height)
            Dim newpagelocation As Point? = New Point(gridSize.Width, gridSize.Height)
            Dim clientsbsize As Size = New Size(clientSize.Width / Percent + VScrollbar1.Width,
                                                clientSize.Height / Percent + HScrollbar1.Height)
            Dim newSbLocation = New Point(0, 0)

            ' When the client area in logic units is wider than that, the workspace widens to fill
            ' it and the page shifts right by half the slack, truncated to whole grid cells. With
            ' a 10-pixel grid, a client width of 1000 and a workspace width of 800, the page moves
            ' by 100 to x = 110.
            If clientsbsize.Width > newsbSize.Width Then
                newSbLocation.X = Math.Truncate((clientsbsize.Width - newsbSize.Width) / (2 * gridSize.Width)) *
                                  gridSize.Width
                newsbSize.Width = clientsbsize.Width
            End If

            If clientsbsize.Height > newsbSize.Height Then
                newSbLocation.Y = Math.Truncate((clientsbsize.Height - newsbSize.Height) / (2 * gridSize.Height)) *
                                  gridSize.Height
                newsbSize.Height = clientsbsize.Height
            End If

            If Not newSbLocation.IsEmpty Then newpagelocation += newSbLocation
            If newpagelocation <> PointManager(Locations.Page) Then PointManager(Locations.Page) = newpagelocation
        Else
            ' Without a page size change, the workspace only grows, by just enough to keep the
            ' page plus one grid cell inside it; it never shrinks.
            If pageRectangle.X + pageRectangle.Width > sbSize.Width - gridSize.Width Then
                newsbSize.Width = pageRectangle.X + pageRectangle.Width + gridSize.Width
            Else
                newsbSize.Width = sbSize.Width
            End If

            If pageRectangle.Y + pageRectangle.Height > sbSize.Height - gridSize.Height Then
                newsbSize.Height = pageRectangle.Y + pageRectangle.Height + gridSize.Height
            Else
                newsbSize.Height = sbSize.Height
            End If
        End If

        If newsbSize <> sbSize Then
            Size(Sizes.WorkSpace) = newsbSize
            PointManager.UpdatePageLocation()
        End If
    End Sub

    ''' <summary>
    ''' Replaces the single input and output port shapes with the content loaded for
    ''' m_CombinedBlock, then removes the earlier port shapes from both the selection and m_Shapes.
    ''' </summary>
    Private Sub UpdateSinglePort()
        Dim exportedPorts As Dictionary(Of ExportedPort, Block) = New Dictionary(Of ExportedPort, Block)()
        Dim combinedBlocks As List(Of Block) = New List(Of Block)()
        Dim singleBlocks As List(Of Block) = New List(Of Block)()
        Dim exportedPort As ExportedPort

        For Each shape As Shape In m_Shapes

            Select Case shape.TypeIndex

                Case ShapeTypes.SingleInputPort, ShapeTypes.SingleOutputPort
                    ' Maps each port's exported logic port to its shape. Two shapes sharing one
                    ' exported port make Dictionary.Add throw, and a shape of these types that is
                    ' not a SinglePort or Block fails its cast.
                    exportedPort = DirectCast(shape, SinglePort).GetPort.Invoke().LogicPort
                    exportedPorts.Add(exportedPort, DirectCast(shape, Block))
            End Select
        Next

        LoadCombinedBlock(m_CombinedBlock, exportedPorts, singleBlocks)

        For Each block As Shape In singleBlocks

            ' Links are loaded only for the loaded single ports whose logic port is an
            ' ExportedInputPort.
            If TypeOf block Is SinglePort AndAlso TypeOf DirectCast(block, SinglePort).GetPort.Invoke().LogicPort Is ExportedInputPort Then
                LoadLink(DirectCast(block, SinglePort).GetPort.Invoke().LogicPort)
            End If
        Next


        For Each exportedinfo As Block In exportedPorts.Values

            If m_SelectedShapes.Contains(exportedinfo) Then
                m_SelectedShapes.Remove(exportedinfo)
            End If

            m_Shapes.Remove(exportedinfo)
        Next
    End Sub

#End Region
End Class
End Namespace
