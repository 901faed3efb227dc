Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Ports

Namespace Edit.Images
    ''' <summary>
    ''' Keeps the editor's drawing buffers: the base image (every shape and link of the visible
    ''' window) and the image shown while the mouse drags (moving items, selecting rectangle, link
    ''' being drawn, resize). Also draws the thumbnail, prints and makes the blink of a shape.
    ''' </summary>
    Public Class ImageManager
        Implements IDisposable

        Public Event ImageRedrawn(ByVal sender As Object, ByVal e As EventArgs)

#Region "Fields"
        Private m_Manager As GlobalManager
        Private m_Images(3) As Bitmap
        Private m_MouseDownImage As Bitmap
        Private m_MouseDownPoint As Point
        Private m_BlinkTimer As System.Windows.Forms.Timer
        Private m_Thumbnail As ThumbnailBox
        Private m_Linking As Boolean
#End Region

        Public Sub New(ByVal manager As GlobalManager)
            m_Manager = manager
        End Sub

#Region "Properties"
        Public ReadOnly Property MouseDownImage() As Image
            Get
                Return m_MouseDownImage
            End Get
        End Property

        Public Property Thumbnail() As ThumbnailBox
            Get
                Return m_Thumbnail
            End Get
            Set(ByVal value As ThumbnailBox)
                m_Thumbnail = value
            End Set
        End Property

        Public Property Linking() As Boolean
            Get
                Return m_Linking
            End Get
            Set(ByVal value As Boolean)
                m_Linking = value
            End Set
        End Property

        Public ReadOnly Property EditorSize() As Size
            Get
                Return m_Manager.GraphicEditor.Size
            End Get
        End Property

        Public ReadOnly Property IsBlinking() As Boolean
            Get
                Return m_BlinkTimer IsNot Nothing AndAlso m_BlinkTimer.Enabled
            End Get
        End Property
#End Region

#Region "Base image"
        ''' <summary>Gives a graphics on one of the images, made at the editor size when missing.</summary>
        Public Function GetImageGraphicsByIndex(ByVal index As Enums.Images, ByVal clear As Boolean) As System.Drawing.Graphics
            Dim size = EditorSize
            If m_Images(index) Is Nothing OrElse m_Images(index).Size <> size Then
                If m_Images(index) IsNot Nothing Then m_Images(index).Dispose()
                m_Images(index) = New Bitmap(Math.Max(1, size.Width), Math.Max(1, size.Height))
            End If
            Dim g = System.Drawing.Graphics.FromImage(m_Images(index))
            If clear Then g.Clear(m_Manager.GraphicEditor.BackColor)
            Return g
        End Function

        ''' <summary>Paints every shape (only those reaching into area when one is given), then every link, of a manager.</summary>
        Private Shared Sub PaintItems(ByVal manager As GlobalManager, ByVal g As System.Drawing.Graphics, ByVal paintZoom As Boolean, Optional ByVal area As Rectangle = Nothing)
            g.SmoothingMode = SmoothingMode.AntiAlias
            For Each item As Shape In manager.Shapes
                If area.IsEmpty OrElse item.GetBounds().IntersectsWith(area) Then item.Paint(g, item.Selected, manager.PaintShadow, paintZoom)
            Next
            For Each item As Link In manager.Links
                item.Paint(g, manager.Shapes, item.Selected, False, manager.PaintShadow)
            Next
        End Sub

        ''' <summary>Repaints the part of the base image inside region (window pixels).</summary>
        Public Sub UpdateBaseImage(ByVal manager As GlobalManager, ByVal region As Region)
            Using g = GetImageGraphicsByIndex(Enums.Images.Base, False)
                ' Routes the links whose shapes or regions changed since the last paint.
                manager.MakeLinks(g)
                g.Clip = region
                g.Clear(manager.GraphicEditor.BackColor)
                ' Items are in page units: window = (page + page location) * percent - scroll.
                Dim scroll = manager.PointManager.GetScrollPoint()
                g.TranslateTransform(-scroll.X, -scroll.Y)
                g.ScaleTransform(manager.Percent, manager.Percent)
                g.TranslateTransform(manager.PointManager(Locations.Page).X, manager.PointManager(Locations.Page).Y)
                ' libgdiplus joins a block's body to the clip on a bitmap over both, so the window is painted in tiles
                ' of 1000 logic units, each with the blocks that reach into it (as Print does).
                Dim clip = g.Clip, area = Rectangle.Inflate(Rectangle.Round(g.ClipBounds), 1, 1)
                For tileX = area.Left To area.Right - 1 Step 1000
                    For tileY = area.Top To area.Bottom - 1 Step 1000
                        Dim tile = Rectangle.Intersect(area, New Rectangle(tileX, tileY, 1000, 1000))
                        g.Clip = clip
                        g.IntersectClip(tile)
                        PaintItems(manager, g, False, tile)
                    Next
                Next
                clip.Dispose()
            End Using
        End Sub

        ''' <summary>Updates the base image in region and shows it on g (the editor when g is Nothing).</summary>
        Public Sub DrawImage(ByVal manager As GlobalManager, ByVal region As Region, ByVal g As System.Drawing.Graphics)
            UpdateBaseImage(manager, region)
            If g Is Nothing Then
                Using eg = manager.GraphicEditor.CreateGraphics()
                    eg.Clip = region
                    eg.DrawImageUnscaled(m_Images(Enums.Images.Base), Point.Empty)
                End Using
            Else
                g.DrawImageUnscaled(m_Images(Enums.Images.Base), Point.Empty)
            End If
            RaiseEvent ImageRedrawn(Me, EventArgs.Empty)
        End Sub

        Public Sub Redraw(ByVal shape As Shape, ByVal manager As GlobalManager, ByVal g As System.Drawing.Graphics)
            Using region As New Region(New Rectangle(Point.Empty, EditorSize))
                DrawImage(manager, region, g)
            End Using
        End Sub

        ''' <summary>Shows the new value of an output port by repainting the editor.</summary>
        Public Sub DrawLinkValue(ByVal port As OutputPort, ByVal manager As GlobalManager)
            Redraw(port, manager, Nothing)
        End Sub
