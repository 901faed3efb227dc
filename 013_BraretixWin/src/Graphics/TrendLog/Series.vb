' Keeps one trend-log series of LogPoints: it records value bounds as points arrive, paints the
' series as lines, a smoothed curve or steps, and answers mouse hit tests. Each paint rebuilds the
' series Region from an outline around the drawn line, so IsVisible, GetRectangleOnSeries and
' invalid-point placement all reflect the last paint. Property setters pass old and new values to
' OnPropertyChanging, which raises PropertyChanged. One handler receives both these events and the
' owner's PropertyChanged, and by group it rebuilds pens and brushes, refreshes the owner or
' applies pause changes. While the owner is paused, inserts are cancelled and buffered, then
' replayed when the pause ends.
Imports Braretix.Shared.Collections

Namespace Graphics.TrendLog

    Partial Public MustInherit Class Series : Inherits Log : Implements IDisposable

#Region " Enums & Events "

        ''' <summary>
        ''' Raised by OnPropertyChanging, by each inserted point and when buffered points replace
        ''' the content after a pause. The class handles it itself through OnSeriesPropertyChanged,
        ''' so every change it reports also goes through that dispatcher.
        ''' </summary>
        Public Event PropertyChanged(sender As Object, e As Braretix.Win.Graphics.TrendLog.Events.PropertyChangedArgs)

#End Region

#Region " Constants "

        ''' <summary>
        ''' Series curve bound value.
        ''' </summary>
        ''' <remarks>When painting a series, a sort of margin is added to some elements.</remarks>
        Public Const CurveBound As Single = 2

#End Region

#Region " Class Variables "

        ''' <summary>
        ''' Indicates if the object as been disposed.
        ''' </summary>
        ''' <remarks>A call to be Dispose method should dispose every used objects. If the object as not already
        ''' been disposed, you can dispose the object directly. See below for method usage.
        ''' </remarks>
        Private m_Disposed As Boolean = False

        ''' <summary>
        ''' Selects the painting mode (Line, Curve or Step) in PaintWithoutPath and
        ''' GetCurveGraphicsPath; changes are reported under the name "DrawingMode".
        ''' </summary>
        Private m_DrawingMode As SeriesLineStyle = SeriesLineStyle.Curve

        ''' <summary>
        ''' Information linked to the series drawing region.
        ''' </summary>
        ''' <remarks>Thoses information contains a description of the drawing area and the transform matrix.
        ''' It is usually used when the mouse operation as to be done on the series.
        ''' </remarks>
        Private m_Region As New Region()

        ''' <summary>
        ''' Maps source (value) coordinates to target (pixel) coordinates for both axes; it is built
        ''' from the two axes' mappings in the constructor or in SetMappingInfo.
        ''' </summary>
        Private m_MappingInfo As PlanMapInfo

        Private m_Color As New Color()

        Private m_PointColor As New Color()

        ''' <summary>
        ''' Owning manager: it supplies MaximumCount, Pause, target bounds, legend and drawing
        ''' options, and its PropertyChanged is handled by this series.
        ''' </summary>
        Private m_Owner As TrendLogManager

        ''' <summary>
        ''' Starts at Single.MinValue so the first Math.Max in UpdateBounds takes the first point's
        ''' Y; Clear restores this start value.
        ''' </summary>
        Private m_Maximum As Single = Single.MinValue

        ''' <summary>
        ''' Starts at Single.MaxValue so the first Math.Min in UpdateBounds takes the first point's
        ''' Y.
        ''' </summary>
        Private m_Minimum As Single = Single.MaxValue

        Private m_VerticalAxis As VerticalAxisInfo

        Private m_HorizontalAxis As HorizontalAxisInfo

        Private m_Visible As Boolean = True

        Private m_PointPen As Pen

        Private m_Pen As Pen

        Private m_PointBrush As Brush

        Private m_Brush As Brush

        Private m_ID As Integer

        Private m_Thickness As Integer = 1

        ''' <summary>
        ''' Point limit copied from the owner in the constructor; UpdateDataCount uses it to decide
        ''' how many of the oldest points to drop.
        ''' </summary>
        Private m_MaximumCount As Integer

        Private m_Updating As Boolean

        ''' <summary>
        ''' Point under the mouse, set by SetDataPointByValue; PaintSelectedPoint highlights it and
        ''' PaintInvalidPoints draws the matching invalid point one unit thicker.
        ''' </summary>
        Private m_MousePointInfo As PointInfo

        Private m_DashStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid
        Private m_PointShape As SeriesPointPattern = SeriesPointPattern.Circle
        Private m_DisplayName As String

#End Region

        ''' <summary>
        ''' Implemented by each concrete series to add a point flagged as invalid.
        ''' </summary>
        Friend MustOverride Sub AddInvalidPoint()

