' Maps a horizontal axis's source values onto the chart's pixel width through a LineZoomMapInfo,
' and keeps that mapping, the scrollbar and the data bounds in step. Incoming points widen Minimum
' and Maximum through UpdateBounds. UpdateDisplayBounds then extends the source range, moves the
' view forward when the data end reaches the right edge, and refits start and length to the
' series. ScrollbarToSource and SourceToScrollbar convert between the scrollbar value and
' MappingInfo.SourceLocation in both directions, and Owner.Manual stops each change from echoing
' back. Paint walks the marks one source step at a time from the first visible one, drawing ticks,
' labels and optional background lines.
Imports Braretix.Win.Graphics.TrendLog.Events
Imports System.Windows.Forms
Imports System.Drawing

Namespace Graphics.TrendLog
    Public MustInherit Class HorizontalAxisInfo
        Inherits AxisInfo

        Public Overrides ReadOnly Property IsVertical As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Unless StartSeriesAtLeft is set, the source window starts one full visible length before
        ''' startValue, so new data enters at the right: with startValue 100 and valueLength 60 the
        ''' view first covers 40 to 100. SourceLength starts at 0 and grows as points arrive.
        ''' </summary>
        Protected Sub New(ByVal owner As TrendLogManager, ByVal name As String, ByVal color As Color, ByVal lineColor As Color, ByVal font As Font, ByVal startValue As Single, ByVal valueLength As Single)
            MyBase.New(owner, name, color, lineColor, font)
            MappingInfo = New LineZoomMapInfo(owner, If(Me.Owner.StartSeriesAtLeft, startValue, startValue - valueLength), valueLength, 0, Me.Owner.Control.Width, False, Me.Name)
            MappingInfo.AxisOwner = Me
            SourceLength = 0
            SourceLocation = MappingInfo.SourceLocation
            SourceStartValue = startValue
            MaxVisibleSourceLength = valueLength
            ScrollBar = New HorizontalScrollBar(Me.Owner, Me)
        End Sub

        ''' <summary>
        ''' Places the axis at the vertical location held in the settings. The name position passed
        ''' along sits at the right edge, 6 pixels in from the end of the measured base name and
        ''' just above the line.
        ''' </summary>
        Public Overrides Sub UpdateAxis(ByVal size As SizeF)
            Location = New PointF(0, Settings.Location)
            MakeAxisLine(New PointF(Owner.Control.Width - TextRenderer.MeasureText(BaseDisplayName, Font).Width - 6, Settings.Location - Font.Height - 3))
        End Sub

        ''' <summary>
        ''' Initialize the axis line (regions and line values).
        ''' </summary>
        Private Sub MakeAxisLine(ByVal nameLocation As PointF)
            ' The axis hit region is a strip Thickness + 2 high around the axis location, widened
            ' past the control width. ScrollbarRegion is a 12-pixel-high strip of the same width,
            ' which SelectedAxisCollection.GetVisibleItem tests against.
            Dim size As Single = Thickness + 2
            Dim rect As RectangleF = LogPoint.GetPointBounds(Location, size)
            Dim start As PointF = rect.Location
            Dim end1 As SizeF = New SizeF(Owner.Control.Width + rect.Width, rect.Height)
            rect = New RectangleF(start, end1)
            AxisRegion.MakeEmpty()
            AxisRegion.Union(rect)
            ScrollbarRegion.MakeEmpty()
            ScrollbarRegion.Union(New RectangleF(LogPoint.GetPointBounds(Location, 6).Location, New SizeF(rect.Width, 12)))
        End Sub

        ''' <summary>
        ''' Settings measures each mark label over the visible source range and keeps the widest
        ''' one. A horizontal axis needs only a fixed height: one font height plus 12 pixels.
        ''' </summary>
        Public Overrides Function GetAxispace(ByVal startingValue As Single, ByVal count As Integer, ByVal minLength As Single) As Single
            Settings.SetLinesData(startingValue, count, MappingInfo.SourceLocation, MappingInfo.SourceLocation + MappingInfo.SourceLength)
            Return Font.Height + 12
        End Function

        ''' <summary>
        ''' SourceToScrollbar raises Manual while it sets the value, so this handler returns early
        ''' and a programmatic change is not written back into the mapping.
        ''' </summary>
        Protected Overrides Sub ScrollBarValueChanged()
            If Owner.Manual Then Return
            ScrollbarToSource()
            Me.Owner.Refresh()
        End Sub

        ''' <summary>
        ''' Changes Visible only when it differs, but always refreshes the scrollbar info because
        ''' the source range may have moved.
        ''' </summary>
        Public Sub SetHScrollbarVisibility(ByVal value As Boolean)
            Dim hasVisibilityChanged = ScrollBar.Visible = False
            If Not (value.Equals(ScrollBar.Visible)) Then
                ScrollBar.Visible = value
            End If
            UpdateScrollbarInfo()
        End Sub

        Public Overrides Sub Paint(ByVal g As System.Drawing.Graphics)
            UpdateSetpValue(60)
            Dim baseValue As Single = GetBaseValue()
            Dim count As Integer = GetPointsNumber(baseValue)
            ' Marks advance by SourceStepValue in source units and by the matching target step in
            ' pixels, so both stay aligned without mapping each mark separately.
            Dim nextLocation As Single = MappingInfo.SourceToTarget(baseValue)
            Dim step1 As Single = GetTargetStepValue()
            ' Thin axes are drawn as a plain line; thicker ones as a gradient band Thickness + 1
            ' high, centred on the axis.
            If (Thickness < 3) Then
                g.DrawLine(Pen, Location, New PointF(Owner.Control.Width, Location.Y))
            Else
                Dim rectangle As Rectangle = New Rectangle(Location.X, Location.Y - (Thickness + 1) / 2, Owner.Control.Width, Thickness + 1)
                Using brush As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(rectangle, ScrollBar.GetGradientColor(), Me.Color, Drawing2D.LinearGradientMode.Vertical)
                    g.FillRectangle(brush, rectangle)
                End Using
            End If
            Tag = Nothing
            Dim drawBackgroundLines As Boolean = Selected AndAlso Owner.BackLinesDrawing
            ' The loop is inclusive and draws count + 1 marks. Marks left of the plot area are
            ' skipped, but both positions still advance.
            For i = 0 To count
                Dim valueNames As String() = GetValueName(baseValue)
                Dim nameLocation As PointF = New PointF(nextLocation - g.MeasureString(valueNames(0), Font).Width / 2, Location.Y + Font.Height / 2)
                Dim dataLocation As PointF = New PointF(nextLocation, Location.Y)
                If dataLocation.X >= Owner.TargetBounds.X Then
                    If drawBackgroundLines Then g.DrawLine(LinePen, New PointF(dataLocation.X, 0), dataLocation)
                    g.DrawLine(Pen, New PointF(dataLocation.X, dataLocation.Y - 2), dataLocation)
                    g.DrawString(valueNames(0), Font, Brush, nameLocation)
                    ' A second label line, when present, is centred above the axis, one and a half
                    ' font heights up.
                    If Not String.IsNullOrEmpty(valueNames(1)) Then g.DrawString(valueNames(1), Font, Brush, New PointF(nextLocation - g.MeasureString(valueNames(1), Font).Width / 2, Location.Y - Font.Height * 3 / 2))
                End If
                baseValue += SourceStepValue
                nextLocation += step1
            Next
            ' After the loop baseValue is one step past the last mark, so the name comes from the
            ' last mark drawn. With base 10, step 5 and count 3, the marks are 10, 15, 20 and 25,
            ' and the name uses 25.
            DisplayName = GetDisplayName(baseValue - SourceStepValue)
        End Sub

        Public Overrides Sub PaintAxisName(ByVal g As System.Drawing.Graphics)
            Dim displayNameSize As SizeF = g.MeasureString(DisplayName, Font)
            Dim displayNameWidth As Single = displayNameSize.Width
            ' Fills a background rectangle at the right edge before drawing the name, so the name
            ' hides any marks beneath it. The same rectangle is then stored in DisplayNameRegion.
            Dim displayNameRect As RectangleF = New RectangleF(New PointF(Owner.Control.Width - displayNameWidth - 6, Settings.Location - Font.Height * 3 / 2), New SizeF(displayNameWidth, Font.Height + 2))
            g.FillRectangle(Owner.BackColorBrush, displayNameRect)
            g.DrawString(DisplayName, Font, Brush, displayNameRect, Format)
            DisplayNameRegion.MakeEmpty()
            DisplayNameRegion.Union(displayNameRect)
        End Sub

        Public Overrides Function GetBaseValue() As Single
            Return GetBaseValue(MappingInfo.TargetToSource(Owner.TargetBounds.Left), SourceStepValue)
        End Function

        Public Overrides Function GetPointsNumber(ByVal value As Single) As Integer
            ' Counts whole steps between value and the source value at the plot's right edge.
            ' Right edge 47, value 10 and step 5 give 37 / 5 = 7.4, truncated to 7.
            Return Math.Truncate(Math.Abs(MappingInfo.TargetToSource(Owner.TargetBounds.Right) - value) / SourceStepValue)
        End Function

        Friend Overrides Function GetTargetLength() As Single
            Return Owner.TargetBounds.Width
        End Function

        Protected Overrides Function GetZoomLocation() As Single
            ' The pixel offset of the zoom rectangle's left edge from the plot's left edge, scaled
            ' by RatioToTarget. The two scrollbar conversions subtract or add this offset.
            Return Math.Abs((Owner.ZoomRectangle.Left - Owner.TargetBounds.Left) * MappingInfo.RatioToTarget)
        End Function

        Protected Overrides Function GetZoomAddedLength() As Single
            Return Math.Abs((Owner.TargetBounds.Right - Owner.ZoomRectangle.Right) * MappingInfo.RatioToTarget)
        End Function

        Public Overrides Sub ScrollbarToSource()
            If Owner.Updating Then Return
            ' Treats the scrollbar value as a pixel offset from SourceStartValue.
            ' SourceToScrollbar applies the inverse: with start 0, zoom offset 0 and 2 pixels per
            ' unit, SourceLocation 100 maps to value 200 and back again.
            MappingInfo.SourceLocation = SourceStartValue + MappingInfo.TargetToSourceLength(ScrollBar.Value) - GetZoomLocation()
        End Sub

        Public Function GetSourceDelta(ByVal value As Single) As Single
            ' Clamps a forward shift so the window stops where the data end reaches the right
            ' edge. 300 units at 2 pixels per unit over a 500-pixel plot leave 100 extra pixels,
            ' which sets the limit at start + 50 minus the zoom offset; from location 40, a shift
            ' of 20 becomes 10. With no extra pixels the shift passes through unchanged.
            Dim targetExcess = MappingInfo.SourceToTargetLength(SourceLength) - GetTargetLength()
            If targetExcess > 0 Then
                Dim limitLocation As Single = SourceStartValue + MappingInfo.TargetToSourceLength(targetExcess) - GetZoomLocation()
                If limitLocation < MappingInfo.SourceLocation + value Then Return Math.Min(limitLocation - MappingInfo.SourceLocation, value)
            End If
            Return value
        End Function

        Protected Overrides Sub SourceToScrollbar()
            If Not ScrollBar.Visible Then Return
            Owner.Manual = True
            ScrollBar.Value = MappingInfo.SourceToTargetLength(MappingInfo.SourceLocation - SourceStartValue + GetZoomLocation())
            Owner.Manual = False
        End Sub

        Public Overrides Sub Scroll(ByVal key As Keys)
            If Not ScrollBar.Visible Then Return
            If ScrollBar.Disposed Then Return
            ' With NumLock off, numpad 4 and 6 act as Left and Right. Each press moves the view a
            ' tenth of the plot width, clamped to the scrollbar range.
            If Not My.Computer.Keyboard.NumLock Then
                key = If(key = Keys.NumPad4, Keys.Left, key)
                key = If(key = Keys.NumPad6, Keys.Right, key)
            End If
            Select Case key

                Case Keys.Left
                    ScrollBar.Value = Math.Max(ScrollBar.Minimum, ScrollBar.Value - GetScrollStepValue())

                Case Keys.Right
                    ScrollBar.Value = Math.Min(ScrollBar.Maximum, ScrollBar.Value + GetScrollStepValue())

                Case Else
            End Select
        End Sub

        Public Overrides Sub UpdateDisplayBounds()
            ' Sentinel values in Maximum and Minimum mean no point has reached UpdateBounds yet,
            ' and an empty plot area cannot be mapped, so the method returns early in either case.
            If Maximum.Equals(Single.MinValue) Then Return
            If Minimum.Equals(Single.MaxValue) Then Return
            If Owner.TargetBounds.Width <= 0 Then Return
            If Owner.TargetBounds.Height <= 0 Then Return
            ' Any growth of Maximum beyond the current source end extends the range while the
            ' chart is not paused. The view follows only if the data end already touched the right
            ' edge, which is checked after SourceLength grows.
            Dim length = Maximum - (SourceStartValue + SourceLength)
            If length > 0 AndAlso Not Owner.Pause Then
                SourceLength += length
                SourceLocation += length
                If Me.SourceLocationNeedUpdate Then
                    MappingInfo.SourceLocation += GetSourceDelta(length)
                End If
            End If
            FilterCollectionItems()
            ' Calls EndUpdate only when this call started the update, so an outer BeginUpdate
            ' stays open.
            Dim wasUpdating = Owner.Updating
            Owner.BeginUpdate()
            SetHScrollbarVisibility(IsScrollbarVisible())
            If Not wasUpdating Then Owner.EndUpdate()
        End Sub

        Private Function SourceLocationNeedUpdate() As Boolean
            Return MappingInfo.SourceToTarget(SourceStartValue + SourceLength) >= Me.Owner.TargetBounds.Right
        End Function

        Private Sub FilterCollectionItems()
            Dim collectionCount As Integer = 0
            Dim minValue As Single = Single.MaxValue
            Dim maxValue As Single = Single.MinValue
            'Useful in the case of Events, during which the log may be splited but never displayed.
            Dim isUpdatingLog As Boolean = False
            ' Takes each series' first and last X as the data extent, including points received
            ' while paused.
            For Each item As Series In Me.Series
                isUpdatingLog = isUpdatingLog Or item.UpdateDataCount()
                If item.Count > 0 Then
                    minValue = Math.Min(minValue, item.Item(0).X)
                    maxValue = Math.Max(maxValue, item.Item(item.Count - 1).X)
                End If
                If item.ReceivedLogPointsWhilePausing.Count > 0 Then
                    maxValue = Math.Max(maxValue, item.ReceivedLogPointsWhilePausing.Item(item.ReceivedLogPointsWhilePausing.Count - 1).X)
                End If
            Next
            ' Refits only when the extent is non-empty, at least one series reported new data, and
            ' the extent is wider than the plot. Minimum and Maximum are rounded outward, so an
            ' extent of 2.4 to 9.6 gives 2 and 10.
            If maxValue <= minValue Then Return
            If Not isUpdatingLog Then Return
            If MappingInfo.SourceToTargetLength(maxValue - minValue) > Owner.TargetBounds.Width Then
                If SourceStartValue <> minValue Then
                    Debug.WriteLine("Minimum updated: " & minValue)
                    SourceStartValue = minValue
                End If
                If SourceLength <> maxValue - minValue Then
                    Debug.WriteLine("Maximum updated: " & maxValue)
                    SourceLength = maxValue - minValue
                End If
                Me.Maximum = Math.Ceiling(maxValue)
                Me.Minimum = Math.Truncate(minValue)
            End If
        End Sub

        Public Overrides Sub UpdateBounds(ByVal e As LogPoint)
            ' Maximum is kept one unit past the largest X.
            Maximum = Math.Max(Maximum, e.X + 1)
            Minimum = Math.Min(Minimum, e.X)
            ' With StartSeriesAtLeft, the window start follows Minimum upward.
            If SourceStartValue < Minimum AndAlso Owner.StartSeriesAtLeft Then
                SourceStartValue = Minimum
                SourceLocation = SourceStartValue
            End If
        End Sub

        Protected Overrides Function AdjustSourceLocationOffline() As Boolean
            ' If the location lies before the data start, the window is aligned so the last plot
            ' width of data ends at the right edge; otherwise it starts at SourceStartValue. The
            ' method always reports True.
            If SourceLocation < SourceStartValue Then
                MappingInfo.SourceLocation = SourceStartValue + SourceLength - MappingInfo.TargetToSourceLength(GetTargetLength())
            Else
                MappingInfo.SourceLocation = SourceStartValue
            End If
            Return True
        End Function

        Public Overrides Sub AdjustDisplayLocation()
            MappingInfo.AdjustDisplayLocation()
        End Sub

        Protected Overrides Function GetScrollStepValue() As Single
            Return Owner.TargetBounds.Width / 10
        End Function

    End Class
End Namespace
