' Implements the vertical axis of a trend log chart. A LineZoomMapInfo maps source values onto the
' control's height. The axis lays out its axis and scrollbar regions, paints ticks, labels and
' optional grid lines, and keeps the scrollbar and the mapping's SourceLocation in step. Scrollbar
' values are inverted against the base class mapping. UpdateBounds widens Minimum/Maximum as
' points arrive and shares the result with the axis group. UpdateDisplayBounds then turns that
' range into SourceStartValue/SourceLength and pushes it into the mapping. Owner.Manual is raised
' while the code moves the scrollbar itself, so ScrollBarValueChanged ignores those changes.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Braretix.Win.Tools

Namespace Graphics.TrendLog
''' <summary>
''' Vertical Axis Informations
''' </summary>
Public MustInherit Class VerticalAxisInfo
    Inherits AxisInfo

    ''' <summary>
    ''' Created on demand by MarkPen when unset, released in Dispose, and cleared when a series'
    ''' LinePen changes.
    ''' </summary>
    Private m_MarkPen As Pen = Nothing
    Public Overloads Overrides ReadOnly Property IsVertical() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Pen for the grid line at value zero. When none is assigned, the getter clones LinePen and
    ''' widens it by 2. It stays Nothing while LinePen is Nothing.
    ''' </summary>
    Public Property MarkPen() As Pen
        Get
            If m_MarkPen Is Nothing AndAlso Not LinePen Is Nothing Then
                m_MarkPen = DirectCast(LinePen.Clone(), Pen)
                m_MarkPen.Width += 2
            End If
            Return m_MarkPen
        End Get
        Set(ByVal value As Pen)
            m_MarkPen = value
        End Set
    End Property

    Protected Sub New(ByVal ownerManager As TrendLogManager, ByVal axisName As String, ByVal axisColor As Color, ByVal lineColor As Color, ByVal axisFont As Font, ByVal startValue As Single, ByVal valueLength As Single)
        MyBase.New(ownerManager, axisName, axisColor, lineColor, axisFont)
        ' Source range is startValue to startValue+valueLength and target range is 0 to the
        ' control height. The mapping's SourceLocation is then copied into the axis, so both start
        ' at the same point.
        MappingInfo = New LineZoomMapInfo(ownerManager, startValue, valueLength, 0.0F, Owner.Control.Height, True, Name)
        MappingInfo.AxisOwner = Me
        SourceLocation = MappingInfo.SourceLocation
        SourceLength = valueLength
        SourceStartValue = startValue
        MaxVisibleSourceLength = valueLength
        ScrollBar = New VerticalScrollBar(Owner, Me)
    End Sub

    Public Overrides Sub UpdateAxis(ByVal size As SizeF)
        ' The axis x sits right of the label column (Settings.Location plus the widest label). The
        ' y offset leaves one text row plus 6 pixels, where PaintAxisName draws the name.
        Location = New PointF(Settings.Location + Settings.MaximumNameLength, Font.Height + 6)
        AxisRegion.MakeEmpty()
        Dim axisRect As RectangleF = LogPoint.GetPointBounds(Location, 2 + Thickness)
        Dim location1 As New PointF(axisRect.Location.X, axisRect.Location.Y)
        ' Keeps the bounds' x and width but stretches the height down the whole axis. Example:
        ' size.Height 400, Font.Height 14, rect height 5 gives 400-14-6+5 = 385.
        Dim size1 As New SizeF(axisRect.Width, size.Height - Font.Height - 6 + axisRect.Height)
        axisRect = New RectangleF(location1, size1)
        AxisRegion.Union(axisRect)
        '-- Update Scrollbar region --
        ScrollbarRegion.MakeEmpty()
        Dim scrollbarRec As RectangleF = LogPoint.GetPointBounds(Location, 4)
        Dim scrollbarLoc As New PointF(scrollbarRec.Location.X, scrollbarRec.Location.Y)
        ' The scrollbar region is 12 pixels wide and 8 taller than the axis region, anchored at
        ' bounds of size 4 around Location.
        Dim scrollbarSize As New SizeF(12, axisRect.Height + 8)
        Dim scrollbarBounds As New RectangleF(scrollbarLoc, scrollbarSize)
        ScrollbarRegion.Union(scrollbarBounds)
    End Sub

    Public Overrides Function GetAxispace(ByVal startingValue As Single, ByVal count As Integer, ByVal minLength As Single) As Single
        ' Settings receives the first value, tick count and visible source range to build labels.
        ' The result is the widest label (at least minLength) plus 12 pixels.
        Settings.SetLinesData(startingValue, count, MappingInfo.SourceLocation, MappingInfo.SourceLocation + MappingInfo.SourceLength)
        Return Settings.GetMaxNameLength(minLength) + 12
    End Function

    ''' <summary>
    ''' Paint the axis and its marks with the name 
    ''' </summary>
    ''' <param name="g">graphic context</param>
    Public Overrides Sub Paint(ByVal g As System.Drawing.Graphics)
        Dim tStartingValue As Single
        Dim count As Integer
        ' Grid lines start this far from the left and run to the control's right edge.
        Dim sTargetStart As Single = Owner.Control.Width - Owner.TargetBounds.Width
        ' Must run first, because the base value and tick count below depend on SourceStepValue.
        UpdateSetpValue(48)
        ' Starts two steps below the base value and adds four ticks, so labels just past either
        ' edge are still drawn. Example: base 10, step 5 gives a start of 0.
        tStartingValue = GetBaseValue() - SourceStepValue * 2
        count = GetPointsNumber(tStartingValue) + 4
        ' Source value and target position advance together, by SourceStepValue and step_value per
        ' tick.
        Dim targetLocation As Single = MappingInfo.SourceToTarget(tStartingValue) ' -- Source Location --
        Dim step_value As Single = GetTargetStepValue()
        ' A thin axis is a line from Location to y equal to the target length. A thicker one is a
        ' rectangle Thickness+1 wide, centred on Location.X, with a horizontal gradient from the
        ' scrollbar's gradient color to the axis color.
        If Thickness < 3 Then
            g.DrawLine(Pen, Location, New PointF(Location.X, GetTargetLength()))
        Else
            Dim axisRectangle As New Rectangle(CInt(Location.X - (Thickness + 1) / 2), CInt(Location.Y), Thickness + 1, CInt(GetTargetLength()))
            Using gradientBrush As New LinearGradientBrush(axisRectangle, ScrollBar.GetGradientColor(), Color, LinearGradientMode.Horizontal)
                g.FillRectangle(gradientBrush, axisRectangle)
            End Using
        End If
        ' Background grid lines are drawn only for the selected axis, and only when the owner has
        ' back-line drawing enabled.
        Dim background As Boolean = Selected AndAlso Owner.BackLinesDrawing
        Dim nameLocation As PointF
        Dim textSize As SizeF = New SizeF(GetNameLength(tStartingValue, g), Font.Height)
        For i As Integer = 0 To count
            '-- calculate horizontal/vertical location for name of line 
            Dim names As String() = GetValueName(tStartingValue)
            nameLocation = New PointF(CSng(Settings.Location - 6), CSng(targetLocation - Font.Height / 2))
            Dim linePoint As New PointF(sTargetStart, targetLocation)
            ' The label box is sized from this label, converted back to a number, and the next
            ' step's label.
            textSize = New SizeF(GetNameLength(CSng(names(0)), g), Font.Height)
            ' Ticks within 1.5 font heights of the top are skipped to keep clear of the axis name
            ' row. Example: Font.Height 14 skips y below 21.
            If linePoint.Y >= 3 * Font.Height / 2 Then
                If background Then
                    ' The line at value zero uses the wider MarkPen; every other grid line uses
                    ' LinePen.
                    If IsNumeric(names(0)) AndAlso CDbl(names(0)) = 0 Then
                        g.DrawLine(MarkPen, linePoint, New PointF(Owner.Control.Width, linePoint.Y))
                    Else
                        g.DrawLine(LinePen, linePoint, New PointF(Owner.Control.Width, linePoint.Y))
                    End If
                End If
                ' The tick is a 2-pixel stub right of the axis. Its label box starts 6 pixels left
                ' of Settings.Location and is vertically centred on the tick.
                g.DrawLine(Pen, New PointF(Location.X, linePoint.Y), New PointF(Location.X + 2, linePoint.Y))
                g.DrawString(names(0), Font, Brush, New RectangleF(nameLocation, textSize), Format)
            End If
            tStartingValue += SourceStepValue
            targetLocation += step_value
        Next
    End Sub

    ''' <summary>
    ''' Paint the Axis Name
    ''' </summary>
    Public Overrides Sub PaintAxisName(ByVal g As System.Drawing.Graphics)
        ' The box is filled with the owner's back color before the name is drawn over it. Its
        ' bounds become the new DisplayNameRegion.
        Dim nameSize As SizeF = g.MeasureString(DisplayName, Font)
        Dim maxLength As Single = nameSize.Width
        Dim textLocation As New PointF(Settings.Location + Settings.MaximumNameLength, 3)
        Dim nameLocation As PointF = textLocation
        Dim textSize As SizeF = New SizeF(maxLength, Font.Height + 2)
        Dim textBounds As New RectangleF(nameLocation, textSize)
        g.FillRectangle(Owner.BackColorBrush, textBounds)
        g.DrawString(DisplayName, Font, Brush, textBounds, Format)
        DisplayNameRegion.MakeEmpty()
        DisplayNameRegion.Union(textBounds)
    End Sub

    Protected Overrides Sub ScrollBarValueChanged()
        ' Owner.Manual is set by SourceToScrollbar while it assigns Value, so code-driven moves
        ' don't feed back into the mapping.
        If Owner.Manual Then
            Return
        End If
        ScrollbarToSource()
        Owner.Refresh()
    End Sub

    ''' <summary>
    ''' Returns the widest, in pixels, of Settings.MaximumNameLength, the label at sourceValue and
    ''' the label one step higher.
    ''' </summary>
    Private Overloads Function GetNameLength(ByVal sourceValue As Single, ByVal g As System.Drawing.Graphics) As Single
        Dim maxLength As Single = Settings.MaximumNameLength
        maxLength = Math.Max(g.MeasureString(GetValueName(sourceValue)(0), Font).Width, maxLength)
        Dim size As SizeF = g.MeasureString(GetValueName(sourceValue + SourceStepValue)(0), Font)
        maxLength = Math.Max(size.Width, maxLength)
        Return maxLength
    End Function

    Public Overrides Sub Scroll(ByVal key As System.Windows.Forms.Keys)
        If Not ScrollBar.Visible OrElse ScrollBar.Disposed Then
            Return
        End If
        ' With NumLock off, NumPad2 and NumPad8 act as Down and Up.
        If Not My.Computer.Keyboard.NumLock Then
            key = If(key = Keys.NumPad2, Keys.Down, key)
            key = If(key = Keys.NumPad8, Keys.Up, key)
        End If
        Select Case key
            Case Keys.Up
                ' Each press moves by GetScrollStepValue, clamped to Minimum. Down is clamped to
                ' Maximum - LargeChange + 1, the highest Value a WinForms scroll bar reaches
                ' through user interaction.
                ScrollBar.Value = Math.Max(ScrollBar.Minimum, ScrollBar.Value - GetScrollStepValue())
            Case Keys.Down
                ScrollBar.Value = Math.Min(ScrollBar.Maximum - ScrollBar.LargeChange + 1, ScrollBar.Value + GetScrollStepValue())
        End Select
    End Sub

    Public Overrides Function GetBaseValue() As Single
        ' Uses the source value at the bottom of the target area, the lowest visible value,
        ' together with the current step.
        Return GetBaseValue(MappingInfo.TargetToSource(Owner.TargetBounds.Bottom), SourceStepValue)
    End Function

    Public Overrides Function GetPointsNumber(ByVal value As Single) As Integer
        ' Whole steps between value and the source value at the top. Example: top 100, value 0,
        ' step 20 gives 5.
        Return CInt(Math.Truncate(Math.Abs(MappingInfo.TargetToSource(Owner.TargetBounds.Top) - value) / SourceStepValue))
    End Function

    Protected Overrides Function GetZoomLocation() As Single
        ' Zoom offset of the zoom rectangle's bottom from the target bottom, scaled by
        ' RatioToTarget and made positive.
        Return Math.Abs((Owner.TargetBounds.Bottom - Owner.ZoomRectangle.Bottom) * MappingInfo.RatioToTarget)
    End Function

    Protected Overrides Function GetZoomAddedLength() As Single
        Return Math.Abs((Owner.TargetBounds.Top - Owner.ZoomRectangle.Top) * MappingInfo.RatioToTarget)
    End Function

    Public Overrides Sub ScrollbarToSource()
        ' Ignored while the owner is updating, so the mapping keeps its value during batch
        ' changes.
        If Owner.Updating Then
            Return
        End If
        MappingInfo.SourceLocation = GetSourceValueFromScrollbarValue(ScrollBar.Value)
    End Sub

    Protected Overrides Sub SourceToScrollbar()
        If Not ScrollBar.Visible Then
            Return
        End If
        ' Manual brackets the assignment so that ScrollBarValueChanged returns early.
        Owner.Manual = True
        ScrollBar.Value = GetScrollbarValueFromSourceValue(MappingInfo.SourceLocation)
        Owner.Manual = False
    End Sub

    Friend Overrides Function GetTargetLength() As Single
        Return Owner.TargetBounds.Height
    End Function

    Protected Overrides Function GetScrollbarValueFromSourceValue(ByVal value As Single) As Single
        ' Inverted: Maximum minus the base result. GetSourceValueFromScrollbarValue inverts before
        ' calling the base, so a round trip matches. Example: Maximum 100, base 30 gives 70.
        Return ScrollBar.Maximum - MyBase.GetScrollbarValueFromSourceValue(value)
    End Function

    Protected Overrides Function GetSourceValueFromScrollbarValue(ByVal value As Single) As Single
        Return MyBase.GetSourceValueFromScrollbarValue(ScrollBar.Maximum - value)
    End Function

    Public Overrides Sub UpdateDisplayBounds()
        ' These sentinel values are left by ResetBounds when no series supplied a range, so there
        ' is nothing to fit.
        If Maximum = [Single].MinValue OrElse Minimum.Equals([Single].MaxValue) Then
            Return
        End If
        ' Adds 1.5% of SourceLength as padding when data leaves the range. Example: start 0,
        ' length 100, Minimum -10 gives length 111.5 and start -11.5.
        Dim delta As Single = CSng(SourceLength * 0.015)
        Dim zooming As Boolean = False
        If Minimum < SourceStartValue Then
            SourceLength = SourceLength + (SourceStartValue - Minimum + delta)
            SourceStartValue = Minimum - delta
            zooming = True
        End If
        If Maximum > (SourceStartValue + SourceLength) Then
            SourceLength = (Maximum - SourceStartValue) + delta
            zooming = True
        End If
        '-- Make sure that we have to update the range --
        zooming = zooming Or ValueRangeChanged
        If Not zooming Then
            '-- We should not update: 
            ' Range was not changed
            ' 1.2 factor is not reached
            If MappingInfo.SourceLength = SourceLength AndAlso Not ((Maximum - Minimum) * 1.2F + 0.1F < MappingInfo.SourceLength) Then
                Return
            End If
            If Not Owner.AutoRange Then
                Return
            End If
        End If
        If Owner.AutoRange OrElse ValueRangeChanged Then
            ValueRangeChanged = False
            ' Length is span*1.2+0.1 and the start sits about 0.05 plus 10% of the span below
            ' Minimum. Example: 0..100 gives length 120.1 and start -10.05, leaving equal margins.
            SourceLength = (CSng(Maximum) - Minimum) * 1.2F + 0.1F
            '-- update SourceStartValue --
            SourceStartValue = CSng(Minimum - 0.05000000074505806 - (Maximum - Minimum) * 0.20000004768371582 * 0.5)
            MappingInfo.SourceLength = SourceLength
            MappingInfo.SourceLocation = SourceStartValue
        End If
        ' Ends only an update this method began itself.
        Dim status As Boolean = Owner.Updating
        Owner.BeginUpdate()
        SetScrollbarVisibility(IsScrollbarVisible())
        If Not status Then
            Owner.EndUpdate()
        End If
    End Sub

    Public Sub SetScrollbarVisibility(ByVal value As Boolean)
        ' Visible is assigned only on change. Scrollbar info is refreshed whenever the scrollbar
        ' is shown.
        If Not value.Equals(ScrollBar.Visible) Then
            ScrollBar.Visible = value
        End If
        If value Then
            UpdateScrollbarInfo()
        End If
    End Sub

    Public Overrides Sub UpdateBounds(ByVal e As LogPoint)
        ' NaN fails both comparisons, so such points never change the bounds.
        If e.Y >= [Single].MinValue AndAlso e.Y <= [Single].MaxValue Then
            ' True after ResetBounds found nothing or the range collapsed. The range then becomes
            ' at least e.Y±1.5. Example: e.Y 10 gives 8.5..11.5.
            Dim equality As Boolean = (True = (Maximum <= Minimum))
            If equality Then
                Dim max As Single = CSng(e.Y + 1.5)
                Dim min As Single = CSng(e.Y - 1.5)
                Maximum = Math.Max(Maximum, max)
                Minimum = Math.Min(Minimum, min)
                '-- Update Group bounds --
                UpdateGroupBounds()
            ElseIf e.Y > Maximum Then
                ' Overshoot adds 10% of the current span. Example: range 0..100 and y 120 gives
                ' Maximum 130.
                Maximum = CSng(e.Y + ((Maximum - Minimum) * 0.1))
                UpdateGroupBounds()
            ElseIf e.Y < Minimum Then
                Minimum = CSng(e.Y - ((Maximum - Minimum) * 0.1))
                UpdateGroupBounds()
            End If
        End If
    End Sub

    Public Sub ResetBounds()
        Maximum = [Single].MinValue
        Minimum = [Single].MaxValue
        ' Step-style series contribute StepMaximum/StepMinimum; the others contribute
        ' Maximum/Minimum.
        For Each s As Series In Series
            If s.LineStyle = SeriesLineStyle.Step Then
                Maximum = Math.Max(Maximum, s.StepMaximum)
                Minimum = Math.Min(Minimum, s.StepMinimum)
            Else
                Maximum = Math.Max(Maximum, s.Maximum)
                Minimum = Math.Min(Minimum, s.Minimum)
            End If
        Next
    End Sub

    Public Sub UpdateGroupBounds()
        ' Each axis in the group grows to include this range and is never narrowed. Without a
        ' group, nothing happens.
        If Not Owner.AxisGroups.ContainsKey(GroupName) Then
            Return
        End If
        For Each a As AxisInfo In Owner.AxisGroups(GroupName)
            a.Maximum = Math.Max(a.Maximum, Maximum)
            a.Minimum = Math.Min(a.Minimum, Minimum)
        Next
    End Sub

    Protected Overrides Function AdjustSourceLocationOffline() As Boolean
        ' Offline, the mapping snaps back to SourceStartValue.
        MappingInfo.SourceLocation = SourceStartValue
        Return True
    End Function

    Protected Overrides Sub SeriesPropertyChanged(ByVal sender As Object, ByVal e As Events.PropertyChangedArgs)
        Select Case e.PropertyName
            Case "LinePen"
                ' Releases the pen derived from the old LinePen and clears it, so the next MarkPen
                ' read clones the new LinePen.
                Manager.Dispose(MarkPen)
                MarkPen = Nothing
            Case Else
                MyBase.SeriesPropertyChanged(sender, e)
        End Select
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        ' Uses the field rather than the property, so no pen is created just to be disposed.
        Manager.Dispose(m_MarkPen)
    End Sub

    Public Overrides Sub AdjustDisplayLocation()
        MappingInfo.AdjustDisplayLocation()
    End Sub

    Protected Overrides Function GetScrollStepValue() As Single
        ' One keyboard scroll step is a tenth of the plotting area's height.
        Return Owner.TargetBounds.Height / 10
    End Function

End Class
End Namespace