#End Region

#Region "Mouse drag images"
        Private Function GetBaseCopy() As Bitmap
            If m_Images(Enums.Images.Base) Is Nothing Then
                GetImageGraphicsByIndex(Enums.Images.Base, True).Dispose()
            End If
            Return New Bitmap(m_Images(Enums.Images.Base))
        End Function

        ''' <summary>Sets the drag image and shows it at once.</summary>
        Private Sub ShowMouseDownImage(ByVal image As Bitmap)
            If m_MouseDownImage IsNot Nothing Then m_MouseDownImage.Dispose()
            m_MouseDownImage = image
            Using g = m_Manager.GraphicEditor.CreateGraphics()
                g.DrawImageUnscaled(image, Point.Empty)
            End Using
        End Sub

        Public Sub PrepareMovingSelectedItems(ByVal e As MouseEventArgs)
            m_MouseDownPoint = e.Location
            ShowMouseDownImage(GetBaseCopy())
        End Sub

        Public Sub UpdateBackgroundImage(ByVal e As MouseEventArgs)
            PrepareMovingSelectedItems(e)
        End Sub

        Public Sub PrepareSelectingItems(ByVal e As MouseEventArgs, ByVal mousePoints As Formats.MousePoints)
            m_MouseDownPoint = e.Location
            ShowMouseDownImage(GetBaseCopy())
        End Sub

        ''' <summary>Draws the selected shapes faded, moved by the mouse distance.</summary>
        Public Sub DrawSelectedItems(ByVal e As MouseEventArgs, ByVal isCopy As Boolean, ByVal isMovingPortSelected As Boolean)
            If e Is Nothing Then Return
            Dim img = GetBaseCopy()
            Dim items As New List(Of Shape)
            For Each item As Shape In m_Manager.SelectedShapes
                items.Add(item)
            Next
            If items.Count > 0 Then
                Dim bound = items(0).GetBounds()
                For Each item In items
                    bound = Rectangle.Union(bound, item.GetBounds())
                Next
                Using moving = GetTransparentShapeImage(items, m_Manager.Percent, m_Manager.MovingShapeImageOpacity, bound),
                      g = System.Drawing.Graphics.FromImage(img)
                    Dim p = m_Manager.PointManager.GetPoint(bound.Location, PointConvertMode.ToZoom) - CType(m_Manager.PointManager.GetScrollPoint(), Size)
                    g.DrawImageUnscaled(moving, p + New Size(e.X - m_MouseDownPoint.X, e.Y - m_MouseDownPoint.Y))
                End Using
            End If
            ShowMouseDownImage(img)
        End Sub

        Public Sub DrawSelectedRectangle(ByVal e As MouseEventArgs)
            Dim img = GetBaseCopy()
            Using g = System.Drawing.Graphics.FromImage(img), pen As New Pen(Color.Black)
                pen.DashStyle = DashStyle.Dot
                g.DrawRectangle(pen, Math.Min(e.X, m_MouseDownPoint.X), Math.Min(e.Y, m_MouseDownPoint.Y),
                                Math.Abs(e.X - m_MouseDownPoint.X), Math.Abs(e.Y - m_MouseDownPoint.Y))
            End Using
            ShowMouseDownImage(img)
        End Sub

        ''' <summary>Draws the link being made from the touched port to the mouse, as two orthogonal runs.</summary>
        Public Sub DrawLink(ByVal e As MouseEventArgs, ByVal horizontalDistance As Integer, ByVal portBounds As Rectangle)
            Dim img = GetBaseCopy()
            Dim start = New Point(portBounds.X + portBounds.Width \ 2, portBounds.Y + portBounds.Height \ 2)
            If portBounds.IsEmpty Then start = m_MouseDownPoint
            Using g = System.Drawing.Graphics.FromImage(img), pen As New Pen(Color.Black)
                g.DrawLines(pen, {start, New Point(start.X + horizontalDistance, start.Y), New Point(start.X + horizontalDistance, e.Y), e.Location})
            End Using
            ShowMouseDownImage(img)
        End Sub

        Public Sub DrawMultipleLinks(ByVal e As MouseEventArgs, ByVal horizontalDistance As Integer)
            DrawLink(e, horizontalDistance, Rectangle.Empty)
        End Sub

        Public Sub DrawResizeImage(ByVal e As MouseEventArgs, ByVal action As MouseActions, ByVal manager As GlobalManager)
            Dim img = GetBaseCopy()
            Using g = System.Drawing.Graphics.FromImage(img), pen As New Pen(Color.Black)
                pen.DashStyle = DashStyle.Dash
                g.DrawRectangle(pen, Math.Min(e.X, m_MouseDownPoint.X), Math.Min(e.Y, m_MouseDownPoint.Y),
                                Math.Abs(e.X - m_MouseDownPoint.X), Math.Abs(e.Y - m_MouseDownPoint.Y))
            End Using
            ShowMouseDownImage(img)
        End Sub

        Public Function IsMouseOutside(ByVal e As MouseEventArgs) As Boolean
            Return Not New Rectangle(Point.Empty, EditorSize).Contains(e.Location)
        End Function

        ''' <summary>Scrolls by how far the mouse is outside the editor; gives the distance scrolled.</summary>
        Public Function MoveBackground(ByVal e As MouseEventArgs) As Point
            Dim size = EditorSize
            Dim dx = If(e.X < 0, e.X, If(e.X > size.Width, e.X - size.Width, 0))
            Dim dy = If(e.Y < 0, e.Y, If(e.Y > size.Height, e.Y - size.Height, 0))
            Dim h = m_Manager.HScrollbar1, v = m_Manager.VScrollbar1
            Dim oldH = h.Value, oldV = v.Value
            h.Value = Math.Max(h.Minimum, Math.Min(h.Maximum, h.Value + dx))
            v.Value = Math.Max(v.Minimum, Math.Min(v.Maximum, v.Value + dy))
            Return New Point(h.Value - oldH, v.Value - oldV)
        End Function

        Public Sub DisposeImagesWhenMouseUp()
            If m_MouseDownImage IsNot Nothing Then m_MouseDownImage.Dispose()
            m_MouseDownImage = Nothing
        End Sub
