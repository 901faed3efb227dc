' Tests whether model objects fall inside the scrolled, zoomed viewport, blinks one shape, and
' tears down or empties the editor's shape, link, port and region collections. It also computes
' bounding rectangles for the shapes and draws region overlays and fields straight onto the editor
' control. It maps mouse positions to cursor directions and handles the editor control's paint,
' mouse-down and key-up events. Model objects are resolved to graphic shapes through
' GetGraphicShape. Viewport rectangles come from PointManager, converted FromZoom and shifted by
' the page offset. All on-control drawing goes through m_GraphEditor.CreateGraphics, so it works
' only until Dispose sets m_GraphEditor to Nothing.
Imports System.Drawing.Drawing2D
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Model
Imports ModelShapes = Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Graphics.Edit.Links
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Edit.Links.Regions
Imports Braretix.Gpl.Graphics.Edit.Events
Imports MouseEventArgs = System.Windows.Forms.MouseEventArgs
Namespace Edit
Partial Public Class GlobalManager
    Implements IDisposable

    ''' <summary>
    ''' A Nothing item counts as visible. Otherwise the item is visible only when its bounds and the
    ''' viewport overlap with a positive width and height, so bounds that merely touch the viewport
    ''' edge return False.
    ''' </summary>
    Public Function IsVisible(ByVal item As ModelShapes.IGraphicalObject) As Boolean
        If item Is Nothing Then Return True
        ' The scroll origin and the editor size are converted from zoomed pixels to logic units,
        ' and the next line subtracts the page location so the rectangle uses the same coordinates
        ' as item.Bounds.
        Dim screenRegion As Rectangle = PointManager.GetRectangle(New Rectangle(PointManager.GetScrollPoint, Me.GraphicEditor.Size), PointConvertMode.FromZoom)
        screenRegion.Location = screenRegion.Location - PointManager(Locations.Page)
        Dim itemRegion As Rectangle = item.Bounds

        Dim interected As Rectangle = Rectangle.Intersect(itemRegion, screenRegion)
        ' Example: bounds (0,0,10,10) against a viewport starting at X=10 intersect with width 0,
        ' so the result is False.
        If interected.Width > 0 AndAlso interected.Height > 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Checks a whole group of objects. Empty combined bounds, which include an empty list, count
    ''' as visible.
    ''' </summary>
    Public Function IsVisible(ByVal items As List(Of ModelShapes.IGraphicalObject)) As Boolean
        Dim itemsReigon As Rectangle = Me.GetBounds(items)
        If itemsReigon.IsEmpty Then Return True
        Dim screenRegion As Rectangle = PointManager.GetRectangle(New Rectangle(PointManager.GetScrollPoint, Me.GraphicEditor.Size), PointConvertMode.FromZoom)
        screenRegion.Location = screenRegion.Location - PointManager(Locations.Page)
        Dim interected As Rectangle = Rectangle.Intersect(itemsReigon, screenRegion)
        ' The overlap must be wider than the vertical scrollbar and taller than the horizontal
        ' scrollbar; if VScrollbar1.Width is 17, an overlap 17 wide returns False.
        If interected.Width <= Me.VScrollbar1.Width OrElse interected.Height <= Me.HScrollbar1.Height Then Return False
        ' A bounding-box overlap is not enough: at least one object's own shape must intersect the
        ' overlap. Objects with no graphic shape are skipped.
        For Each item As ModelShapes.IGraphicalObject In items
            Dim currentShape As Shape = Me.GetGraphicShape(item)
            If currentShape IsNot Nothing AndAlso currentShape.IntersectWith(interected) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Does nothing for an object with no graphic shape or with a disposed shape. Otherwise the
    ''' shape is raised to the top of the z-order and becomes the only selection, selected links are
    ''' cleared, and the editor image is redrawn before the image manager starts blinking with the
    ''' caller's timer.
    ''' </summary>
    Public Sub BlinkShape(ByVal item As ModelShapes.IGraphicalObject, ByVal blinkTimer As System.Windows.Forms.Timer)
        Dim currentShape As Shape = Me.GetGraphicShape(item)
        If currentShape Is Nothing OrElse currentShape.Disposed Then Return
        If Logger.IsDebugEnabled Then Logger.Debug("Blinks the shape {0}.", currentShape.Name)
        Me.Shapes.BringToFront(currentShape)
        Me.SelectedShapes.Clear()
        Me.SelectedShapes.Add(currentShape)
        Me.SelectedLinks.Clear()
        Me.RedrawGraphEditorImage()
        Me.m_ImageManager.BlinkShape(currentShape, blinkTimer)

    End Sub

#Region "Private, Public, Protected Members"



#End Region

    ''' <summary>
    ''' The color, format, region and link managers are disposed without null checks, so they must
    ''' exist when Dispose runs. Other members are checked for Nothing, disposed where they hold
    ''' resources, and then released.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_MouseMove = Nothing

        m_ColorManager.Dispose()
        m_FormatManager.Dispose()
        If Me.m_ImageManager IsNot Nothing Then
            Me.m_ImageManager.Dispose()
            Me.m_ImageManager = Nothing
        End If
        m_RegionManager.Dispose()
        If Me.m_PointManager IsNot Nothing Then
            Me.m_PointManager.Dispose()
            Me.m_PointManager = Nothing
        End If
        Me.m_LinkManager.Dispose()
        If Me.m_SelectedShapes IsNot Nothing Then
            Me.m_SelectedShapes.Clear()
            Me.m_SelectedShapes = Nothing
        End If
        If Me.m_SelectedLinks IsNot Nothing Then
            Me.m_SelectedLinks.ClearItems()
            Me.m_SelectedLinks = Nothing
        End If

        If Me.m_Shapes IsNot Nothing Then
            ' Each shape is disposed before the collection is emptied, because Clear alone would
            ' only drop the references.
            For Each currentShape As Shape In Me.m_Shapes
                currentShape.Dispose()
            Next
            Me.m_Shapes.Clear()
            Me.m_Shapes = Nothing
        End If
        If Me.m_Links IsNot Nothing Then
            For Each currentLink As Link In Me.m_Links
                currentLink.Dispose()
            Next
            Me.m_Links.Clear()
            Me.m_Links = Nothing
        End If
        If Me.m_Fields IsNot Nothing Then
            Me.m_Fields.Dispose()
            Me.m_Fields = Nothing
        End If
        If Me.m_Regions IsNot Nothing Then
            For Each regionItem As RegionRectangle In Me.m_Regions
                regionItem.Dispose()
            Next
            Me.m_Regions.Clear()
            Me.m_Regions = Nothing
        End If
        If Me.m_InputPorts IsNot Nothing Then
            For Each inPort As InputPort In Me.m_InputPorts.Values
                inPort.Dispose()
            Next
            Me.m_InputPorts.Clear()
            Me.m_InputPorts = Nothing
        End If
        If Me.m_OutputPorts IsNot Nothing Then
            For Each outPort As OutputPort In Me.m_OutputPorts.Values
                outPort.Dispose()
            Next
            Me.m_OutputPorts.Clear()
            Me.m_OutputPorts = Nothing
        End If
        If Me.m_ShapeChangedBound IsNot Nothing Then
            Me.m_ShapeChangedBound.Clear()
            Me.m_ShapeChangedBound = Nothing
        End If


        If Me.m_PrintDocument IsNot Nothing AndAlso Not Me.m_PrintDocument.Disposed Then
            Me.m_PrintDocument.Dispose()
        End If
        ' The key-down handler is removed while m_GraphEditor is still set, which is before it is
        ' cleared near the end of this method.
        If Me.m_GraphEditor IsNot Nothing Then RemovePicKeyDownHandler()

        If m_PrintDocument IsNot Nothing Then
            m_PrintDocument.Dispose()
            m_PrintDocument = Nothing
        End If
        If m_HScrollbar IsNot Nothing Then
            m_HScrollbar.Dispose()
            m_HScrollbar = Nothing
        End If
        If m_Corner IsNot Nothing Then
            m_Corner.Dispose()
            m_Corner = Nothing
        End If
        If m_VScrollbar IsNot Nothing Then
            m_VScrollbar.Dispose()
            m_VScrollbar = Nothing
        End If

        Me.m_CombinedBlock = Nothing
        Me.m_Document = Nothing
        If Me.m_SelectedShape IsNot Nothing Then
            Me.m_SelectedShape.Dispose()
            Me.m_SelectedShape = Nothing
        End If
        If Me.m_Font IsNot Nothing Then
            Me.m_Font.Dispose()
            Me.m_Font = Nothing
        End If

        Me.m_ThumbnailBox = Nothing

        Me.m_ShapeTouched = Nothing
        Me.m_LinkTouched = Nothing

        Me.m_MouseEventHolder = Nothing


        Me.m_Thumbnail = Nothing
        Me.m_GraphEditor = Nothing
        ' The disposed flag is set only after every member has been released.
        m_Disposed = True
    End Sub

    ''' <summary>
    ''' Disposes every region rectangle but keeps the m_Regions list object so it can be refilled,
    ''' then has the region manager drop its own regions too.
    ''' </summary>
    Private Sub DisposeRegions()
        If Me.m_Regions IsNot Nothing Then
            For Each regionItem As RegionRectangle In Me.m_Regions
                regionItem.Dispose()
            Next
            Me.m_Regions.Clear()
        End If
        If Me.m_RegionManager IsNot Nothing Then Me.m_RegionManager.ClearRegions()
    End Sub

    ''' <summary>
    ''' Empties the collections without disposing shapes or links. Ports are cleared rather than
    ''' disposed, and the dictionaries are kept.
    ''' </summary>
    Public Sub Clear()
        ' m_SelectedShapes being non-Nothing is taken to mean that m_Shapes, m_Links and
        ' m_SelectedLinks exist as well. After Dispose all four are Nothing, so this block is
        ' skipped.
        If Me.m_SelectedShapes IsNot Nothing Then
            Me.m_SelectedShapes.Clear()
            Me.m_Shapes.Clear()
            Me.m_Links.Clear()
            Me.m_SelectedLinks.ClearItems()
        End If
        If Me.m_OutputPorts IsNot Nothing Then
            For Each outPort As OutputPort In Me.m_OutputPorts.Values
                outPort.Clear()
            Next
            Me.m_OutputPorts.Clear()
        End If
        If Me.m_InputPorts IsNot Nothing Then
            For Each inPort As InputPort In Me.m_InputPorts.Values
                inPort.Clear()
            Next
            Me.m_InputPorts.Clear()
        End If
        If Me.m_ShapeChangedBound IsNot Nothing Then
            Me.m_ShapeChangedBound.Clear()
        End If
        If Me.m_Regions IsNot Nothing Then
            Me.m_Regions.Clear()
        End If
    End Sub


    ''' <summary>
    ''' Deselects first, while the items still exist, then empties shapes and links and resets the
    ''' mouse action. The document and combined block references are dropped without being disposed.
    ''' </summary>
    Private Sub ClearAllObjects()
        DeselectAll()
        Me.m_Shapes.Clear()
        Me.m_Links.Clear()
        Me.MouseAction = Enums.MouseActions.No
        Me.m_SelectedShape = Nothing

        Me.m_Document = Nothing
        Me.m_CombinedBlock = Nothing
    End Sub
    Public Sub Print(ByVal g As System.Drawing.Graphics, ByVal logicRegion As Rectangle, ByVal printPercent As Single, ByVal drawGrid As Boolean, ByVal translateLocation As PointF)
        ImageManager.Print(g, logicRegion, printPercent, drawGrid, translateLocation)
    End Sub

    ''' <summary>
    ''' A previous print document that is not yet disposed is disposed before it is replaced, so
    ''' only one is held at a time.
    ''' </summary>
    Public Sub Print(ByVal document As Printing.PrintDocument)
        If Me.m_PrintDocument IsNot Nothing AndAlso Not Me.m_PrintDocument.Disposed Then Me.m_PrintDocument.Dispose()
        Me.m_PrintDocument = New Images.PrintDocument(Me, document)
    End Sub

    Public Sub Print(ByVal document As Printing.PrintDocument, ByVal drawGrid As Boolean)
        If Me.m_PrintDocument IsNot Nothing AndAlso Not Me.m_PrintDocument.Disposed Then Me.m_PrintDocument.Dispose()
        Me.m_PrintDocument = New Images.PrintDocument(Me, document, drawGrid)
    End Sub

    ''' <summary>
    ''' Returns the largest Right and the largest Bottom over all shapes, starting from (0,0), so
    ''' negative coordinates never shrink the result and no shapes gives Size(0,0). Example: shapes
    ''' (10,10,20,5) and (5,40,10,10) give (30,50).
    ''' </summary>
    Friend Function CeilingSize() As Size
        Dim ceiling As New Size(0, 0)
        For Each currentShape As Shape In Me.m_Shapes

            Dim itemArea As Rectangle = currentShape.GetBounds
            If itemArea.Right > ceiling.Width Then ceiling.Width = itemArea.Right
            If itemArea.Bottom > ceiling.Height Then ceiling.Height = itemArea.Bottom
        Next

        Return ceiling
    End Function


    ''' <summary>
    ''' Unions the shape bounds by adding each one to a GraphicsPath and taking the path's bounds.
    ''' </summary>
    Friend Function CeilingRectangle(ByVal inPageOnly As Boolean) As Rectangle
        Using gPath As New GraphicsPath
            If inPageOnly Then
                Dim pageRec As New Rectangle(Point.Empty, Size(Sizes.Page))
                ' In page-only mode this 1x1 rectangle at the origin keeps (0,0) in the result and
                ' gives the path content even when no shape lies on the page.
                gPath.AddRectangle(New Rectangle(0, 0, 1, 1))
                For Each currentShape As Shape In Me.m_Shapes
                    ' Each shape is clipped to the page, which starts at the origin and has
                    ' Size(Sizes.Page); shapes wholly off the page add nothing.
                    Dim itemArea As Rectangle = Rectangle.Intersect(currentShape.GetBounds, pageRec)
                    If itemArea.IsEmpty = False Then gPath.AddRectangle(itemArea)
                Next
            Else
                For Each currentShape As Shape In Me.m_Shapes
                    gPath.AddRectangle(currentShape.GetBounds)
                Next
            End If

            Return Rectangle.Round(gPath.GetBounds)
        End Using

    End Function


    ''' <summary>
    ''' Records the hit area of a clicked port. A value that is not a Port is ignored, and a port
    ''' without a Block parent uses its own bounds.
    ''' </summary>
    Private Sub SaveClickedPort(ByVal value As Object)
        Dim clickedPort As Port = TryCast(value, Port)
        If clickedPort Is Nothing Then Return
        Dim parentBlock As Block = TryCast(clickedPort.Parent, Block)
        If parentBlock Is Nothing Then
            m_TouchedPortBounds = clickedPort.GetBounds
        Else

            ' On a block, input ports take the left half of the block when it also has outputs,
            ' and output ports take the right half when it also has inputs. Example: block
            ' (100,50,60,40), output port, inputs present gives (130,50,30,40). Integer division
            ' means a width of 61 also gives 30.
            Dim bounds As Rectangle = parentBlock.GetBounds
            Select Case clickedPort.TypeIndex
                Case ShapeTypes.InputPort
                    If parentBlock.OutputPorts.Count > 0 Then bounds.Width = bounds.Width \ 2
                Case ShapeTypes.OutputPort
                    If parentBlock.InputPorts.Count > 0 Then
                        bounds.Width = bounds.Width \ 2
                        bounds.X = bounds.X + bounds.Width
                    End If
            End Select
            m_TouchedPortBounds = bounds
        End If

        ' Only the touched field that matches the port's type is overwritten; the other keeps its
        ' earlier value.
        Select Case True
            Case TypeOf value Is InputPort
                m_TouchedInputPort = DirectCast(value, InputPort)
            Case TypeOf value Is OutputPort
                m_TouchedOutputPort = DirectCast(value, OutputPort)
        End Select

    End Sub

    ''' <summary>
    ''' The scale is added first and the translation second, so points are shifted before they are
    ''' scaled. With Percent 2 and visible origin (100,50), logic point (110,60) becomes (10,10) and
    ''' then (20,20) on the control.
    ''' </summary>
    Friend Sub PrintFields()
        Using g As System.Drawing.Graphics = Me.m_GraphEditor.CreateGraphics
            Dim screenRegion As Rectangle = PointManager.GetWorkRectangle
            screenRegion = PointManager.GetRectangle(screenRegion, PointConvertMode.FromZoom)
            screenRegion.Location = screenRegion.Location - PointManager(Locations.Page)
            g.ScaleTransform(Me.Percent, Me.Percent)
            g.TranslateTransform(-screenRegion.X, -screenRegion.Y)
            m_Fields.Print(g)
        End Using

    End Sub