#Region " Class Properties "

        ''' <summary>
        ''' Initialized to ID in the constructor; nothing else in this class changes it.
        ''' </summary>
        Public Property Index As Integer

        Public Property DisplayName As String
            Get
                Return m_DisplayName
            End Get
            Set(value As String)
                ' Change is reported in the Drawing group, whose handler passes it on to
                ' Owner.OnMenuItemStatusChanged.
                OnPropertyChanging(m_DisplayName, value, "DisplayName", Group.Drawing)
            End Set
        End Property

        ''' <summary>
        ''' Set by UpdateDataCount when buffered points had to be dropped during a pause; when the
        ''' pause ends it makes the series replace its content instead of appending.
        ''' </summary>
        Protected Property PausingPointsExpired As Boolean = False

        ''' <summary>
        ''' Shared by all Series instances and only ever incremented here, so IDs are unique across
        ''' every owner, not just within one manager.
        ''' </summary>
        Protected Shared InstanceCount As Integer = 0

        Public Property LinePattern As System.Drawing.Drawing2D.DashStyle
            Get
                Return m_DashStyle
            End Get
            Set(value As Drawing2D.DashStyle)
                OnPropertyChanging(m_DashStyle, value, "DashStyle", Group.Drawing)
            End Set
        End Property

        Public Property PointPattern As SeriesPointPattern
            Get
                Return m_PointShape
            End Get
            Set(value As SeriesPointPattern)
                OnPropertyChanging(m_PointShape, value, "PointShape", Group.Drawing)
            End Set
        End Property

        ''' <summary>
        ''' Result of the last GetDataPointByValue search; cleared when the series is hidden or
        ''' cleared.
        ''' </summary>
        Friend Property LastSelectedPoint As LogPoint

        ''' <summary>
        ''' Plain flag with no change event; nothing in this class reads it.
        ''' </summary>
        Public Property Updating As Boolean
            Get
                Return m_Updating
            End Get
            Set(ByVal value As Boolean)
                m_Updating = value
            End Set
        End Property

        Public Property MaximumCount As Integer
            Get
                Return m_MaximumCount
            End Get
            Set(ByVal value As Integer)
                ' Reported in the Maps group; the Others handler refreshes the owner for it.
                OnPropertyChanging(m_MaximumCount, value, "MaximumCount", Group.Maps)
            End Set
        End Property

        Public Property Thickness As Integer
            Get
                Return m_Thickness
            End Get
            Set(ByVal value As Integer)
                ' Clamped to at least 1 before reporting, so 0 or -3 becomes 1; the Drawing
                ' handler then resizes Pen and PointPen.
                OnPropertyChanging(m_Thickness, Math.Max(1, value), "Thickness", Group.Drawing)
            End Set
        End Property

        Public Property ID As Integer
            Get
                Return m_ID
            End Get
            Private Set(value As Integer)
                ' Only the constructor sets it, from InstanceCount.
                m_ID = value
            End Set
        End Property

        Public Property Brush As Brush
            Get
                Return m_Brush
            End Get
            Set(value As Brush)
                ' Replacing a brush or pen sends the old object through the Color handler, which
                ' disposes it, so callers must not keep using the old instance.
                OnPropertyChanging(m_Brush, value, "Brush", Group.Color)
            End Set
        End Property

        Public Property Pen As Pen
            Get
                Return m_Pen
            End Get
            Set(value As Pen)
                OnPropertyChanging(m_Pen, value, "Pen", Group.Color)
            End Set
        End Property

        Public Property PointBrush As Brush
            Get
                Return m_PointBrush
            End Get
            Set(value As Brush)
                OnPropertyChanging(m_PointBrush, value, "PointBrush", Group.Color)
            End Set
        End Property

        Public Property PointPen As Pen
            Get
                Return m_PointPen
            End Get
            Set(value As Pen)
                OnPropertyChanging(m_PointPen, value, "PointPen", Group.Color)
            End Set
        End Property

        Public Property MousePointInfo As PointInfo
            Get
                Return m_MousePointInfo
            End Get
            Set(value As PointInfo)
                ' Reported in the Maps group, which makes the Others handler refresh the owner.
                OnPropertyChanging(m_MousePointInfo, value, "MousePointInfo", Group.Maps)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                ' Hiding the series also clears MousePointInfo and LastSelectedPoint in the
                ' Drawing handler.
                OnPropertyChanging(m_Visible, value, "Visible", Group.Drawing)
            End Set
        End Property

        Public Property VerticalAxis As VerticalAxisInfo
            Get
                Return Me.m_VerticalAxis
            End Get
            Set(value As VerticalAxisInfo)
                OnPropertyChanging(m_VerticalAxis, value, "VerticalAxis", Group.Axis)
                ' Unlike the other reported setters, this one also stores the value directly after
                ' reporting it.
                m_VerticalAxis = value
            End Set
        End Property

        Public Property HorizontalAxis As HorizontalAxisInfo
            Get
                Return Me.m_HorizontalAxis
            End Get
            Set(value As HorizontalAxisInfo)
                OnPropertyChanging(m_HorizontalAxis, value, "HorizontalAxis", Group.Axis)
            End Set
        End Property

        ''' <summary>
        ''' Set without any change event; UpdateBounds widens it and Clear resets it.
        ''' </summary>
        Public Property Minimum As Single
            Get
                Return m_Minimum
            End Get
            Set(ByVal value As Single)
                m_Minimum = value
            End Set
        End Property

        Public Property Maximum As Single
            Get
                Return m_Maximum
            End Get
            Set(ByVal value As Single)
                m_Maximum = value
            End Set
        End Property

        ''' <summary>
        ''' Bounds of the step-converted values (CopyToStepPoint), kept next to Minimum and Maximum
        ''' because Step mode draws those values.
        ''' </summary>
        Public Property StepMaximum As Single

        Public Property StepMinimum As Single

        Public Property Owner As TrendLogManager
            Get
                Return m_Owner
            End Get
            Protected Set(ByVal value As TrendLogManager)
                m_Owner = value
            End Set
        End Property

        Public Property Color As Color
            Get
                Return m_Color
            End Get
            Set(ByVal value As Color)
                OnPropertyChanging(m_Color, value, "Color", Group.Color)
            End Set
        End Property

        Public Property PointColor As Color
            Get
                Return m_PointColor
            End Get
            Set(ByVal value As Color)
                OnPropertyChanging(m_PointColor, value, "PointColor", Group.Color)
            End Set
        End Property

        ''' <summary>
        ''' Hit-test area of the painted series, emptied and rebuilt on each paint; it starts empty.
        ''' </summary>
        Protected Property Region As Region
            Get
                Return m_Region
            End Get
            Set(ByVal value As Region)
                m_Region = value
            End Set
        End Property

        ''' <summary>
        ''' Hit-test area of this series' legend entry, replaced by SetLegendRegion.
        ''' </summary>
        Friend Property NameRegion As Region = New Region()

        Public Property MappingInfo As PlanMapInfo
            Get
                Return m_MappingInfo
            End Get
            Set(ByVal value As PlanMapInfo)
                ' Assigned directly with no event; SetMappingInfo uses this to rebuild the mapping
                ' after axis changes.
                m_MappingInfo = value
            End Set
        End Property

        Public Property LineStyle As SeriesLineStyle
            Get
                Return m_DrawingMode
            End Get
            Set(ByVal value As SeriesLineStyle)
                OnPropertyChanging(m_DrawingMode, value, "DrawingMode", Group.Drawing)
            End Set
        End Property

        Public Property Disposed As Boolean
            Get
                Return m_Disposed
            End Get
            Protected Set(ByVal value As Boolean)
                m_Disposed = value
            End Set
        End Property

#End Region

#Region " Initialization "

        Protected Sub New(ByVal owner As TrendLogManager, ByVal vertcal As VerticalAxisInfo, ByVal horizontal As HorizontalAxisInfo,
                          ByVal type As SeriesLineStyle, ByVal name As String, ByVal color As Color)
            MyBase.New(False)
            Me.Owner = owner
            ' Owner must be assigned first because the point limit, the mapping info and the event
            ' hookup all read it.
            Me.MaximumCount = CInt(Me.Owner.MaximumCount)
            Me.Region.MakeEmpty()
            Me.LineStyle = type
            ' Setting Color can rebuild Brush and Pen through the Color handler; those use
            ' Thickness and LinePattern, which still hold their defaults of 1 and Solid. The axes
            ' are not assigned yet, so the handler's axis colour sync is guarded by null checks.
            Me.Color = color
            Me.PointColor = color
            Me.VerticalAxis = vertcal
            Me.HorizontalAxis = horizontal
            ' Needs both axes assigned, since it combines their mapping infos.
            Me.MappingInfo = New PlanMapInfo(Me.Owner, Me.HorizontalAxis.MappingInfo, Me.VerticalAxis.MappingInfo)
            ' Registers the series with both axes so each axis knows which series use it.
            Me.VerticalAxis.Series.Add(Me)
            Me.HorizontalAxis.Series.Add(Me)
            Me.Name = name
            Me.DisplayName = name
            ' ID comes from the shared counter; the first series ever created gets 0, the next 1,
            ' and so on.
            Me.ID = InstanceCount
            InstanceCount += 1
            Me.Index = Me.ID
            ' Owner events such as "Pause", "InitializeMaps" and "ControlResize" reach the same
            ' handler as this series' own events.
            AddHandler Owner.PropertyChanged, AddressOf OnSeriesPropertyChanged

        End Sub

#End Region

#Region " Class Methods "

        ''' <summary>
        ''' Hit test in target coordinates. An empty series can only be hit through its legend area,
        ''' and that case skips the LegendOn check. Otherwise a point inside the painted Region
        ''' counts, and so does a point in the legend area while the legend is shown.
        ''' </summary>
        Public Function IsVisible(ByVal value As PointF) As Boolean
            If (Me.Count = 0) Then Return NameRegion.IsVisible(value)

            If (Me.Region Is Nothing) Then Return False

            If (Not Me.Region.IsVisible(value)) Then
                If (Not Me.Owner.LegendOn OrElse Not NameRegion.IsVisible(value)) Then
                    Return False
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' True only when the legend is shown and the point falls inside this series' legend area.
        ''' </summary>
        Public Function IsLegendVisible(value As PointF) As Boolean
            If Not Me.Owner.LegendOn OrElse Not NameRegion.IsVisible(value) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Builds a closed outline around the drawn points. For n points the array has 2n slots:
        ''' point i puts its first zone point at slot i and its second at slot 2n-1-i. The outline
        ''' therefore runs forward along one side and back along the other. With n = 3, point 0
        ''' fills slots 0 and 5, point 1 fills 1 and 4, point 2 fills 2 and 3. The list must not be
        ''' empty, because the end adjustments index slot 0.
        ''' </summary>
        Private Function GetClosedCurvePoints(ByVal items As DataPointCollection) As PointF()
            Dim l_ItemsCount As Integer = items.Count * 2
            Dim l_Items(l_ItemsCount - 1) As PointF
            Dim l_Point As PointF
            Dim l_Pts() As PointF

            For ltmp_Index As Integer = 0 To items.Count - 1
                l_Point = Me.MappingInfo.SourceToTarget(items(ltmp_Index).GetDrawingPoint())
                l_Pts = LogPoint.GetPointZone(l_Point, CurveBound)
                l_Items(ltmp_Index) = l_Pts(0)
                l_Items(l_ItemsCount - 1 - ltmp_Index) = l_Pts(1)
            Next

            ' Widens the outline by 2 on the X axis at both ends. With a single point, slots 0 and
            ' 1 are each moved twice, so they shift by 4.
            l_Items(0).X += 2
            l_Items(l_ItemsCount - 1).X -= 2
            l_Items(items.Count - 1).X += 2
            l_Items(items.Count).X -= 2

            Return l_Items
        End Function

        ''' <summary>
        ''' Same outline construction as GetClosedCurvePoints, but each point is converted with
        ''' GetStepPoint before mapping.
        ''' </summary>
        Private Function GetClosedStepPoints(ByVal items As DataPointCollection) As PointF()
            Dim l_ItemsCount As Integer = items.Count * 2
            Dim l_Items(l_ItemsCount - 1) As PointF
            Dim l_Point As PointF
            Dim l_Pts() As PointF

            For ltmp_Index As Integer = 0 To items.Count - 1
                l_Point = Me.MappingInfo.SourceToTarget(items(ltmp_Index).GetStepPoint())
                l_Pts = LogPoint.GetPointZone(l_Point, CurveBound)
                l_Items(ltmp_Index) = l_Pts(0)
                l_Items(l_ItemsCount - 1 - ltmp_Index) = l_Pts(1)
            Next

            l_Items(0).X += 2
            l_Items(l_ItemsCount - 1).X -= 2

            l_Items(items.Count - 1).X += 2
            l_Items(items.Count).X -= 2

            Return l_Items
        End Function

        ''' <summary>
        ''' Same outline construction, using GetBooleanPoint for each point.
        ''' </summary>
        Private Function GetClosedBooleanPoints(ByVal items As DataPointCollection) As PointF()
            Dim l_ItemsCount As Integer = items.Count * 2
            Dim l_Items(l_ItemsCount - 1) As PointF
            Dim l_Point As PointF
            Dim l_Pts() As PointF

            For ltmp_Index As Integer = 0 To items.Count - 1
                l_Point = Me.MappingInfo.SourceToTarget(items(ltmp_Index).GetBooleanPoint())
                l_Pts = LogPoint.GetPointZone(l_Point, CurveBound)
                l_Items(ltmp_Index) = l_Pts(0)
                l_Items(l_ItemsCount - 1 - ltmp_Index) = l_Pts(1)
            Next

            l_Items(0).X += 2
            l_Items(l_ItemsCount - 1).X -= 2
            l_Items(items.Count - 1).X += 2
            l_Items(items.Count).X -= 2

            Return l_Items
        End Function

        ''' <summary>
        ''' Draws nothing for an empty or hidden series, and the Region then keeps its last
        ''' contents. Otherwise it paints only the points that GetActivatingZoneList selects for the
        ''' owner's horizontal target range.
        ''' </summary>
        Public Sub Paint(ByVal g As System.Drawing.Graphics)
            If (Me.Count <> 0) Then

                If Not Me.Visible Then Return
                PaintWithoutPath(g, Interval.GetActivatingZoneList(Me, Owner.TargetBounds.Left, Owner.TargetBounds.Right))
            End If
        End Sub

        ''' <summary>
        ''' Highlights the hovered point with a filled circle sized 3 + Thickness. It is skipped
        ''' when the point lies in the owner's reserved area or its original sample is invalid.
        ''' </summary>
        Public Sub PaintSelectedPoint(ByVal g As System.Drawing.Graphics)
            If (Me.MousePointInfo IsNot Nothing) Then
                Dim l_Point As PointF = Me.MappingInfo.SourceToTarget(Me.MousePointInfo.GetDrawingPoint())

                If (Not Me.Owner.IsReservedRegion(l_Point) AndAlso Not Me.MousePointInfo.Original.Invalid) Then
                    g.FillEllipse(Me.Brush, LogPoint.GetPointBounds(l_Point, 3 + Me.Thickness))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Fills the series outline from GetCurveGraphicsPath and makes that outline, plus the
        ''' point circles when points are drawn, the new hit-test Region.
        ''' </summary>
        Protected Sub PaintWithPath(ByVal g As System.Drawing.Graphics)
            Dim l_r As Region = Me.Region

            l_r.MakeEmpty()

            Using l_CurveGraphicsPath As Drawing2D.GraphicsPath = GetCurveGraphicsPath(Me)
                g.FillPath(Me.Brush, l_CurveGraphicsPath)
                l_r.Union(l_CurveGraphicsPath)
            End Using

            If Not Owner.DrawSeriesPoint Then Return

            Using l_PointsGraphicsPath As Drawing2D.GraphicsPath = Me.GetPointsGraphicsPath(Me)
                g.DrawPath(Me.PointPen, l_PointsGraphicsPath)
                l_r.Union(l_PointsGraphicsPath)
            End Using
        End Sub

        ''' <summary>
        ''' Draws the line in the current style and rebuilds the hit-test Region from the outline
        ''' around it, widened by Thickness. With fewer than two target points no line is drawn and
        ''' the Region stays empty, but points can still be drawn.
        ''' </summary>
        Protected Sub PaintWithoutPath(ByVal g As System.Drawing.Graphics, ByVal items As DataPointCollection)
            Dim l_r As Region = Me.Region

            l_r.MakeEmpty()

            Using l_GraphicsPath As New Drawing2D.GraphicsPath()
                Dim l_LTargetPoints() As PointF = Nothing

                Select Case Me.LineStyle
                    Case SeriesLineStyle.Line
                        l_LTargetPoints = GetTargetPoints(items)

                        If (l_LTargetPoints.Length > 1) Then
                            g.DrawLines(Me.Pen, l_LTargetPoints)
                            l_GraphicsPath.AddLines(GetClosedLines(l_LTargetPoints))
                        End If

                    Case SeriesLineStyle.Curve
                        l_LTargetPoints = GetTargetPoints(items)

                        If (l_LTargetPoints.Length > 1) Then
                            g.DrawCurve(Me.Pen, l_LTargetPoints)
                            ' The pen draws an open curve, while the hit area is a closed curve
                            ' through the outline points, so the Region follows the curve's shape.
                            l_GraphicsPath.AddClosedCurve(GetClosedLines(l_LTargetPoints))
                        End If

                    Case SeriesLineStyle.Step
                        ' Step mode inserts corner points before mapping, so the line runs
                        ' horizontally and then vertically between samples.
                        l_LTargetPoints = GetTargetPoints(GetStepPoints(items))

                        If (l_LTargetPoints.Length > 1) Then
                            g.DrawLines(Me.Pen, l_LTargetPoints)
                            l_GraphicsPath.AddLines(GetClosedLines(l_LTargetPoints))
                        End If

                End Select

                If ((l_LTargetPoints IsNot Nothing) AndAlso (l_LTargetPoints.Length > 1)) Then
                    l_r.Union(l_GraphicsPath)
                End If
            End Using

            If Owner.DrawSeriesPoint Then
                ' Markers are placed at each original point's drawing position, including in Step
                ' mode, where the corner points are not marked.
                For Each l_LogPoint As LogPoint In items
                    Tools.Manager.DrawPointPattern(g, Me.MappingInfo.SourceToTarget(l_LogPoint.GetDrawingPoint()),
                                                   Me.Thickness, PointPattern, PointPen, Owner.BackColorBrush)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Converts the owner's left and right target edges to source X values, so only invalid
        ''' points inside the visible horizontal range are drawn.
        ''' </summary>
        Public Sub PaintInvalidPoints(ByVal g As System.Drawing.Graphics)
            Me.PaintInvalidPoints(g, Me.HorizontalAxis.MappingInfo.TargetToSource(Me.Owner.TargetBounds.Left),
                                  Me.HorizontalAxis.MappingInfo.TargetToSource(Me.Owner.TargetBounds.Right), Me.Thickness)
        End Sub

        Protected Sub PaintInvalidPoints(ByVal g As System.Drawing.Graphics, ByVal startValue As Single,
                                         ByVal endValue As Single, ByVal thickness As Integer)

            ' Returns early when there are no invalid points or the owner's mode is None.
            If (InvalidItems.Count = 0) OrElse (Owner.PaintInvalidPointMode = InvalidPointMode.None) Then Return

            ' Works on a copy, so the loop does not iterate the live InvalidItems list.
            Dim l_InvalidPoints() As LogPoint = InvalidItems.ToArray()

            Using l_CrossPen As New Pen(Brushes.Red, 1 + Me.Thickness)
                Dim l_Thickness As Single
                Dim l_Point As PointF

                For Each item As LogPoint In l_InvalidPoints
                    Dim l_X As Single = item.X

                    If (l_X >= startValue) AndAlso (l_X <= endValue) Then
                        l_Thickness = thickness

                        ' The hovered invalid point is drawn one unit thicker.
                        If (Me.MousePointInfo IsNot Nothing) AndAlso Object.ReferenceEquals(MousePointInfo.Original, item) Then
                            l_Thickness += 1
                        End If

                        l_Point = Me.GetTargetLocation(g, item)

                        ' An empty location means GetTargetLocation found neither the series
                        ' region nor two valid neighbours, so the point is not drawn.
                        If l_Point.IsEmpty Then Continue For

                        Tools.Manager.DrawInvalidPoint(g, l_Point, Me.Brush, Me.Owner.BackColorBrush, l_CrossPen, CInt(l_Thickness), Owner.PaintInvalidPointMode)
                    End If
                Next item
            End Using
        End Sub

        ''' <summary>
        ''' Spreads series evenly over the plot height by ID: with Top 0, Height 300 and two series,
        ''' ID 0 gives 100 and ID 1 gives 200.
        ''' </summary>
        Friend Function GetReservedLocation() As Single
            Return Me.Owner.TargetBounds.Top + (Me.ID + 1) * Me.Owner.TargetBounds.Height / (Me.Owner.Series.Count + 1)
        End Function

        ''' <summary>
        ''' Valid points map straight to their drawing position. An invalid point has no usable Y,
        ''' so it keeps its mapped X and takes its Y from the centre of the painted series Region at
        ''' that X. If that is empty, it uses the midpoint of its two valid neighbours; for
        ''' neighbour Y values 10 and 20 the source Y is 15.
        ''' </summary>
        Friend Function GetTargetLocation(g As System.Drawing.Graphics, item As LogPoint) As PointF

            If item.Invalid Then
                Dim l_xValue = Me.HorizontalAxis.MappingInfo.SourceToTarget(item.X)
                Dim rect As RectangleF = GetRectangleOnSeries(l_xValue, g)

                If Not rect.IsEmpty Then
                    Return New PointF(l_xValue, rect.Y + rect.Height / 2)
                End If

                If (item.Next IsNot Nothing) AndAlso (Not item.Next.Invalid) AndAlso
                   (item.Previous IsNot Nothing) AndAlso (Not item.Previous.Invalid) Then
                    Return New PointF(l_xValue, Me.VerticalAxis.MappingInfo.SourceToTarget((item.Next.Y + item.Previous.Y) / 2))
                End If

                Return PointF.Empty
            Else
                Return Me.MappingInfo.SourceToTarget(item.GetDrawingPoint())
            End If
        End Function

        Private Function GetClosedLines(ByVal items() As PointF) As PointF()
            Return GetClosedLinesPointMode(items)
        End Function

        ''' <summary>
        ''' Builds the same two-sided outline as GetClosedCurvePoints, but from points already in
        ''' target space, with a zone of CurveBound + Thickness (3 for Thickness 1). The array must
        ''' not be empty.
        ''' </summary>
        Private Function GetClosedLinesPointMode(ByVal items() As PointF) As PointF()
            Dim l_ItemsCount As Integer = items.Length * 2
            Dim l_Items(l_ItemsCount - 1) As PointF
            Dim l_Pts() As PointF

            For ltmp_Index As Integer = 0 To items.Length - 1
                l_Pts = LogPoint.GetPointZone(items(ltmp_Index), CurveBound + Me.Thickness)
                l_Items(ltmp_Index) = l_Pts(0)
                l_Items(l_ItemsCount - 1 - ltmp_Index) = l_Pts(1)
            Next

            l_Items(0).X += 2
            l_Items(l_ItemsCount - 1).X -= 2
            l_Items(items.Length - 1).X += 2
            l_Items(items.Length).X -= 2

            Return l_Items
        End Function

        ''' <summary>
        ''' Maps each point's drawing position from source to target space, keeping the order.
        ''' </summary>
        Protected Function GetTargetPoints(ByVal value As DataPointCollection) As PointF()
            Dim l_CurvePoints(value.Count - 1) As PointF

            For i As Integer = 0 To value.Count - 1
                l_CurvePoints(i) = Me.MappingInfo.SourceToTarget(value(i).GetDrawingPoint())
            Next i

            Return l_CurvePoints
        End Function

        ''' <summary>
        ''' Chooses between open lines and a closed curve from the series' own Count, not from the
        ''' count of the list passed in.
        ''' </summary>
        Protected Function GetSmoothPath(ByVal value As DataPointCollection) As Drawing2D.GraphicsPath
            Dim l_GraphicsPath As New Drawing2D.GraphicsPath()

            Select Case Me.Count
                Case 0
                    'Nothing to draw

                Case 1
                    l_GraphicsPath.AddLines(GetClosedCurvePoints(value))

                Case Else
                    l_GraphicsPath.AddClosedCurve(GetClosedCurvePoints(value))
            End Select

            Return l_GraphicsPath
        End Function

        ''' <summary>
        ''' Outline path of the given points joined by straight segments; the list must not be
        ''' empty.
        ''' </summary>
        Protected Function GetLinesPath(ByVal value As DataPointCollection) As Drawing2D.GraphicsPath
            Dim l_GraphicsPath As New Drawing2D.GraphicsPath()

            l_GraphicsPath.AddLines(GetClosedCurvePoints(value))

            Return l_GraphicsPath
        End Function

        ''' <summary>
        ''' Adds a corner wherever Y changes: samples (0,1),(5,3) become (0,1),(5,1),(5,3), so the
        ''' value holds until the next sample. It reads value(0), so the list must not be empty.
        ''' </summary>
        Protected Function GetBooleanPath(ByVal value As DataPointCollection) As Drawing2D.GraphicsPath
            Dim l_DataPoint As New DataPointCollection()
            Dim lPreviousDataPoint As LogPoint = value(0)

            l_DataPoint.AddPoint(lPreviousDataPoint)

            For i As Integer = 1 To value.Count - 1
                Dim litm As LogPoint = value(i)

                If lPreviousDataPoint.Y <> litm.Y Then
                    l_DataPoint.AddPoint(litm.CopyTo(litm.X, lPreviousDataPoint.Y))
                End If

                l_DataPoint.AddPoint(litm)
                lPreviousDataPoint = litm
            Next

            Dim l_GraphicsPath As New Drawing2D.GraphicsPath()

            l_GraphicsPath.AddLines(GetClosedBooleanPoints(l_DataPoint))

            Return l_GraphicsPath
        End Function

        ''' <summary>
        ''' Same corner insertion as GetBooleanPath, but on copies made by CopyToStepPoint, so the
        ''' source points are left unchanged. The result is a new collection.
        ''' </summary>
        Protected Function GetStepPoints(ByVal value As DataPointCollection) As DataPointCollection
            Dim l_DataPoint As New DataPointCollection()
            Dim lPreviousDataPoint As LogPoint = value(0).CopyToStepPoint()

            l_DataPoint.AddPoint(lPreviousDataPoint)

            For i As Integer = 1 To value.Count - 1
                Dim litm As LogPoint = value(i).CopyToStepPoint()

                If lPreviousDataPoint.Y <> litm.Y Then
                    l_DataPoint.AddPoint(litm.CopyTo(litm.X, lPreviousDataPoint.Y))
                End If

                l_DataPoint.AddPoint(litm)
                lPreviousDataPoint = litm
            Next

            Return l_DataPoint
        End Function

        Protected Function GetStepPath(ByVal value As DataPointCollection) As Drawing2D.GraphicsPath
            Return GetLinesPath(GetStepPoints(value))
        End Function

        ''' <summary>
        ''' Corner insertion on the original points without step conversion, returned as a
        ''' straight-line outline path.
        ''' </summary>
        Protected Function GetStepPathWithTransform(ByVal value As DataPointCollection) As Drawing2D.GraphicsPath
            Dim l_DataPoint As New DataPointCollection()
            Dim lPreviousDataPoint As LogPoint = value(0)

            l_DataPoint.AddPoint(lPreviousDataPoint)

            For i As Integer = 1 To value.Count - 1
                Dim litm As LogPoint = value(i)

                If lPreviousDataPoint.Y <> litm.Y Then
                    l_DataPoint.AddPoint(litm.CopyTo(litm.X, lPreviousDataPoint.Y))
                End If

                l_DataPoint.AddPoint(litm)
                lPreviousDataPoint = litm
            Next

            Return GetLinesPath(l_DataPoint)
        End Function

        ''' <summary>
        ''' Returns Nothing for any line style other than Line, Curve or Step.
        ''' </summary>
        Public Function GetCurveGraphicsPath(ByVal value As DataPointCollection) As Drawing2D.GraphicsPath
            Select Case Me.LineStyle
                Case SeriesLineStyle.Line
                    Return GetLinesPath(value)

                Case SeriesLineStyle.Curve
                    Return GetSmoothPath(value)

                Case SeriesLineStyle.Step
                    Return GetStepPath(value)

                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Path with one circle of radius CurveBound per point, used as the point part of the
        ''' hit-test Region in PaintWithPath.
        ''' </summary>
        Public Function GetPointsGraphicsPath(ByVal value As DataPointCollection) As Drawing2D.GraphicsPath
            Dim l_GraphicsPath As New Drawing2D.GraphicsPath()

            For Each l_DataPoint As LogPoint In value
                l_GraphicsPath.AddEllipse(LogPoint.GetPointBounds(Me.MappingInfo.SourceToTarget(l_DataPoint.GetDrawingPoint()), CurveBound))
            Next l_DataPoint

            Return l_GraphicsPath
        End Function

        ''' <summary>
        ''' Widens the series and axis bounds for each point that is actually inserted. The event it
        ''' raises reaches the Others handler as "LogPoint", where no case matches.
        ''' </summary>
        Private Sub NewDataPointInserted(sender As Object, e As Braretix.Shared.Collections.PowerListEventArgs(Of LogPoint)) Handles MyBase.Inserted
            Me.UpdateBounds(e.Element)
            RaiseEvent PropertyChanged(Me, New Braretix.Win.Graphics.TrendLog.Events.PropertyChangedArgs(Me, e.Element, Nothing, "LogPoint", Group.Series))
        End Sub

        ''' <summary>
        ''' While the owner is paused the insert is cancelled and the point is buffered for replay.
        ''' Bounds are still widened so the axes cover the held points.
        ''' </summary>
        Private Sub Series_Inserting(sender As Object, e As CancelPowerListEventArgs(Of LogPoint)) Handles MyBase.Inserting
            If Owner.Pause Then
                e.Cancel = True
                Me.ReceivedLogPointsWhilePausing.Add(e.Element)
                Me.UpdateBounds(e.Element)
            End If
        End Sub

        ''' <summary>
        ''' Widens raw and step-converted bounds. The vertical axis is widened with both versions so
        ''' it fits either drawing mode; the horizontal axis only needs the raw X.
        ''' </summary>
        Protected Sub UpdateBounds(e As LogPoint)
            Dim l_StepPoint As LogPoint = e.CopyToStepPoint()

            StepMaximum = Math.Max(l_StepPoint.Y, StepMaximum)
            StepMinimum = Math.Min(l_StepPoint.Y, StepMinimum)
            Maximum = Math.Max(e.Y, Maximum)
            Minimum = Math.Min(e.Y, Minimum)

            VerticalAxis.UpdateBounds(e)
            VerticalAxis.UpdateBounds(l_StepPoint)
            HorizontalAxis.UpdateBounds(e)
        End Sub

        ''' <summary>
        ''' Unlinks a removed point from both neighbours in both directions, so the neighbours lose
        ''' their link to each other's side as well.
        ''' </summary>
        Private Sub Series_Removed(sender As Object, e As PowerListEventArgs(Of LogPoint)) Handles MyBase.Removed
            If Not e.Element.Next Is Nothing Then
                e.Element.Next.Previous = Nothing
                e.Element.Next = Nothing
            End If

            If Not e.Element.Previous Is Nothing Then
                e.Element.Previous.Next = Nothing
                e.Element.Previous = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Replaces the plan mapping when an axis mapping changes; the stored axes themselves are
        ''' not changed.
        ''' </summary>
        Public Sub SetMappingInfo(ByVal horizontal As LineMapInfo, ByVal vertival As LineMapInfo)
            Me.MappingInfo = New PlanMapInfo(Owner, horizontal, vertival)
        End Sub

