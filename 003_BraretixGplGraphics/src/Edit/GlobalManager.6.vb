' This part of the class connects logic-model objects to their graphical shapes and ports, removes
' shapes, and turns a mouse press into an editor action. GetMouseActionType calls GetRegionType to
' hit-test shapes (the last in m_Shapes first), then links, and stores the hit in
' m_MouseEventHolder. The Save* helpers then copy the current selection into an ActionDialog,
' often before clearing it, so the result records every shape and link the action affects. The
' ports, shapes and selections live in shared fields (m_InputPorts, m_OutputPorts, m_Shapes,
' m_SelectedShapes, m_SelectedLinks) that all of these methods read and change. The remaining
' methods convert points between window and client coordinates using zoom, scroll position and
' page offset, size the thumbnail, and scroll so objects come into view.
Option Explicit On

Namespace Edit
Partial Public Class GlobalManager
    Implements IDisposable

#Region "Event Handler"

    ''' <summary>
    ''' Unregisters the graphical port, keyed by its logic port; a port with no logic port is
    ''' skipped, so Nothing is never passed as a key.
    ''' </summary>
    Public Sub RemoveInputPort(ByVal port As Shapes.Ports.InputPort)
        If port.LogicPort IsNot Nothing Then
            m_InputPorts.Remove(port.LogicPort)
        End If
    End Sub

    Public Sub RemoveOutputPort(ByVal port As Shapes.Ports.OutputPort)
        If port.LogicPort IsNot Nothing Then
            m_OutputPorts.Remove(port.LogicPort)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for a Nothing or unregistered logic port instead of failing on the indexer;
    ''' ContainsKey is checked before the lookup.
    ''' </summary>
    Public Function GetInputPort(ByVal value As Model.Shapes.Blocks.IInputPort) As Shapes.Ports.InputPort
        If value IsNot Nothing AndAlso m_InputPorts.ContainsKey(value) Then
            Return m_InputPorts(value)
        End If
        Return Nothing
    End Function
    Public Function GetOutputPort(ByVal value As Model.Shapes.Blocks.IOutputPort) As Shapes.Ports.OutputPort
        If value IsNot Nothing AndAlso m_OutputPorts.ContainsKey(value) Then
            Return m_OutputPorts(value)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' The ExportedPort case must come first: it is cast to both port interfaces and tried in the
    ''' input map, then the output map. If the IInputPort case came first, only one map would be
    ''' searched. A Nothing value fails every TypeOf test and reaches Case Else.
    ''' </summary>
    Public Function GetPort(ByVal value As Model.Shapes.Blocks.IPort) As Shapes.Ports.Port
        Select Case True
            Case TypeOf value Is Model.Shapes.Blocks.ExportedPort
                Dim port As Shapes.Ports.Port = GetInputPort(DirectCast(value, Model.Shapes.Blocks.IInputPort))
                If port Is Nothing Then
                    port = GetOutputPort(DirectCast(value, Model.Shapes.Blocks.IOutputPort))
                End If
                Return port
            Case TypeOf value Is Model.Shapes.Blocks.IInputPort
                Return GetInputPort(DirectCast(value, Model.Shapes.Blocks.IInputPort))
            Case TypeOf value Is Model.Shapes.Blocks.IOutputPort
                Return GetOutputPort(DirectCast(value, Model.Shapes.Blocks.IOutputPort))
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Resolves a graphical shape from a model object. The fast path uses the model shape's Tag,
    ''' but only trusts it if that shape is still in Shapes. Otherwise it falls back to a linear
    ''' scan comparing LogicObject by reference. Exported ports are matched against SinglePort
    ''' shapes instead.
    ''' </summary>
    Friend Function GetGraphicShape(ByVal obj As Model.Shapes.IGraphicalObject) As Shapes.Shape
        If obj Is Nothing Then Return Nothing
        Select Case True
            Case TypeOf obj Is Model.Shapes.Shape
                ' Tag may hold a non-shape value, in which case TryCast yields Nothing and the
                ' scan below is used.
                Dim item As Shapes.Shape = TryCast(DirectCast(obj, Model.Shapes.Shape).Tag, Shapes.Shape)
                If item IsNot Nothing Then
                    If Shapes.Contains(item) Then Return item
                    Dim b As Shapes.Blocks.Block = TryCast(item, Shapes.Blocks.Block)
                    ' A tagged block that is no longer listed is resolved to its ReferencedBlock,
                    ' returned without checking that block's own membership.
                    If b IsNot Nothing AndAlso b.ReferencedBlock IsNot Nothing Then Return b.ReferencedBlock
                End If
                ' Reached when the Tag is missing or not usable; this costs one pass over every
                ' shape.
                For Each shape In m_Shapes
                    If shape.LogicObject Is obj Then Return shape
                Next
            Case TypeOf obj Is Model.Shapes.Blocks.ExportedPort
                For Each shape In m_Shapes
                    If TypeOf (shape) Is Shapes.Blocks.SinglePort AndAlso DirectCast(shape, Shapes.Blocks.SinglePort).LogicPort Is obj Then Return shape
                Next
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Ports are removed before the shape itself. When the resolved shape is not in m_Shapes, its
    ''' ReferencedBlock is removed instead. The mouse action reset and the region-update flag run
    ''' even when no shape was found.
    ''' </summary>
    Private Sub RemoveModelShape(ByVal shape As Model.Shapes.Shape)
        Dim value As Shapes.Shape = GetGraphicShape(shape)
        Dim item As Shapes.Blocks.Block = TryCast(value, Shapes.Blocks.Block)
        If value IsNot Nothing Then

            If item IsNot Nothing Then item.RemoveAllPorts()
            If Not RemovingShape(value) Then
                If item IsNot Nothing AndAlso item.ReferencedBlock IsNot Nothing Then RemovingShape(item.ReferencedBlock)
            End If
            ' The redraw is skipped while an update is in progress, so batch removals draw only
            ' once.
            If Not IsUpdating() Then RedrawGraphEditorImage()
        End If
        Me.MouseAction = Enums.MouseActions.No
        m_IsRegionNeedUpdate = True
    End Sub

    ''' <summary>
    ''' Drops the shape from the selection, then from the shape list. It returns True only if it was
    ''' listed; otherwise it falls through to the Boolean default, False.
    ''' </summary>
    Private Function RemovingShape(ByVal value As Shapes.Shape) As Boolean
        If m_SelectedShapes.Contains(value) Then m_SelectedShapes.Remove(value)
        If m_Shapes.Contains(value) Then
            m_Shapes.Remove(value)
            Return True
        End If
    End Function