#Region "Region "

    ''' <summary>
    ''' An index from 0 to 3 is cast to Sides and only that side's regions are drawn. Any other
    ''' value draws the regions of every Sides value.
    ''' </summary>
    Friend Sub DrawSelectedBlocks(ByVal defaultIndex As Integer)
        If Me.m_SelectedShape Is Nothing Then Return
        Dim selectedBlock As Shape = Me.m_SelectedShape
        Using g As System.Drawing.Graphics = Me.m_GraphEditor.CreateGraphics
            g.SmoothingMode = SmoothingMode.HighSpeed
            Select Case defaultIndex
                Case 0 To 3
                    Me.m_RegionManager.DrawRegions(g, selectedBlock.Regions(CType(defaultIndex, Sides)))
                Case Else
                    For Each item As Sides In [Enum].GetValues(GetType(Sides))
                        Me.m_RegionManager.DrawRegions(g, selectedBlock.Regions(item))
                    Next
            End Select
        End Using
    End Sub

    Friend Sub DrawInputRegion(ByVal block As Block)
        Using g As System.Drawing.Graphics = Me.m_GraphEditor.CreateGraphics
            Me.m_RegionManager.DrawRegions(g, block.InputRegionCollection)
        End Using
    End Sub

    Friend Sub DrawSelectedRegion(ByVal e As MouseEventArgs)
        Using g As System.Drawing.Graphics = Me.m_GraphEditor.CreateGraphics

            Me.m_RegionManager.DrawSelectedRegions(g, e)
        End Using
    End Sub

    Friend Sub DrawOutputRegion(ByVal block As Block)
        Using g As System.Drawing.Graphics = Me.m_GraphEditor.CreateGraphics
            Me.m_RegionManager.DrawRegions(g, block.OutputRegionCollection)
        End Using
    End Sub

    Friend Sub ClearRegions()
        Me.m_RegionManager.ClearRegions()
    End Sub


    Friend Sub DrawRegion(ByVal g As System.Drawing.Graphics)
        ' Returns early when m_IsBasicLinkMode is True, because Not True converts to 0. Regions
        ' are therefore drawn only outside that mode.
        If (Not Me.m_IsBasicLinkMode) = 0 Then Return
        m_RegionManager.DrawRegions(g, m_Regions)
    End Sub


    ''' <summary>
    ''' Uses the same scale-then-translate setup as PrintFields, so regions stored in logic
    ''' coordinates land on their visible position.
    ''' </summary>
    Friend Sub DrawRegion()
        If (Not Me.m_IsBasicLinkMode) = 0 Then Return
        Using g As System.Drawing.Graphics = Me.m_GraphEditor.CreateGraphics
            Dim screenRegion As Rectangle = PointManager.GetWorkRectangle
            screenRegion = PointManager.GetRectangle(screenRegion, PointConvertMode.FromZoom)
            screenRegion.Location = screenRegion.Location - PointManager(Locations.Page)
            g.ScaleTransform(Me.Percent, Me.Percent)
            g.TranslateTransform(-screenRegion.X, -screenRegion.Y)
            m_RegionManager.DrawRegions(g, m_Regions)
        End Using
    End Sub
