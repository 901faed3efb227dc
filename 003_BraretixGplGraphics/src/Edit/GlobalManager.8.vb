' Event handlers and helpers for the editor controller: they turn notifications from the document,
' the combined block, the selection list, the image manager, the scrollbars and the point manager
' into redraws, cursor changes and the controller's own events. Almost every handler first returns
' when the editor is read-only or disposed, and skips the repaint while IsUpdating reports a batch
' update. Selection changes raise SelectedShapesChanged at once, unless manual mode is on, in
' which case only m_IsSelectionChanged is set. The zoom setter raises a cancellable
' PropertyChanging event before it stores a value. ActionDialog turns the shapes and links touched
' by an action into a screen region to repaint.
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Edit.Images
Imports Braretix.Gpl.Graphics.Edit.Mouse
Imports Braretix.Gpl.Graphics.Edit.Events
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Graphics.Edit.Links
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Graphics.Utils
Imports NLog
Imports Link = Braretix.Gpl.Graphics.Shapes.Ports.Link
Imports MouseEventArgs = System.Windows.Forms.MouseEventArgs

Namespace Edit
    Partial Public Class GlobalManager
        Implements IDisposable


#Disable Warning IDE1006 ' Naming Styles: For compatibility with interfaces

#Enable Warning IDE1006 ' Naming Styles

        ''' <summary>
        ''' Central reaction to property changes on shapes and the document. It runs only on the
        ''' editor's UI thread and only while the editor exists, is editable and is not disposed.
        ''' Each property name chooses how much to repaint, from one shape's image up to the whole
        ''' editor.
        ''' </summary>
        Public Sub OnPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            If m_GraphEditor IsNot Nothing Then
                If m_GraphEditor.InvokeRequired Then
                    ' Calls from another thread are re-posted to the control's thread with the
                    ' same arguments, and this call then stops, so the body never runs twice.
                    m_GraphEditor.Invoke(New PropertyChangedCallback(AddressOf OnPropertyChanged), sender, e)
                    Return
                End If
                If IsReadOnly OrElse Disposed Then
                    Return
                End If


                Select Case e.PropertyName
                    ' These names have an empty branch, so link degree changes cause no repaint
                    ' here.
                    Case "LinkDegreeRumTime", "LinkDegree"
                    Case "Index"
                        If TypeOf e.ModifiedObject Is ILimitedResource Then
                            m_ImageManager.Redraw(TryCast(sender, Shape), Me, Nothing)
                        End If
                    Case "Bounds", "Value", "Size", "Alignment", "Text", "Location"
                        ' Clearing the mouse-down flag stops a resize drag that was in progress
                        ' from going on with stale bounds.
                        m_IsMouseDown = False 'so we can not resize shap 

                        If ImageManager.IsBlinking Then
                            ImageManager.StopBlink()
                        End If
                        Dim sh As Shape = TryCast(sender, Shape)

                        If sh IsNot Nothing Then

                            ' Neighbours are recomputed before the repaint, so the redrawn area
                            ' already reflects the new bounds.
                            sh.SetupNeighborship()
                            Dim vPrint As RectangleF = GetLogicPrintingRegion()
                            Dim vRegion As RectangleF = sh.GetOccupiedRegion()
                            ' The repaint is done only when the shape's occupied region overlaps
                            ' the visible logical area. It is limited to that region, converted to
                            ' window pixels.
                            If vPrint.IntersectsWith(vRegion) AndAlso
                                Not IsUpdating() Then
                                RedrawGraphEditorImage(Rectangle.Round(ClientRectangleFToWindow(vRegion)))
                            End If
                        End If
                    ' Locations.Page.ToString gives "Page", so this case matches "PageLocation". A
                    ' page move shifts everything, so the whole image is redrawn.
                    Case Locations.Page.ToString + "Location"
                        If Not IsUpdating() Then

                            RedrawGraphEditorImage()
                        End If
                    Case "PortsChanged"
                        m_IsMouseDown = False
                        If Not IsUpdating() Then
                            RedrawGraphEditorImage()
                        End If
                    Case "DisplayText", "Name", "BackColor", "Color"
                        ' Blinking stops for name and colour changes but keeps going for
                        ' "DisplayText", which can change while a value is shown.
                        If ImageManager.IsBlinking AndAlso
                            e.PropertyName <> "DisplayText" Then
                            ImageManager.StopBlink()
                        End If
                        m_IsMouseDown = False
                        m_ImageManager.Redraw(TryCast(sender, Shape), Me, Nothing)
                    Case "WorkSpace"
                        ' A workspace change only marks the link index path as stale, and the link
                        ' manager rebuilds it later.
                        m_LinkManager.IndexPathNeedUpdate = True
                End Select
            End If

        End Sub


        ''' <summary>
        ''' Visible area in logical page coordinates. The scroll point is unzoomed, and the editor
        ''' size is divided by Percent, so an 800x600 editor at Percent 2 covers 400x300 logical
        ''' units. Subtracting the page location makes the result relative to the page.
        ''' </summary>
        Public Function GetLogicPrintingRegion() As RectangleF
            Dim vLoc As PointF = m_PointManager.GetPointF(m_PointManager.GetScrollPoint(), PointConvertMode.FromZoom)
            Dim vSize As New Size(CInt(m_GraphEditor.Size.Width / Percent), CInt(m_GraphEditor.Height / Percent))
            Dim vRes As New RectangleF(vLoc, vSize)

            vRes.Location -= PointManager(Locations.Page)

            Return vRes
        End Function

        ''' <summary>
        ''' Same origin as GetLogicPrintingRegion, without the size.
        ''' </summary>
        Public Function GetLogicPrintingLocation() As PointF
            Return m_PointManager.GetPoint(m_PointManager.GetScrollPoint(), PointConvertMode.FromZoom) - PointManager(Locations.Page)
        End Function

        ''' <summary>
        ''' The shape under the mouse always becomes the master selection. Any other inserted shape
        ''' becomes master only when no master exists yet.
        ''' </summary>
        Private Sub m_SelectedShapes_Inserted(sender As Object, e As PowerListEventArgs(Of Shape)) Handles m_SelectedShapes.Inserted
            If m_IsReadOnly OrElse Disposed Then
                Return
            End If
            Dim vShape = TryCast(e.Element, Shape)
            If vShape.IsMouseTouched Then
                SelectedShape = vShape
            ElseIf SelectedShape Is Nothing Then
                SelectedShape = vShape
            End If
            vShape.Selected = True

            ' In manual mode the event is held back and only m_IsSelectionChanged records that the
            ' selection changed.
            If Not m_IsManual Then
                RaiseEvent SelectedShapesChanged(sender, New SelectionChangedEventArgs(True, False, m_SelectedShapes.Count))
            Else
                m_IsSelectionChanged = True
            End If
        End Sub


        Private Sub m_SelectedShapes_Removed(sender As Object, e As PowerListEventArgs(Of Shape)) Handles m_SelectedShapes.Removed
            If m_IsReadOnly OrElse Disposed Then
                Return
            End If
            Dim vShape = TryCast(e.Element, Shape)
            ' Removing the master clears SelectedShape. No other selected shape is promoted to
            ' master here.
            If vShape.IsSelectedMaster Then
                SelectedShape = Nothing
            End If
            vShape.Selected = False

            If Not m_IsManual Then
                RaiseEvent SelectedShapesChanged(sender, New SelectionChangedEventArgs(False, True, m_SelectedShapes.Count))
            Else
                m_IsSelectionChanged = True
            End If

        End Sub
        Private Sub m_Document_LinkCreated(sender As Object, e As LinkCreatedEventArgs) Handles m_Document.LinkCreated
            ' The trace is written before the read-only guard, so links that are ignored are still
            ' logged.
            If Logger.IsTraceEnabled Then
                Logger.Trace($"   Linked to add : From {e.Link.FromPort.DisplayName} to {e.Link.ToPort.DisplayName}")
            End If
            If m_IsReadOnly OrElse Disposed Then
                Return
            End If

            ' The document has already created the link, and AddLink only registers its graphic in
            ' the editor.
            AddLink(e.Link, True)
            If Not IsUpdating() Then

                RedrawGraphEditorImage()
            End If

        End Sub

        Private Sub m_Document_LinkRemoved(sender As Object, e As LinkRemovedEventArgs) Handles m_Document.LinkRemoved
            If Logger.IsTraceEnabled Then
                Logger.Trace($"   Linked to remove : From {e.Link.FromPort.DisplayName} to {e.Link.ToPort.DisplayName}")
            End If
            If m_IsReadOnly OrElse Disposed Then
                Return
            End If

            RemoveLink(e.Link)

            If Not IsUpdating() Then
                RedrawGraphEditorImage()
            End If
        End Sub

        Private Sub m_CombinedBlock_LinkCreated(sender As Object, e As LinkCreatedEventArgs) Handles m_CombinedBlock.LinkCreated
            If m_IsReadOnly OrElse Disposed Then
                Return
            End If

            ' Only links that start at an exported input port of the combined block are added.
            ' Other links created there are not added by this handler.
            If TypeOf e.Link.FromPort Is ExportedInputPort Then
                AddLink(e.Link, True)
                If Not IsUpdating() Then

                    RedrawGraphEditorImage()
                End If
            End If

        End Sub

        Private Sub m_CombinedBlock_LinkRemoved(sender As Object, e As LinkRemovedEventArgs) Handles m_CombinedBlock.LinkRemoved
            If m_IsReadOnly OrElse Disposed Then
                Return
            End If


            ' PrintLink is called while the link is still registered, before RemoveLink drops it.
            PrintLink(e.Link)
            RemoveLink(e.Link)
            If Not IsUpdating() Then

                RedrawGraphEditorImage()
            End If
        End Sub

        Private Sub m_CombinedBlock_PortsChanged(sender As Object, e As EventArgs) Handles m_CombinedBlock.PortsChanged

            If m_IsReadOnly OrElse Disposed Then
                Return
            End If
            ' The ports of the combined block changed, so the single-port display is rebuilt
            ' before the repaint.
            UpdateSinglePort()
            If Not IsUpdating() Then

                RedrawGraphEditorImage()
            End If
        End Sub

        Private Sub m_ImageManager_ImageRedrawn(sender As Object, e As EventArgs) Handles m_ImageManager.ImageRedrawn
            If Disposed Then
                Return
            End If

            ' The image manager's event is passed on with the controller as sender and no
            ' arguments.
            RaiseEvent ImageRedrawn(Me, Nothing)

        End Sub

        Private Sub m_Thumbnail_Resize(sender As Object, e As EventArgs) Handles m_Thumbnail.Resize
            ' The thumbnail zoom is recomputed only when the editor is read-only and not disposed.
            ' Percent is written only when the value differs, which avoids a needless change
            ' event.
            If Not m_IsReadOnly OrElse Disposed Then
                Return
            End If
            Dim vPercent As Single = GetThumbnailPercent()
            If Not vPercent = Percent Then
                Percent = vPercent
            End If

        End Sub