#End Region

#Region "Mouse Action"

    ''' <summary>
    ''' The flags in LinkBody are masked off the hit index so the Select matches on the remaining
    ''' region bits. touchedResetedRemLink is passed to the Save* helpers as their selecting flag.
    ''' </summary>
    Private Function GetMouseActionType(ByVal e As MouseEventArgs, ByRef touchedShape As Object) As ActionDialog
        Dim result As Enums.MouseActions
        Dim touchedResetedRemLink As Boolean = ResetTouchedObject(touchedShape)
        Dim results As New ActionDialog(False)
        Dim start As Long = System.Environment.TickCount
        m_MouseEventHolder = GetRegionType(e)
        Dim regionIndex As Enums.MouseInShape = m_MouseEventHolder.Index And Not Enums.MouseInShape.LinkBody
        Select Case regionIndex
            Case Enums.MouseInShape.InputPort, Enums.MouseInShape.OutputPort
                ' Port hits start linking: the previous shape selection is recorded and cleared,
                ' and the touched shape is added to the selection.
                result = CType(IIf(regionIndex = Enums.MouseInShape.InputPort, Enums.MouseActions.LinkInputPort, Enums.MouseActions.LinkOutputPort), Enums.MouseActions)
                SaveSelectedShapes(results, touchedShape, True)
                m_RegionManager.AddSelection(m_SelectedShapes, touchedShape)
                ResetLinkSelectionWithKeyCondition()
                ImageManager.Linking = False
            ' Resize handles record and clear the link selection, then hand the hit object back
            ' through touchedShape so the resize knows its target.
            Case Enums.MouseInShape.MoveWest, Enums.MouseInShape.MoveEast
                result = CType(IIf(regionIndex = Enums.MouseInShape.MoveWest, Enums.MouseActions.ResizeItemWestSide, Enums.MouseActions.ResizeItemEastSide), Enums.MouseActions)
                SaveSelectedLinks(results, Nothing, True)
                touchedShape = m_MouseEventHolder.Object
            Case Enums.MouseInShape.MoveNorth, Enums.MouseInShape.MoveSouth
                result = CType(IIf(regionIndex = Enums.MouseInShape.MoveNorth, Enums.MouseActions.ResizeItemNorthSide, Enums.MouseActions.ResizeItemSouthSide), Enums.MouseActions)
                SaveSelectedLinks(results, Nothing, True)
                touchedShape = m_MouseEventHolder.Object
            Case Enums.MouseInShape.MoveNorthWest, Enums.MouseInShape.MoveSouthEast
                result = CType(IIf(regionIndex = Enums.MouseInShape.MoveNorthWest, Enums.MouseActions.ResizeItemNorthWestSide, Enums.MouseActions.ResizeItemSouthEastSide), Enums.MouseActions)
                SaveSelectedLinks(results, Nothing, True)
                touchedShape = m_MouseEventHolder.Object
            Case Enums.MouseInShape.MoveNorthEast, Enums.MouseInShape.MoveSouthWest
                result = CType(IIf(regionIndex = Enums.MouseInShape.MoveSouthWest, Enums.MouseActions.ResizeItemSouthWestSide, Enums.MouseActions.ResizeItemNorthEastSide), Enums.MouseActions)
                SaveSelectedLinks(results, Nothing, True)
                touchedShape = m_MouseEventHolder.Object
            ' A link body combined with a moving-side flag means an end of the link is being
            ' dragged. The LinkMovingSideInput bit picks which port gets relinked.
            Case Enums.MouseInShape.VerticalLinkBody Or Enums.MouseInShape.LinkMovingSideInput, Enums.MouseInShape.HorizontalLinkBody Or Enums.MouseInShape.LinkMovingSideInput, _
                 Enums.MouseInShape.VerticalLinkBody Or Enums.MouseInShape.LinkMovingSideOutput, Enums.MouseInShape.HorizontalLinkBody Or Enums.MouseInShape.LinkMovingSideOutput
                result = CType(IIf((regionIndex And Enums.MouseInShape.LinkMovingSideInput) > 0, Enums.MouseActions.RelinkInputPort, Enums.MouseActions.RelinkOutputPort), Enums.MouseActions)
                Me.PrepareRelink(e, results)
            ' A plain link body hit only changes the link selection.
            Case Enums.MouseInShape.VerticalLinkBody, Enums.MouseInShape.HorizontalLinkBody
                SaveTouchedLink(results, touchedResetedRemLink)
                result = Enums.MouseActions.SelectItems
            Case Else
                ' Shape interiors and empty space both land here. The action is selection when
                ' ResetTouchedObject reported true, otherwise moving.
                SaveTouchedNothing(results, touchedResetedRemLink, touchedShape)
                result = CType(IIf(touchedResetedRemLink, Enums.MouseActions.SelectItems, Enums.MouseActions.MoveItems), Enums.MouseActions)
        End Select

        results.Index = result
        ' When only links are selected and the action neither moves nor links, it is downgraded to
        ' SelectItems. Each test masks the action bits with And.
        If m_SelectedShapes.Count = 0 AndAlso m_SelectedLinks.Count > 0 Then
            'Check whether was selected a region inside a link
            If (result And Enums.MouseActions.MoveItems) <= 0 AndAlso _
               (result And Enums.MouseActions.LinkItems) <= 0 Then
                results.Index = Enums.MouseActions.SelectItems
            End If
        End If
        If Logger.IsDebugEnabled Then
            ' TickCount counts milliseconds, so dividing by 1000 gives seconds; for example, 250
            ' ticks logs 0.25.
            Logger.Debug("Get mouse action type take time {0} seconds", ((System.Environment.TickCount - start) / 1000))
        End If
        Return results
    End Function

    ''' <summary> touched nothing save action, that includes selected, link selected or moving shape </summary>
    Private Sub SaveTouchedNothing(ByRef results As ActionDialog, ByVal isSelecting As Boolean, ByRef touchedShape As Object)
        ' An unselected touched shape is added to the selection when Shift or Ctrl is held.
        ' Otherwise the old shapes and links are recorded and cleared, and the selection is
        ' exchanged for it. The previous SelectedShape is added to results before being replaced,
        ' so both shapes are recorded.
        If isSelecting = False AndAlso m_ShapeTouched IsNot Nothing Then
            m_ShapeTouchedSelected = m_ShapeTouched.Selected
            If m_ShapeTouchedSelected = False Then
                If My.Computer.Keyboard.ShiftKeyDown OrElse My.Computer.Keyboard.CtrlKeyDown Then
                    m_RegionManager.AddSelection(m_SelectedShapes, touchedShape)
                Else
                    SaveSelectedShapes(results, Nothing, True)
                    m_RegionManager.ExchangeSelection(m_SelectedShapes, touchedShape)
                    SaveSelectedLinks(results, Nothing, True)
                End If
                results.Shapes.Add(m_ShapeTouched)
                m_ShapeTouched.IsMouseTouched = True
                If SelectedShape IsNot Nothing Then results.Shapes.Add(SelectedShape)
                SelectedShape = m_ShapeTouched
            Else
                ' An already selected shape becomes SelectedShape only without modifiers and when
                ' it is not the selected master.
                If (Not My.Computer.Keyboard.ShiftKeyDown AndAlso Not My.Computer.Keyboard.CtrlKeyDown) AndAlso Not m_ShapeTouched.IsSelectedMaster Then
                    If SelectedShape IsNot Nothing Then results.Shapes.Add(SelectedShape)
                    SelectedShape = m_ShapeTouched
                    results.Shapes.Add(m_ShapeTouched)
                End If
            End If
        Else
            ' When selecting, or when no shape was touched, a plain click records and clears both
            ' selections.
            If (Not My.Computer.Keyboard.ShiftKeyDown AndAlso Not My.Computer.Keyboard.CtrlKeyDown) Then
                SaveSelectedObjects(results, Nothing, Nothing, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Touched links are handled as a group. Unselected ones are added and brought to front,
    ''' replacing the old selection unless Shift or Ctrl is held. Selected ones with a modifier are
    ''' toggled off and sent to back. Manual is raised only while the batch is processed and always
    ''' reset to False after.
    ''' </summary>
    Private Sub SaveTouchedLink(ByRef results As ActionDialog, ByVal isSelecting As Boolean)
        If isSelecting = False AndAlso m_LinkTouched IsNot Nothing Then
            m_LinkTouchedSelected = m_LinkTouched.Selected
            If Not m_LinkTouchedSelected Then
                If (Not My.Computer.Keyboard.ShiftKeyDown AndAlso Not My.Computer.Keyboard.CtrlKeyDown) Then
                    SaveSelectedObjects(results, Nothing, Nothing, True)
                End If
                m_SelectedLinks.Manual = m_MouseTouchedLinks.Count > 0
                For Each link As Shapes.Ports.Link In m_MouseTouchedLinks
                    m_SelectedLinks.Add(link)
                    Me.m_Links.BringToFront(link)
                    results.Links.Add(link)
                Next
                m_SelectedLinks.Manual = False
            ElseIf (My.Computer.Keyboard.ShiftKeyDown OrElse My.Computer.Keyboard.CtrlKeyDown) Then
                m_SelectedLinks.Manual = m_MouseTouchedLinks.Count > 0
                For Each link As Shapes.Ports.Link In m_MouseTouchedLinks
                    If m_SelectedLinks.Contains(link) Then
                        m_Links.SendToBack(link)
                        m_SelectedLinks.Remove(link)
                    End If
                    results.Links.Add(link)
                Next
                m_SelectedLinks.Manual = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Links are recorded before shapes; each step is timed only when debug logging is on.
    ''' </summary>
    Private Sub SaveSelectedObjects(ByRef results As ActionDialog, ByVal shape As Shapes.Shape, ByVal link As Shapes.Ports.Link, ByVal cleaning As Boolean)
        Dim start As Long = System.Environment.TickCount
        Dim end_ As Long = 0
        SaveSelectedLinks(results, link, cleaning)
        If Logger.IsDebugEnabled Then
            end_ = System.Environment.TickCount
            Logger.Debug("SaveSelectedLinks used time {0} seconds.", (end_ - start) / 1000)
            start = end_
        End If
        SaveSelectedShapes(results, shape, cleaning)
        If Logger.IsDebugEnabled Then
            end_ = System.Environment.TickCount
            Logger.Debug("SaveSelected shapes used time {0} seconds.", (end_ - start) / 1000)
            start = end_
        End If

    End Sub

    ''' <summary>
    ''' The current selection is copied into results before the optional clear; clearing first would
    ''' record nothing. item is added only when its Selected flag is False.
    ''' </summary>
    Private Sub SaveSelectedShapes(ByRef results As ActionDialog, ByVal item As Shapes.Shape, ByVal cleaning As Boolean)
        For Each shape In m_SelectedShapes
            results.Shapes.Add(shape)
        Next
        If item IsNot Nothing AndAlso item.Selected = False Then results.Shapes.Add(item)
        If cleaning Then m_SelectedShapes.Clear()
    End Sub

    ''' <summary>
    ''' Same pattern as SaveSelectedShapes, but the link collection is emptied with ClearItems.
    ''' </summary>
    Private Sub SaveSelectedLinks(ByRef results As ActionDialog, ByVal item As Shapes.Ports.Link, ByVal cleaning As Boolean)
        For Each link In m_SelectedLinks
            results.Links.Add(link)
        Next
        If item IsNot Nothing AndAlso item.Selected = False Then results.Links.Add(item)
        If cleaning Then m_SelectedLinks.ClearItems()
    End Sub

    ''' <summary> Get the type of the action by current coordinate </summary>
    ''' <param name="e">MouseEventArgs, the mouse action </param>
    ''' <remarks> 
    ''' If isLinkIncluded is true, the shapes will be checked firstly,
    ''' if the region is MouseInShape.SubShape, then return it
    ''' 
    ''' Else if the region is MouseInShape.LinkBody, then return it, 
    '''      else it is Outside
    ''' 
    ''' </remarks>
    Public Function GetRegionType(ByVal e As MouseEventArgs, Optional ByVal isLinkIncluded As Boolean = True) As Mouse.MouseRegionEventArgs
        ' Hit-testing works in logic coordinates, so the mouse position is converted before any
        ' shape is asked.
        Dim location As Point = m_PointManager.GetLogicPointFromMouseEvent(e)
        Dim geometryResult As Mouse.MouseRegionEventArgs
        Dim insideResult As Mouse.MouseRegionEventArgs = Nothing
        Dim insideFound As Boolean = False
        ' Iterating from the end means shapes later in m_Shapes are tested first and win overlaps.
        For i As Integer = m_Shapes.Count - 1 To 0 Step -1
            Dim shape As Shapes.Shape = m_Shapes(i)
            geometryResult = shape.MouseAtRegion(location)
            ' Only results with a LinkSubRegion bit count; anything else on this shape is ignored.
            If (geometryResult.Index And Enums.MouseInShape.LinkSubRegion) > 0 Then
                Select Case geometryResult.Index And Not Enums.MouseInShape.LinkBody
                    Case Enums.MouseInShape.InputPort, Enums.MouseInShape.OutputPort
                        ' With Shift or Ctrl held, a port hit is rewritten as a header hit, so the
                        ' click selects instead of starting a link.
                        If My.Computer.Keyboard.ShiftKeyDown OrElse My.Computer.Keyboard.CtrlKeyDown Then
                            geometryResult.Index = Enums.MouseInShape.InSide Or Enums.MouseInShape.ShapeHeader
                        End If
                    Case Else
                        ' Selection, move, moving-side and link-body regions end the search at
                        ' once; the owning shape is filled in if the region did not set one.
                        If (geometryResult.Index And Enums.MouseInShape.SelectionSubRegion) > 0 _
                              OrElse (geometryResult.Index And Enums.MouseInShape.MoveSubRegion) > 0 _
                              OrElse (geometryResult.Index And Enums.MouseInShape.LinkMovingSide) > 0 _
                              OrElse (geometryResult.Index And Enums.MouseInShape.VerticalHorizontalBody) > 0 Then
                            If geometryResult.Object Is Nothing Then geometryResult.Object = shape
                            Return geometryResult
                        End If
                End Select
                ' Other hits, including port hits, are only remembered from the first shape that
                ' produced one. A shape tested later can still win with a handle region.
                If Not insideFound Then
                    insideFound = True
                    insideResult = geometryResult
                    If insideResult.Object Is Nothing Then insideResult.Object = shape
                End If
            End If
        Next

        If insideFound Then
            Return insideResult
        End If


        'Mettre link en dernier pour pouvoir sélectionner le stub line
        If isLinkIncluded Then
            ' Links are tested only when no shape produced a hit, again with the last link first.
            For i As Integer = m_Links.Count - 1 To 0 Step -1
                geometryResult = m_Links(i).MouseAtRegion(location)
                If (geometryResult.Index And Enums.MouseInShape.LinkSubRegion) > 0 Then
                    Return geometryResult
                End If
            Next
        End If

        ' Nothing was hit: the result is OutSide with no object.
        Return New Mouse.MouseRegionEventArgs(Enums.MouseInShape.OutSide, Nothing)
    End Function

    Public Sub AdjustScrollbarsSize(ByVal ClientSize As Size)
        m_PointManager.AdjustScrollbarsSize(ClientSize)
    End Sub

    Public Sub AdjustScrollbarLocation(ByVal ClientSize As Size)
        m_PointManager.AdjustScrollbarLocation(ClientSize)
    End Sub

#End Region

    Public Function WindowToClient(ByVal e As Point) As Point
        ' Adds the scroll offsets, removes zoom, then subtracts the page origin. For example,
        ' scroll (100, 50) and window point (20, 30) give zoomed point (120, 80) before unzooming.
        Return (m_PointManager.GetPoint(New Point(m_HScrollbar.Value + e.X, m_VScrollbar.Value + e.Y), Enums.PointConvertMode.FromZoom) - m_PointManager(Enums.Locations.Page))
    End Function

    Public Function ClientToWindow(ByVal e As Point) As Point
        ' Inverse of WindowToClient: add the page origin, apply zoom, then subtract the scroll
        ' offsets.
        Dim p As Point = m_PointManager.GetPoint(e + m_PointManager(Enums.Locations.Page), Enums.PointConvertMode.ToZoom)
        Return New Point(p.X - m_HScrollbar.Value, p.Y - m_VScrollbar.Value)
    End Function

    Public Function ClientToWindowF(ByVal e As PointF) As PointF
        Dim p As PointF = m_PointManager.GetPointF(e + m_PointManager(Enums.Locations.Page), Enums.PointConvertMode.ToZoom)
        Return New PointF(p.X - m_HScrollbar.Value, p.Y - m_VScrollbar.Value)
    End Function

    Public Function ClientRectangleToWindow(ByVal value As Rectangle) As Rectangle
        ' Only the size is scaled by Percent; CInt rounds, so a width of 45 at 1.5 becomes 68.
        Return New Rectangle(ClientToWindow(value.Location), New Size(CInt(value.Width * Me.Percent), CInt(value.Height * Me.Percent)))
    End Function

    Public Function ClientRectangleFToWindow(ByVal value As RectangleF) As RectangleF
        Return New RectangleF(ClientToWindowF(value.Location), New SizeF(value.Width * Me.Percent, value.Height * Me.Percent))
    End Function

    Public Function GetThumbnailPercent() As Single
        Dim leftTopCornerOfThumbnail As Point = ImageManager.GetThumbnailPageLocation()
        ' The real width is the page width plus 2.5 times the thumbnail page's X offset. With X 20
        ' and page width 1000 that is 1050, so a 210-pixel panel gives 0.2.
        Dim realWidth As Single = leftTopCornerOfThumbnail.X * 2.5 + PointManager.Size(Enums.Sizes.Page).Width
        Return CSng(m_Thumbnail.PanelImage.Width / realWidth)
    End Function

    Public Function GetThumbnailHeight() As Integer
        Dim leftTopCornerOfThumbnail As Point = ImageManager.GetThumbnailPageLocation()
        ' Uses the same scale as the width. With Y 20 and page height 800, 850 × 0.2 gives a
        ' height of 170.
        Dim realHeight As Single = leftTopCornerOfThumbnail.Y * 2.5 + PointManager.Size(Enums.Sizes.Page).Height
        Return CInt(GetThumbnailPercent() * realHeight)
    End Function

    ''' <summary>
    ''' The first shape containing the point decides the result. If it is not a block or has no port
    ''' there, Nothing is returned without trying other shapes.
    ''' </summary>
    Public Function GetPortAt(ByVal location As Point) As Model.Shapes.Blocks.IPort
        For Each shape In Me.Shapes
            If shape.Contains(location) Then
                If TypeOf shape Is Shapes.Blocks.Block Then
                    Dim port As Shapes.Ports.Port = DirectCast(shape, Shapes.Blocks.Block).GetPortAt(location)
                    If port IsNot Nothing Then
                        Return port.LogicPort
                    End If
                End If
                Return Nothing
            End If
        Next
        Return Nothing
    End Function

    Public Sub EnsureVisible(ByVal item As Model.Shapes.IGraphicalObject)
        If item Is Nothing Then Return
        ' The work space is grown to include the item before scrolling, so the target position is
        ' reachable.
        PointManager.AdjustWorkSpace(item.Bounds)
        Dim bounds As Rectangle = item.Bounds
        bounds.Location += m_PointManager(Enums.Locations.Page)
        bounds = m_PointManager.GetRectangle(bounds, Enums.PointConvertMode.ToZoom)

        Dim visibleRect As New Rectangle(m_PointManager.GetScrollPoint(), Me.GraphicEditor.Size)

        ' Centers the zoomed bounds in the view. With left 500, width 100 and view width 800, x =
        ' 500 + (-700 \ 2) = 150. \ truncates toward zero.
        Dim p As New Point(bounds.Left + (bounds.Width - visibleRect.Width) \ 2, _
                           bounds.Top + (bounds.Height - visibleRect.Height) \ 2)
        If p <> visibleRect.Location Then
            ' The scroll target is computed in zoomed units and converted back, because
            ' MoveScrollbarTo takes unzoomed points.
            Me.m_PointManager.MoveScrollbarTo(m_PointManager.GetPoint(p, Enums.PointConvertMode.FromZoom))
        End If
        Me.RedrawGraphEditorImage()
    End Sub

    Public Sub EnsureVisible(ByVal items As List(Of Model.Shapes.IGraphicalObject), ByVal alwaysCenter As Boolean)
        ' Skipped when the items are already visible, unless alwaysCenter. An empty bounding box
        ' does nothing, not even a redraw.
        If alwaysCenter OrElse Not Me.IsVisible(items) Then
            Dim bounds As System.Drawing.Rectangle = Me.GetBounds(items)
            Dim itemRect As Rectangle = bounds
            If Not itemRect.IsEmpty Then
                Dim page As Point = m_PointManager(Enums.Locations.Page)
                itemRect.Location += CType(page, Size)
                ' The view is converted to unzoomed units so it can be compared with the
                ' page-offset item rectangle.
                Dim visibleRect As Rectangle = m_PointManager.GetRectangle(New Rectangle(m_PointManager.GetScrollPoint(), Me.GraphicEditor.Size), Enums.PointConvertMode.FromZoom)

                If itemRect.Width <= visibleRect.Width AndAlso itemRect.Height <= visibleRect.Height Then
                    PointManager.AdjustWorkSpace(bounds)
                    Me.PointManager.MoveScrollbarTo(New Point(itemRect.Left + (itemRect.Width - visibleRect.Width) \ 2, _
                                                              itemRect.Top + (itemRect.Height - visibleRect.Height) \ 2))
                ElseIf itemRect.Width <= visibleRect.Width Then
                    ' When only the width fits, the caller's list is sorted in place. The view is
                    ' centered horizontally, and its top is placed one port height above the first
                    ' item.
                    items.Sort(New Model.Shapes.GraphicalObjectLocationComparer(False, True))
                    Dim obj As Model.Shapes.IGraphicalObject = items(0)
                    PointManager.AdjustWorkSpace(obj.Bounds)
                    page = page + obj.Location
                    Me.PointManager.MoveScrollbarTo(New Point(itemRect.Left + (itemRect.Width - visibleRect.Width) \ 2, _
                                                              page.Y - Me.Size(Enums.Sizes.Port).Height))
                ElseIf itemRect.Height <= visibleRect.Height Then
                    ' When only the height fits, the view is centered vertically, and its left
                    ' edge is placed one port height (the Height value is used) left of the first
                    ' item.
                    items.Sort(New Model.Shapes.GraphicalObjectLocationComparer(True, True))
                    Dim obj As Model.Shapes.IGraphicalObject = items(0)
                    PointManager.AdjustWorkSpace(obj.Bounds)
                    page = page + obj.Location
                    Me.PointManager.MoveScrollbarTo(New Point(page.X - Me.Size(Enums.Sizes.Port).Height, _
                                                              itemRect.Top + (itemRect.Height - visibleRect.Height) \ 2))
                Else
                    ' When neither dimension fits, the view centers on the first item after
                    ' sorting.
                    items.Sort(New Model.Shapes.GraphicalObjectLocationComparer(False, True))
                    Me.EnsureVisible(items(0))
                End If
                If Logger.IsDebugEnabled Then
                    Logger.Debug("EnsureVisible the graphic objects with number objects {0}.", items.Count)
                End If
                Me.RedrawGraphEditorImage()
            End If
        End If
    End Sub

    Private Function GetBounds(ByVal items As List(Of Model.Shapes.IGraphicalObject)) As Rectangle
        ' Nothing or an empty list yields a zero rectangle, which EnsureVisible treats as empty.
        If items Is Nothing OrElse items.Count = 0 Then Return New Rectangle(0, 0, 0, 0)
        Using p As New System.Drawing.Drawing2D.GraphicsPath
            For Each graph In items
                p.AddRectangle(graph.Bounds)
            Next
            ' The path's bounds are the union of all item rectangles, rounded to integer
            ' coordinates.
            Return Drawing.Rectangle.Round(p.GetBounds())
        End Using
    End Function

End Class
End Namespace