#Region " IDisposable Methods "

        ''' <summary>
        ''' Delegates to the Boolean Dispose overload and suppresses finalization, since cleanup has
        ''' already been done.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

        Public Overrides Function ToString() As String
            Return String.Format("{0} As {1}", Me.Name, Me.GetType().Name)
        End Function

#Region " Get Data Point "

        ''' <summary>
        ''' Takes a target X and reads the series at that column: the centre of the painted Region
        ''' there gives the Y. Returns Nothing when the series was not painted at that X.
        ''' </summary>
        Public Function GetVirtualDataPointByValue(ByVal x As Single, ByVal y As Single, g As System.Drawing.Graphics) As PointInfo
            Dim rect As RectangleF = GetRectangleOnSeries(x, g)

            If rect.IsEmpty Then Return Nothing

            Dim transPoint As Single = rect.Y + rect.Height / 2
            Dim values() As String = VerticalAxis.GetValueName(MappingInfo.VerticalTargetToSource(transPoint))
            Return New PointInfo(Me, x, transPoint, values(0), Me.DisplayName, Nothing, New PointF(x, y))
        End Function

        ''' <summary>
        ''' The probe rectangle spans twice the vertical axis length in target units starting at Y
        ''' 0. Intersecting it with a clone leaves the stored Region unchanged; the bounds are empty
        ''' when the series was not painted at this X.
        ''' </summary>
        Protected Function GetRectangleOnSeries(ByVal x As Single, ByVal g As System.Drawing.Graphics) As RectangleF
            Dim heightRegion As Single = 2 * MappingInfo.VerticalMapInfo.SourceToTargetLength(VerticalAxis.SourceLength)
            Dim regionOnLine As RectangleF = LogPoint.GetPointBounds(New PointF(x, 0), 8)

            regionOnLine.Height = heightRegion

            Using mergeRegion As Region = Region.Clone()
                mergeRegion.Intersect(regionOnLine)

                Return mergeRegion.GetBounds(g)
            End Using
        End Function

        ''' <summary>
        ''' Searches valid points first and invalid ones only if nothing matched; the match is then
        ''' refined through the point's relationships.
        ''' </summary>
        Public Function GetDataPointByValue(ByVal value As Single, ByVal epsilon As Single, ByVal x As Single, y As Single) As PointInfo
            LastSelectedPoint = GetIntervalPointsByValue(value, epsilon, Me.Items)

            If LastSelectedPoint Is Nothing Then
                LastSelectedPoint = GetIntervalPointsByValue(value, epsilon, Me.InvalidItems)
            End If

            If LastSelectedPoint IsNot Nothing Then
                LastSelectedPoint = LastSelectedPoint.SearchInRelationship(value, epsilon)
            End If

            Return GetPointInfo(LastSelectedPoint, x, y)
        End Function

        Protected Function GetPointInfo(ByVal value As LogPoint, ByVal x As Single, ByVal y As Single) As PointInfo
            If value Is Nothing Then Return Nothing

            Dim Msg As String = " ( {3}: {1}, {2}: {0} ) "
            Dim description As String = String.Format(Msg, HorizontalAxis.GetValueFullName(value.X), VerticalAxis.GetValueFullName(value.Y), HorizontalAxis.BaseDisplayName, VerticalAxis.DisplayName)

            Return New PointInfo(Me, value.X, value.Y, Me.DisplayName, description, value, New PointF(x, y))
        End Function

        ''' <summary>
        ''' Assumes items are sorted by ascending X. A value past the last X never matches, while a
        ''' value before the first X matches the first point only within epsilon. Values in range go
        ''' to the nearest-point search with no epsilon check.
        ''' </summary>
        Private Function GetIntervalPointsByValue(value As Single, epsilon As Single, items As PowerList(Of LogPoint)) As LogPoint
            If (items.Count > 0) AndAlso (value > items(items.Count - 1).X) Then Return Nothing

            Select Case items.Count
                Case 0
                    Return Nothing

                Case 1
                    If System.Math.Abs(value - items(0).X) > epsilon Then
                        Return Nothing
                    End If

                    Return items(0)

                Case Else
                    If value < items(0).X Then
                        If System.Math.Abs(value - items(0).X) > epsilon Then
                            Return Nothing
                        End If

                        Return items(0)
                    Else
                        ' Binary search to the nearest X; the tolerance is not applied here.
                        Return SearchNearrestPoint(0, items.Count - 1, value, items)
                    End If
            End Select
        End Function

        Public Sub SetDataPointByValue(x As Single, y As Single)
            If Not Me.Visible Then Return
            Me.MousePointInfo = GetDataPointByValue(Me.MappingInfo.HorizontalTargetToSource(x), GetRelationBound(), x, y)
        End Sub

        ''' <summary>
        ''' Tolerance for matching the mouse X to a sample. Example: horizontal axis Maximum 100, Minimum 0 and 9
        ''' samples in total give 10. Held and invalid samples count too. With fewer than 2 samples
        ''' the tolerance is at least the source width of 20 target units. With none, the bounds
        ''' still hold their start values, so the ratio is negative and that floor is what is used.
        ''' </summary>
        Protected Function GetRelationBound() As Single
            Dim l_Count As Integer = Me.Count + Me.InvalidItems.Count + ReceivedLogPointsWhilePausing.Count
            Dim bound As Single = (Me.HorizontalAxis.Maximum - Me.HorizontalAxis.Minimum) / (l_Count + 1)

            If l_Count < 2 Then
                bound = Math.Max(Me.HorizontalAxis.MappingInfo.TargetToSourceLength(20), bound)
            End If

            Return bound
        End Function
        ''' <summary>
        ''' Halving keeps the middle index in both halves, so the nearest neighbour is never
        ''' dropped. With indices 0..10 the middle is 5, then 5..10 or 0..5, until the span is at
        ''' most 3 and a linear scan finishes.
        ''' </summary>
        Private Function SearchNearrestPoint(ByVal minIndex As Integer, ByVal maxIndex As Integer, ByVal value As Single, items As PowerList(Of LogPoint)) As LogPoint
            Dim l_Number As Integer = maxIndex - minIndex
            If l_Number <= 3 Then Return LinearSearch(minIndex, maxIndex, value, items)

            Dim l_x As Single
            Dim l_Index As Integer = minIndex + (maxIndex - minIndex) \ 2

            l_x = items(l_Index).X

            If l_x = value Then Return items(l_Index)

            If l_x < value Then
                Return SearchNearrestPoint(l_Index, maxIndex, value, items)
            Else
                Return SearchNearrestPoint(minIndex, l_Index, value, items)
            End If
        End Function

        ''' <summary>
        ''' Nearest X by absolute distance; the strict comparison keeps the lower index on ties.
        ''' </summary>
        Private Function LinearSearch(ByVal minIndex As Integer, ByVal maxIndex As Integer, ByVal value As Single, items As PowerList(Of LogPoint)) As LogPoint
            Dim distance As Single
            Dim resultIndex As Integer

            Dim lCurrentItem As LogPoint = items(minIndex)
            distance = Math.Abs(lCurrentItem.X - value)
            resultIndex = minIndex

            For iIndex As Integer = minIndex + 1 To maxIndex
                Dim litm As LogPoint = items(iIndex)
                Dim ltmp_Distance As Single = Math.Abs(value - litm.X)

                If ltmp_Distance < distance Then
                    resultIndex = iIndex
                    lCurrentItem = litm
                    distance = ltmp_Distance
                End If
            Next
            Return lCurrentItem
        End Function

#End Region

        ''' <summary>
        ''' Replaces the legend hit area with the given rectangle.
        ''' </summary>
        Public Sub SetLegendRegion(ByVal rect As RectangleF)
            NameRegion.MakeEmpty()
            NameRegion.Union(rect)
        End Sub