#Disable Warning IDE1006 ' Naming Styles: For compatibility with interfaces
        Private Sub m_HScrollbar_MouseEnter(sender As Object, e As EventArgs) Handles m_HScrollbar.MouseEnter
            If m_IsReadOnly Then
                Return
            End If

            ' Moving onto a scrollbar resets the cursor to the outside state, so a resize or move
            ' cursor does not stay showing over the bar.
            RaiseEvent CursorChange(Me, New CursorChangeEventArgs(MouseInShape.OutSide, Me, My.Computer.Keyboard.CtrlKeyDown))
        End Sub

        Private Sub m_VScrollbar_Enter(sender As Object, e As EventArgs) Handles m_VScrollbar.Enter
            If m_IsReadOnly Then
                Return
            End If
            RaiseEvent CursorChange(Me, New CursorChangeEventArgs(MouseInShape.OutSide, Me, My.Computer.Keyboard.CtrlKeyDown))
        End Sub
#Enable Warning IDE1006 ' Naming Styles
        Private Sub Pic_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            ' During a move, pressing or releasing Ctrl is reported with the current mouse-move
            ' state. The True or False flag tells the pressed key from the released one.
            If MouseAction = MouseActions.MoveItems Then
                If e.KeyCode = Keys.ControlKey Then
                    RaiseKeyBoardChanged(sender, New KeyChangeEventArgs(e, m_MouseMove, True))
                End If
            End If
        End Sub

        Private Sub Pic_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            If MouseAction = MouseActions.MoveItems Then
                If e.KeyCode = Keys.ControlKey Then
                    RaiseKeyBoardChanged(sender, New KeyChangeEventArgs(e, m_MouseMove, False))
                End If
            End If
        End Sub