#End Region


    ''' <summary>
    ''' Writes a link's endpoints to the log only when debug logging is on; it reads the port and
    ''' block names at both ends.
    ''' </summary>
    Private Sub PrintLink(ByVal link As ModelShapes.Blocks.Link)
        If Logger.IsDebugEnabled = False Then Return
        Logger.Debug(String.Format("Link from port {0}  of block: {1} to port {2} of block: {3}", _
                                     link.FromPort.Name, link.FromPort.Block.Name, link.ToPort.Name, link.ToPort.Block.Name))
    End Sub


#Region "Optimize region rectangle "

    ''' <summary>
    ''' Recomputes the working rectangle over all shapes, starting from a 1x1 rectangle at the
    ''' origin.
    ''' </summary>
    Friend Sub SetOptimizedRegionRectangle()
        UpdateOptimalRegionRectangle(New Rectangle(0, 0, 1, 1), Me.Shapes)
    End Sub


    ''' <summary>
    ''' Each shape is widened by 40 grid cells on every side. With a 10x10 grid, a shape at
    ''' (100,100,50,50) becomes (-300,-300,850,850).
    ''' </summary>
    Friend Sub UpdateOptimalRegionRectangle(ByVal baseRectangle As Rectangle, ByVal shapeItems As ShapeCollection)

        Dim location As Point = New Point(Size(Sizes.Grid).Width * 40, Size(Sizes.Grid).Height * 40)
        Dim sizeOffSet As Size = New Size(location.X * 2, location.Y * 2)
        Using gPath As New GraphicsPath()
            gPath.AddRectangle(baseRectangle)
            ' This 1x1 rectangle one grid cell above and left of the origin keeps that point
            ' inside the working area.
            gPath.AddRectangle(New Rectangle(0 - Size(Sizes.Grid).Width, 0 - Size(Sizes.Grid).Height, 1, 1))
            For Each currentShape As Shape In shapeItems
                Dim itemArea As Rectangle = currentShape.GetBounds
                itemArea.Location = itemArea.Location - location
                itemArea.Size = itemArea.Size + sizeOffSet
                gPath.AddRectangle(itemArea)
            Next
            Dim rec As Rectangle = Rectangle.Round(gPath.GetBounds)

            ' Only the location is snapped to the grid; the size from the path bounds is kept as
            ' is.
            rec.Location = Me.Fields.GetLocationOnGrid(rec.Location)
            Me.WorkingRectangle = rec
        End Using
    End Sub