#End Region

#Region "Images of shapes"
        ''' <summary>Gives the shapes painted on a transparent image of bound (logic units) at percent.</summary>
        Public Function GetTransparentShapeImage(ByVal shapes As IEnumerable(Of Shape), ByVal percent As Single, ByVal opacity As Single, ByVal bound As Rectangle) As Bitmap
            Using img As New Bitmap(Math.Max(1, CInt(bound.Width * percent) + 8), Math.Max(1, CInt(bound.Height * percent) + 8))
                Using g = System.Drawing.Graphics.FromImage(img)
                    ' A bitmap's graphics starts with an infinite clip, which the shapes' body clip cannot join.
                    g.SetClip(New Rectangle(Point.Empty, img.Size))
                    g.ScaleTransform(percent, percent)
                    g.TranslateTransform(-bound.X, -bound.Y)
                    For Each item In shapes
                        item.Paint(g, False, False, False)
                    Next
                End Using
                Return ChangeImageOpacity(img, opacity)
            End Using
        End Function

        Public Shared Function ChangeImageOpacity(ByVal image As Bitmap, ByVal opacity As Single) As Bitmap
            Dim result As New Bitmap(image.Width, image.Height)
            Dim matrix As New ColorMatrix() With {.Matrix33 = opacity}
            Using g = System.Drawing.Graphics.FromImage(result), attributes As New ImageAttributes()
                attributes.SetColorMatrix(matrix)
                g.DrawImage(image, New Rectangle(0, 0, image.Width, image.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes)
            End Using
            Return result
        End Function

        Public Function GetImageFromSelection() As Image
            Dim items As New List(Of Shape)
            For Each item As Shape In m_Manager.SelectedShapes
                items.Add(item)
            Next
            If items.Count = 0 Then Return Nothing
            Dim bound = items(0).GetBounds()
            For Each item In items
                bound = Rectangle.Union(bound, item.GetBounds())
            Next
            Return GetTransparentShapeImage(items, 1, 1, bound)
        End Function

        ''' <summary>Gives the kind of run between two index points of a link path.</summary>
        Public Shared Function GetLinkType(ByVal p1 As Point, ByVal p2 As Point) As LineTypes
            If p1 = p2 Then Return LineTypes.Point
            If p1.X = p2.X Then Return LineTypes.Vertical
            Return LineTypes.Horizontal
        End Function