#Disable Warning IDE1006 ' Naming Styles: For compatibility with interfaces

        Private Sub m_VScrollbar_MouseEnter(sender As Object, e As EventArgs) Handles m_VScrollbar.MouseEnter
            If m_IsReadOnly Then
                Return
            End If
            RaiseEvent CursorChange(Me, New CursorChangeEventArgs(MouseInShape.OutSide, Me, My.Computer.Keyboard.CtrlKeyDown))
        End Sub
#Enable Warning IDE1006 ' Naming Styles

        Private Sub GlobalManager_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles Me.PropertyChanged
            If IsReadOnly OrElse Disposed Then
                Return
            End If
            Select Case e.PropertyName
                Case "WorkSpace"
                    ' A workspace change resizes for both the client and window sizes, and a page
                    ' change resizes the page. Both pass True.
                    WindowResize(Me.Size(Sizes.Client), Me.Size(Sizes.Window), True)
                Case "Page"
                    PageResize(True)
                Case Else
            End Select
        End Sub


        ''' <summary>
        ''' Point manager notifications are raised again with the controller as sender, so listeners
        ''' need a single subscription.
        ''' </summary>
        Private Sub m_PointManager_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles m_PointManager.PropertyChanged
            If Disposed Then
                Return
            End If

            RaiseEvent PropertyChanged(Me, e)
        End Sub

        Private Sub m_PointManager_PropertyChanging(sender As Object, e As PropertyChangingEventArgs) Handles m_PointManager.PropertyChanging
            If Disposed Then
                Return
            End If

            RaiseEvent PropertyChanging(Me, e)

        End Sub