#End Region

    ''' <summary>
    ''' Converts a window-pixel rectangle to logic coordinates and then fits the view with the same
    ''' routine as FitWindowToLogicRegion.
    ''' </summary>
    Public Function FitWindowToWindowRegion(ByVal windowRegion As Rectangle, ByVal zoomIndex As ZoomFits) As Boolean
        Return FitWindowToLogicRegion(PointManager.GetLogicRectangleFromMouseEvent(windowRegion), zoomIndex)
    End Function
    Public Function FitWindowToLogicRegion(ByVal logicRegion As Rectangle, ByVal zoomIndex As ZoomFits) As Boolean
        Return PointManager.FitWindowToLogicRegion(logicRegion, zoomIndex)
    End Function

    Public Sub RaiseCursorEvent(ByVal sender As Object, _
                   ByVal e As Events.CursorChangeEventArgs)
        RaiseEvent CursorChange(sender, e)
    End Sub

    Public Sub RaiseKeyBoardChanged(ByVal sender As Object, _
                   ByVal e As Events.KeyChangeEventArgs)
        RaiseEvent KeyBoardChanged(sender, e)
    End Sub

    Public Sub OnSetMouseIcon(ByVal p As Point, ByVal rect As Rectangle)
        ' Always reports LinkMovingSideOutput, together with the direction of p relative to rect
        ' and whether Ctrl is held at that moment.
        RaiseCursorEvent(Me, New CursorChangeEventArgs(MouseInShape.LinkMovingSideOutput, Me.GetMouseIconIndex(p, rect), My.Computer.Keyboard.CtrlKeyDown))
    End Sub

    ''' <summary>
    ''' Sorts p into a 3x3 grid around rect: left, inside or right, combined with above, inside or
    ''' below. Both edges count as inside, including Right and Bottom. Example: rect (10,10,20,20)
    ''' and p (5,35) give Left Or Bottom.
    ''' </summary>
    Private Function GetMouseIconIndex(ByVal p As Point, ByVal rect As Rectangle) As RuntimeLinkDirection
        Select Case p.X
            Case Is < rect.Left
                Select Case p.Y
                    Case Is < rect.Top
                        Return RuntimeLinkDirection.Left Or RuntimeLinkDirection.Top
                    Case rect.Top To rect.Bottom
                        Return RuntimeLinkDirection.Left
                    Case Else
                        Return RuntimeLinkDirection.Left Or RuntimeLinkDirection.Bottom
                End Select
            Case rect.Left To rect.Right
                Select Case p.Y
                    Case Is < rect.Top
                        Return RuntimeLinkDirection.Top
                    Case rect.Top To rect.Bottom
                        Return RuntimeLinkDirection.Center
                    Case Else
                        Return RuntimeLinkDirection.Bottom
                End Select
            Case Else
                Select Case p.Y
                    Case Is < rect.Top
                        Return RuntimeLinkDirection.Right Or RuntimeLinkDirection.Top
                    Case rect.Top To rect.Bottom
                        Return RuntimeLinkDirection.Right
                    Case Else
                        Return RuntimeLinkDirection.Right Or RuntimeLinkDirection.Bottom
                End Select
        End Select
    End Function

#Region "Private Method"

    ''' <summary>
    ''' Releasing any key redraws the selected items when a moving port is selected and the mouse is
    ''' down, so the drag image follows the new Ctrl state.
    ''' </summary>
    Private Sub m_GraphEditor_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_GraphEditor.KeyUp
        ResetLinkiMode()
    End Sub

    Private Sub GraphEditor_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles m_GraphEditor.Paint
        ' An empty clip area has nothing to repaint. The first real paint centers the page once,
        ' and PageLoaded stops this from happening again.
        If e.ClipRectangle.Width <= 0 OrElse e.ClipRectangle.Height <= 0 Then Return
        If PageLoaded = False Then
            PointManager.CenterPage()
            PageLoaded = True
        End If
        If Logger.IsDebugEnabled Then
            Logger.Debug(String.Format("Editor {0} receives Paint at region {1} and the current window size is {2} and the call count {3}", Index, e.ClipRectangle.ToString, Me.GraphicEditor.Size.ToString, Me.m_InvalideCount))
        End If
        ' The invalidate counter is logged above and then reset on each paint.
        Me.m_InvalideCount = 0
        Instance = Me
        ' While the mouse is held down and has moved, the cached mouse-down image is drawn
        ' unscaled at the origin instead of a full refresh. If no image is cached, nothing is
        ' drawn.
        If Me.IsMouseDown AndAlso IsMouseMoved(MousePoints(Points.MouseDown), m_MouseMove) Then
            If m_ImageManager.MouseDownImage IsNot Nothing Then
                If Logger.IsDebugEnabled Then
                    Logger.Debug(String.Format("Paint the last image from mouse move event"))
                End If
                e.Graphics.DrawImageUnscaled(m_ImageManager.MouseDownImage, Point.Empty)
            End If
        Else
            ' Otherwise only the clip area is refreshed, after being converted to logic
            ' coordinates.
            Refresh(PointManager.GetLogicRectanglefFromMouseEvent(e.ClipRectangle), e.Graphics)
        End If
    End Sub


    Private Sub GraphEditor_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_GraphEditor.MouseDown
        If Logger.IsDebugEnabled Then
            Logger.Debug("Mouse is down at point ({0}, {1}).", e.X, e.Y)
        End If
        Me.EditorMouseDown(sender, e)
    End Sub

    ''' <summary>
    ''' Redraws only during a mouse-down drag with a moving port selected, and reads the Ctrl key
    ''' state live.
    ''' </summary>
    Private Sub ResetLinkiMode()
        If Me.AutoLinkManager.IsMovingPortSelected AndAlso Me.m_IsMouseDown Then
            m_ImageManager.DrawSelectedItems(m_MouseMove, My.Computer.Keyboard.CtrlKeyDown, Me.AutoLinkManager.IsMovingPortSelected)
        End If
    End Sub

#End Region


End Class
End Namespace