#Region " Drawing Properties Related "

        ''' <summary>
        ''' The change is announced only when Tools.Manager.OnPropertyChanging returns True; the
        ''' event carries the new value and the old reference, and the handlers read the old one.
        ''' </summary>
        Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String, ByVal [group] As Group) As Boolean
            If Tools.Manager.OnPropertyChanging(Of Series)(Me, reference, value, name) Then
                RaiseEvent PropertyChanged(Me, New Events.PropertyChangedArgs(Me, value, reference, name, [group]))
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Handles both this series' events and the owner's. Matching is by group and property name
        ''' only, not by sender.
        ''' </summary>
        Private Sub OnSeriesPropertyChanged(ByVal sender As Object, ByVal e As Events.PropertyChangedArgs) Handles Me.PropertyChanged
            Select Case e.Group
                Case TrendLog.Group.Color
                    OnPropertyChangedGroupColor(sender, e)

                Case TrendLog.Group.Drawing
                    OnPropertyChangedGroupDrawing(sender, e)

                Case Else
                    OnPropertyChangedGroupOthers(sender, e)

            End Select
        End Sub

        Private Sub OnPropertyChangedGroupColor(ByVal sender As Object, ByVal e As Events.PropertyChangedArgs)
            Select Case e.PropertyName
                Case "Color"
                    ' Assigning Brush and Pen reports those changes too, and that disposes the old
                    ' objects; assigning PointColor then runs the PointColor case, which rebuilds
                    ' the point brush and pen.
                    Me.Brush = New SolidBrush(Me.Color)
                    Me.Pen = New Pen(Me.Color, Me.Thickness)
                    Me.Pen.DashStyle = Me.LinePattern
                    Me.PointColor = Me.Color
                    If Owner.SeriesAxisColorSynchronized Then
                        If HorizontalAxis IsNot Nothing Then HorizontalAxis.Color = Me.Color
                        If VerticalAxis IsNot Nothing Then VerticalAxis.Color = Me.Color
                    End If
                Case "PointColor"
                    Me.PointBrush = New SolidBrush(Me.PointColor)
                    Me.PointPen = New Pen(Me.PointColor, Me.Thickness)

                ' Only disposes the replaced object and returns without refreshing; the refresh
                ' comes from the Color or PointColor case that made the change.
                Case "Brush", "PointBrush", "Pen", "PointPen"
                    Tools.Manager.Dispose(TryCast(e.OldPropertyValue, System.IDisposable))
                    Return

                Case Else
                    Return
            End Select

            Owner.Refresh()
        End Sub

        Private Sub OnPropertyChangedGroupDrawing(ByVal sender As Object, ByVal e As Events.PropertyChangedArgs)
            Select Case e.PropertyName
                Case "DashStyle"
                    Pen.DashStyle = LinePattern
                Case "Thickness"
                    If Pen IsNot Nothing Then
                        Pen.Width = Thickness
                    End If
                    If PointPen IsNot Nothing Then
                        PointPen.Width = Thickness
                    End If
                Case "DisplayName"
                    Owner.OnMenuItemStatusChanged(Me, e)

                ' Only a refresh is needed; painting reads these values directly.
                Case "PointShape", "DrawingMode"

                Case "Visible"
                    ' Hiding drops any hover or selection, so nothing stays highlighted on a
                    ' hidden series.
                    If Not Me.Visible Then
                        MousePointInfo = Nothing
                        LastSelectedPoint = Nothing
                    End If

                Case Else
                    Return

            End Select

            Owner.Refresh()
        End Sub

        Private Sub OnPropertyChangedGroupOthers(ByVal sender As Object, ByVal e As Events.PropertyChangedArgs)
            Select Case e.PropertyName
                ' A map rebuild or resize makes the stored hover position stale.
                Case "InitializeMaps", "ControlResize"
                    MousePointInfo = Nothing

                Case "Pause"
                    ' When the pause ends after buffered points were dropped, the series is
                    ' replaced by the buffer and an "ItemsCountChanged" event is raised. Otherwise
                    ' the buffer is appended. A new pause clears the expired flag.
                    If Not Owner.Pause Then
                        If PausingPointsExpired Then
                            Me.Clear()
                            Me.AddRange(ReceivedLogPointsWhilePausing, False)
                            RaiseEvent PropertyChanged(Me, New Braretix.Win.Graphics.TrendLog.Events.PropertyChangedArgs(Me, Me.[GetType]().Name, Me.[GetType]().Name, "ItemsCountChanged", Group.Series))
                        Else
                            Me.AddRange(ReceivedLogPointsWhilePausing, True)
                        End If

                        ReceivedLogPointsWhilePausing.Clear()
                    Else
                        PausingPointsExpired = False
                    End If

                Case "MousePointInfo", "MaximumCount"
                    Owner.Refresh()

                Case Else
                    Return

            End Select
        End Sub

        ''' <summary>
        ''' Accepts a zoom rectangle only when both its source width and height exceed 1e-6.
        ''' </summary>
        Public Function IsValidZoomRegion(ByVal rect As RectangleF) As Boolean
            Dim l_Ranges As RectangleF = Me.MappingInfo.TargetToSource(rect)

            Return Math.Min(l_Ranges.Width, l_Ranges.Height) > 1.0E-06F
        End Function

        ''' <summary>
        ''' Does nothing until Count exceeds the owner's limit. Not paused, it removes the oldest
        ''' points: with Count 105 and MaximumCount 100, indices 0 to 4 go and the result is True.
        ''' Paused, it trims the oldest buffered points instead and returns False.
        ''' </summary>
        Public Function UpdateDataCount() As Boolean
            Dim result As Boolean = False

            If Me.Count > Owner.MaximumCount Then
                Dim lRemovedElements As New List(Of LogPoint)()

                If Owner.Pause Then
                    'Only if previous point where expired
                    If ReceivedLogPointsWhilePausing.Count > Me.MaximumCount Then
                        PausingPointsExpired = True

                        For iIndex As Integer = 0 To ReceivedLogPointsWhilePausing.Count - Me.MaximumCount - 1
                            lRemovedElements.Add(ReceivedLogPointsWhilePausing(iIndex))
                        Next

                        For Each item As LogPoint In lRemovedElements
                            ReceivedLogPointsWhilePausing.Remove(item)
                        Next
                    End If
                Else
                    For i As Integer = 0 To Me.Count - Me.MaximumCount - 1
                        lRemovedElements.Add(Me(i))
                    Next

                    result = lRemovedElements.Count > 0

                    For Each litm In lRemovedElements
                        Me.Remove(litm)
                    Next
                End If

                ' Invalid points at or before the X of the last dropped point are removed too,
                ' assuming the dropped points are in ascending X order.
                If lRemovedElements.Count > 0 AndAlso Me.InvalidItems.Count > 0 Then
                    Dim l_MaxTime As Single = lRemovedElements(lRemovedElements.Count - 1).X

                    lRemovedElements.Clear()

                    For Each litm As LogPoint In InvalidItems
                        If litm.X <= l_MaxTime Then
                            lRemovedElements.Add(litm)
                        End If
                    Next

                    For Each litm In lRemovedElements
                        Me.InvalidItems.Remove(litm)
                    Next
                End If

                lRemovedElements.Clear()
            End If

            Return result
        End Function

        ''' <summary>
        ''' Resets bounds to their start values so the next UpdateBounds takes the first new point.
        ''' Vertical bounds reset only under AutoRange; horizontal bounds always reset.
        ''' </summary>
        Public Overrides Sub Clear()
            MyBase.Clear()

            If Owner.AutoRange Then
                Me.Maximum = System.Single.MinValue
                Me.Minimum = System.Single.MaxValue
                Me.StepMinimum = System.Single.MaxValue
                Me.StepMaximum = System.Single.MinValue
                Me.VerticalAxis.Maximum = System.Single.MinValue
                Me.VerticalAxis.Minimum = System.Single.MaxValue
            End If

            Me.HorizontalAxis.Maximum = System.Single.MinValue
            Me.HorizontalAxis.Minimum = System.Single.MaxValue
            Me.MousePointInfo = Nothing
            Me.LastSelectedPoint = Nothing
        End Sub


#End Region

#End Region

    End Class

End Namespace