#Disable Warning IDE1006 ' Naming Styles: For compatibility with interfaces
        Public Function IsUpdating() As Boolean
#Enable Warning IDE1006 ' Naming Styles
            ' Batch-update flag. Handlers in this file skip their repaint while it is set.
            Return m_Updating
        End Function

#Disable Warning IDE1006 ' Naming Styles: For compatibility with interfaces
        Public Function IsPaintShapeShadow() As Boolean
#Enable Warning IDE1006 ' Naming Styles
            Return m_PaintShadow
        End Function
#Disable Warning IDE1006 ' Naming Styles: For compatibility with interfaces
        Public Function IsNoShadowOnShape() As Boolean
#Enable Warning IDE1006 ' Naming Styles
            ' True when the Shadow bit is clear or the AntiShadow bit is set. For example, Shadow
            ' Or AntiShadow gives True, and Shadow alone gives False.
            Return (PaintMode And PaintMode.Shadow) = 0 OrElse (PaintMode And PaintMode.AntiShadow) <> 0
        End Function

        Public Sub AddUpdatingOrderShapes(value As Shape)
            ' The queue holds each shape at most once, so UpdateShapeOrder reorders it a single
            ' time.
            If Not m_UpdatingOrderShapes.Contains(value) Then
                m_UpdatingOrderShapes.Add(value)
            End If
        End Sub

        ''' <summary>
        ''' Reorders the queued shapes that still have UpdatingOrder set, then empties the queue. It
        ''' then brings every selected shape to the front, and the master selection last, so the
        ''' master ends up on top.
        ''' </summary>
        Public Sub UpdateShapeOrder()
            Dim vStart As Long
            If m_UpdatingOrderShapes.Count > 0 Then
                vStart = Environment.TickCount
                For Each vShape As Shape In m_UpdatingOrderShapes
                    If vShape.UpdatingOrder Then
                        vShape.UpdateOrder()
                    End If
                Next
                If Logger.IsDebugEnabled Then
                    ' TickCount is in milliseconds, so dividing by 1000 logs seconds. For example,
                    ' 1500 ticks logs 1.5.
                    Logger.Debug("Updates shapes order (Count {0}) used {1} seconds", m_UpdatingOrderShapes.Count, (Environment.TickCount - vStart) / 1000)
                End If
                m_UpdatingOrderShapes.Clear()
            End If
            For Each vSelected As Shape In m_SelectedShapes
                Me.Shapes.BringToFront(vSelected)
            Next
            If SelectedShape IsNot Nothing Then
                Me.Shapes.BringToFront(SelectedShape)
            End If
        End Sub

        Private Sub MouseAtRegion(e As System.Windows.Forms.MouseEventArgs)
            Dim vNewResult As MouseRegionEventArgs = GetRegionType(e, True)
            ' With branch code hidden, a hit on a left or right edge counts as inside, so those
            ' edges offer no horizontal resize. Any other hit loses its IsBlock and IsArc bits, so
            ' Top Or IsBlock (16401) becomes Top (1).
            If (m_LockType And EditorLockType.Hide_BranchCode) > 0 Then
                If (vNewResult.Index And MouseInShape.Left) > 0 OrElse
                    (vNewResult.Index And MouseInShape.Right) > 0 Then
                    vNewResult.Index = MouseInShape.InSide
                Else
                    vNewResult.Index = vNewResult.Index And Not (MouseInShape.IsBlock Or MouseInShape.IsArc)
                End If
            End If
            'Determine the region's type at the mouse location 
            If (m_MouseEventHolder.Index <> vNewResult.Index) Then
                RaiseEvent CursorChange(Me, New CursorChangeEventArgs(vNewResult.Index, vNewResult.Object, My.Computer.Keyboard.CtrlKeyDown))
                m_MouseEventHolder = vNewResult
            End If
        End Sub

        Public Sub OnSelectedLinksChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
            RaiseEvent SelectedLinksChanged(sender, e)
        End Sub

        Private Sub Scrollbars_GotFocus(sender As Object, e As EventArgs) Handles m_HScrollbar.GotFocus, m_VScrollbar.GotFocus
            ' When shapes are selected, focus goes straight back to the editor, so scrollbars do
            ' not keep keyboard focus.
            If m_SelectedShapes.Count > 0 Then
                m_GraphEditor.Focus()
            End If
        End Sub


        ''' <summary>
        ''' Gets the image from the selection area.
        ''' </summary>
        ''' <returns>An image</returns>
        ''' <remarks></remarks>