#End Region

#Region "Thumbnail, print, blink"
        Public Function GetThumbnailPageLocation() As Point
            Return Point.Empty
        End Function

        ''' <summary>Draws the items of the thumbnail's manager and the editor's visible window.</summary>
        Public Sub DrawThumbnail(ByVal manager As GlobalManager, ByVal percent As Single, ByVal g As System.Drawing.Graphics)
            If g Is Nothing Then
                If m_Thumbnail Is Nothing Then Return
                Using tg = m_Thumbnail.CreateGraphics()
                    DrawThumbnail(manager, percent, tg)
                End Using
                Return
            End If
            PaintItems(manager, g, True)
            Dim window = m_Manager.GetLogicPrintingRegion()
            Dim r = manager.PointManager.GetRectangleF(window, PointConvertMode.ToZoom)
            g.DrawRectangle(Pens.Red, Rectangle.Round(r))
        End Sub

        Public Sub Print(ByVal g As System.Drawing.Graphics, ByVal logicRegion As Rectangle, ByVal printPercent As Single, ByVal drawGrid As Boolean, ByVal translateLocation As PointF)
            ' A printer's own manager (Print Project) has painted nothing yet, so its links are routed here.
            m_Manager.MakeLinks(g)
            Dim state = g.Save()
            g.ScaleTransform(printPercent, printPercent)
            g.TranslateTransform(translateLocation.X, translateLocation.Y)
            g.TranslateTransform(-logicRegion.X, -logicRegion.Y)
            g.SetClip(logicRegion)
            If drawGrid Then
                Dim stepSize = Math.Max(1, m_Manager.PointManager.GetSnapValue(1))
                For x = logicRegion.Left To logicRegion.Right Step stepSize * 8
                    g.DrawLine(Pens.Gainsboro, x, logicRegion.Top, x, logicRegion.Bottom)
                Next
                For y = logicRegion.Top To logicRegion.Bottom Step stepSize * 8
                    g.DrawLine(Pens.Gainsboro, logicRegion.Left, y, logicRegion.Right, y)
                Next
            End If
            ' libgdiplus joins a block's body to the clip on a bitmap over both (at most 256 KB, some 2 million logic
            ' points), so the page is painted in tiles of 1000 logic units, each with the blocks that reach into it.
            For tileX = logicRegion.Left To logicRegion.Right - 1 Step 1000
                For tileY = logicRegion.Top To logicRegion.Bottom - 1 Step 1000
                    Dim tile = Rectangle.Intersect(logicRegion, New Rectangle(tileX, tileY, 1000, 1000))
                    g.SetClip(tile)
                    For Each item As Shape In m_Manager.Shapes
                        If item.GetBounds().IntersectsWith(tile) Then item.Paint(g, False, False, False)
                    Next
                    For Each item As Link In m_Manager.Links
                        item.Paint(g, m_Manager.Shapes, False, False, False)
                    Next
                Next
            Next
            g.Restore(state)
        End Sub

        ''' <summary>Makes the shape's contour blink on each tick of blinkTimer until StopBlink.</summary>
        Public Sub BlinkShape(ByVal shape As Shape, ByVal blinkTimer As System.Windows.Forms.Timer)
            StopBlink()
            m_Manager.BlinkingShape = shape
            m_BlinkTimer = blinkTimer
            AddHandler m_BlinkTimer.Tick, AddressOf OnBlinkTick
            m_BlinkTimer.Start()
        End Sub

        Private Sub OnBlinkTick(ByVal sender As Object, ByVal e As EventArgs)
            m_Manager.BlinkingMasterColor = Not m_Manager.BlinkingMasterColor
            Redraw(m_Manager.BlinkingShape, m_Manager, Nothing)
        End Sub

        Public Sub StopBlink()
            If m_BlinkTimer Is Nothing Then Return
            m_BlinkTimer.Stop()
            RemoveHandler m_BlinkTimer.Tick, AddressOf OnBlinkTick
            m_BlinkTimer = Nothing
            m_Manager.BlinkingShape = Nothing
            m_Manager.BlinkingMasterColor = False
        End Sub
#End Region

        Public Sub Dispose() Implements IDisposable.Dispose
            StopBlink()
            DisposeImagesWhenMouseUp()
            For i = 0 To m_Images.Length - 1
                If m_Images(i) IsNot Nothing Then m_Images(i).Dispose()
                m_Images(i) = Nothing
            Next
        End Sub
    End Class
End Namespace