#Disable Warning IDE1006 ' Naming Styles: For compatibility with interfaces
        Public Function GetImageFromSelection() As Image
#Enable Warning IDE1006 ' Naming Styles
            Return ImageManager.GetImageFromSelection()
        End Function

        ''' <summary>
        ''' Expand or collapse a block (BranchBlock or MacroCode)
        ''' </summary>
        ''' <param name="block"></param>
        ''' <remarks></remarks>
        Friend Sub ToggleCollapsibleBlockState(block As Blocks.Block)
            ' The selection is checked before the swap, because afterwards the selected object may
            ' no longer be in Shapes.
            Dim isselected As Boolean = (block Is m_SelectedShape OrElse (block.ReferencedBlock IsNot Nothing AndAlso block.ReferencedBlock Is m_SelectedShape))
            Dim expandedBlock As Blocks.Block = Nothing
            If block.ReferencedBlock IsNot Nothing Then
                ' From a block and its reference, this picks the expanded and the collapsed member
                ' by type. Whichever of the two is currently in Shapes is replaced by the other.
                Dim regularBlock = If(TypeOf block Is Blocks.CollapsedBlock, block.ReferencedBlock, block)
                Dim collapsedBlock = DirectCast(If(TypeOf block Is Blocks.CollapsedBlock, block, block.ReferencedBlock), Blocks.CollapsedBlock)
                If Me.Shapes.Contains(regularBlock) Then
                    Me.Shapes.Replace(regularBlock, collapsedBlock)
                    collapsedBlock.Update()
                    expandedBlock = collapsedBlock
                Else
                    Me.Shapes.Replace(collapsedBlock, regularBlock)
                    regularBlock.UpdateBounds()
                    expandedBlock = regularBlock
                End If
            ElseIf block.Collapsible Then
                ' A collapsible block with no reference yet gets its collapsed form built and
                ' swapped in.
                expandedBlock = block.GetCollapsedBlock()
                Me.Shapes.Replace(block, expandedBlock)
            End If
            If isselected Then
                ' The master selection moves to the block that is now shown.
                ChangeSelectedMasterShape(expandedBlock)
            End If
            RedrawGraphEditorImage()
        End Sub
#Disable Warning IDE1006 ' Naming Styles: For compatibility with interfaces
        Private Sub SetPercentProperty(value As Single)
#Enable Warning IDE1006 ' Naming Styles
            ' Nothing happens when the zoom is unchanged. Otherwise listeners may cancel the
            ' change, or replace NewValue, before it is stored.
            If m_Percent <> value Then
                Dim vChangingArgs As New PropertyChangingEventArgs(value, m_Percent, NameOf(Percent))
                If CanChangePercentProperty(vChangingArgs) Then

                    ' The value stored is the one from the event arguments after the handlers ran,
                    ' not necessarily the value passed in.
                    m_Percent = CSng(vChangingArgs.NewValue)
                    RaiseEvent PropertyChanged(Me,
                                New PropertyChangedEventArgs(Me, NameOf(Percent),
                                                             vChangingArgs.OldValue,
                                                             vChangingArgs.NewValue))
                End If
            End If
        End Sub

        Private Function CanChangePercentProperty(e As PropertyChangingEventArgs) As Boolean
            ' The same arguments object goes to every handler, and any handler setting Cancel
            ' blocks the change.
            RaiseEvent PropertyChanging(Me, e)
            Return Not e.Cancel
        End Function


#Disable Warning IDE1006 ' Naming Styles: For compatibility with interfaces
        Public Sub OnLogicRegionChanged(ByVal fromRegion As Rectangle, ByVal toRegion As Rectangle)
#Enable Warning IDE1006 ' Naming Styles
            If m_GraphEditor IsNot Nothing Then

                ' Repainting the union of the old and new regions clears the area that was left as
                ' well as the area now covered.
                RedrawGraphEditorImage(Rectangle.Round(ClientRectangleFToWindow(Rectangle.Union(fromRegion, toRegion))))

            End If

        End Sub

        Public Sub SelectAllLinks()
            ' All links are added first and the editor is redrawn once at the end.
            For Each o As Link In Links
                Me.SelectedLinks.Add(o)
            Next
            RedrawGraphEditorImage()
        End Sub
        ''' <summary>
        ''' Collects the shapes and links affected by one mouse action, so that only the matching
        ''' screen area needs to be repainted.
        ''' </summary>
        Private Structure ActionDialog
            Public Index As MouseActions
            Public Shapes As List(Of Shape)
            Public Links As List(Of Link)
            Public Refresh As Boolean

            ''' <summary>
            ''' The lists exist only when built through this constructor. The default structure
            ''' value leaves them Nothing.
            ''' </summary>
            Sub New(refreshNeeded As Boolean)
                Me.Shapes = New List(Of Shape)
                Me.Links = New List(Of Link)
                Me.Refresh = refreshNeeded

            End Sub
            Public Function IsRefresh() As Boolean
                ' A refresh is needed when any shape or link was collected, or when the flag was
                ' set.
                Return Shapes.Count > 0 OrElse Me.Links.Count > 0 OrElse Me.Refresh
            End Function
            Public Function GetRegions(location As PointF, percent As Single, completregion As RectangleF) As Region
                Return GetRegions(location, percent, Rectangle.Empty, completregion)
            End Function
            Public Function GetRegions(location As PointF, percent As Single, baseRegion As RectangleF, completregion As RectangleF) As Region
                Dim vRes As New Region(baseRegion)
                Dim xlocation As Single = -location.X * percent
                Dim ylocation As Single = -location.Y * percent
                ' Selection rectangles are widened by one screen pixel in logical units when
                ' zoomed in. At percent 2, s1 is 0.5, so (10,10,20,20) becomes (9.5,9.5,21,21). At
                ' percent 1 or below, no margin is added.
                Dim s1 As Single = CSng(IIf(percent > 1, 1 / percent, 0))
                Dim s2 As Single = 2 * s1
                For Each sh As Shape In Shapes
                    vRes.Union(GetAdjustRectangleF(sh.GetSelectedRegionRectangle(), s1, s2))
                Next
                For Each l As Link In Links
                    vRes.Union(l.Region)
                    vRes.Union(l.InputPort.GetOccupiedRegion())
                    vRes.Union(l.OutputPort.GetOccupiedRegion())
                    vRes.Union(l.Region)
                Next
                ' The region is clipped to the full region, then mapped by (p - location) *
                ' percent. At location (100,50) and percent 2, the logical point (110,60) maps to
                ' (20,20).
                vRes.Intersect(completregion)
                Using trans As New Matrix(percent, 0, 0, percent, xlocation, ylocation)
                    vRes.Transform(trans)
                End Using
                Return vRes
            End Function

            Private Function GetAdjustRectangleF(rect As RectangleF, p As Single, s As Single) As RectangleF
                Return New RectangleF(rect.X - p, rect.Y - p, rect.Width + s, rect.Height + s)
            End Function

        End Structure

        Friend Delegate Sub CursorChangeEventHandler(sender As Object, e As CursorChangeEventArgs)
        Public Delegate Sub ImageRedrawnEventHandler(sender As Object, e As RedrawEventArgs)

        Private Enum IntervalStatus As Integer
            NoIntersection
            Equal
            FirstIncludedInSecond
            SecondIncludedInFirst
            [Else]
        End Enum

        Friend Delegate Sub KeyBoardChangedEventHandler(sender As Object, e As KeyChangeEventArgs)
        Public Delegate Sub LinkCreatingEventHandler(sender As Object, e As LinksCreatingEventArgs)
        Public Delegate Sub LinkReconnectedEventHandler(sender As Object, e As LinkReconnectedEventArgs)
        Public Delegate Sub MouseDownEventHandler(sender As Object, e As MouseEventArgs)
        Public Delegate Sub MouseMoveEventHandler(sender As Object, e As MouseEventArgs)
        Public Delegate Sub MouseUpEventHandler(sender As Object, e As MouseEventArgs)
        Public Delegate Sub ObjectsPropertyChangedEventHandler(sender As Object, e As ObjectsPropertyChangedEventArgs)
        Public Delegate Sub PageLoadFinishedEventHandler(sender As Object, e As EventArgs)
        ''' <summary>
        ''' Used by OnPropertyChanged to re-invoke itself on the control's thread.
        ''' </summary>
        Private Delegate Sub PropertyChangedCallback(sender As Object, e As PropertyChangedEventArgs)
        Public Delegate Sub PropertyChangedEventHandler(sender As Object, e As PropertyChangedEventArgs)
        Public Delegate Sub PropertyChangingEventHandler(sender As Object, e As PropertyChangingEventArgs)
        Private Delegate Sub RefreshCallback(region As RectangleF, g As System.Drawing.Graphics)
        Public Delegate Sub SelectedLinksChangedEventHandler(sender As Object, e As SelectionChangedEventArgs)
        Public Delegate Sub SelectedMasterChangedEventHandler(sender As Object, e As SelectMasterChangedEventArgs)
        Public Delegate Sub SelectedRegionChangedEventHandler(sender As Object, e As SelectionRegionChangedEventArgs)
        Public Delegate Sub SelectedShapesChangedEventHandler(sender As Object, e As SelectionChangedEventArgs)
        Public Delegate Sub ShapeCopyEventHandler(sender As Object, e As ShapeCopyCollectionEventArgs)
        Private Delegate Sub ShowValueCallback(outputPort As IOutputPort, numericValue As Single, formattedValue As String)
    End Class
End Namespace
