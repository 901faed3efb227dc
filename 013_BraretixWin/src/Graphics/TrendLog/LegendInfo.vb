' Paints a legend at the top right of the owner's control, one row per series in ascending ID
' order. Each row has a background fill, an optional point marker, a short line sample and the
' label "name (axis name)". Each Paint rebuilds Region and every series' legend region from the
' rows it draws, so hit testing follows the most recent paint. Dispose releases Region.
Imports Braretix.Win.Tools
Namespace Graphics.TrendLog
Public Class LegendInfo
    Implements IDisposable
    Private m_Disposed As Boolean = False
    Private m_Owner As TrendLogManager

    Public Property Owner As TrendLogManager
        Get
            Return m_Owner
        End Get
        Set(value As TrendLogManager)
            m_Owner = value
        End Set
    End Property

    Public Property Disposed As Boolean
        Get
            Return m_Disposed
        End Get
        Protected Set(value As Boolean)
            m_Disposed = value
        End Set
    End Property

    ''' <summary>
    ''' Union of all rows and invalid markers from the last Paint; it is emptied at the start of
    ''' each Paint.
    ''' </summary>
    Public Property Region As Region = New Region

    Public Sub New(ByVal owner As TrendLogManager)
        Me.Owner = owner
    End Sub

    Public Sub Paint(ByVal g As System.Drawing.Graphics)
        Dim lineWidth As Single
        Dim leftPadding As Single
        Dim linePadding As Single
        Dim drawACopy As Single = 0
        ' Keyed by series ID so that rows come out in ascending ID order. Two series with the same
        ' ID make Add throw.
        Dim seriesSortByID As New SortedDictionary(Of Integer, Series)
        For Each m_Series As Series In Owner.Series
            ' Ends as the widest label width, which sets the left edge of the text column for
            ' every row.
            drawACopy = Math.Max(drawACopy, g.MeasureString(String.Format("{0} ({1})", m_Series.DisplayName, m_Series.VerticalAxis.DisplayName), Owner.Font).Width)
            seriesSortByID.Add(m_Series.ID, m_Series)
        Next

        lineWidth = 16.0!
        leftPadding = IIf(Owner.DrawSeriesPoint = True, 5, 0)
        linePadding = IIf(Owner.DrawSeriesPoint = True, 6, 4)
        ' The text column sits 4 px in from the control's right edge. The row box starts
        ' smallWidth further left to leave room for the line and the marker. For example,
        ' smallWidth is 16+5+6=27 with point markers and 16+0+4=20 without them.
        Dim marginX As Single = Owner.Control.Width - drawACopy - 4, marginY As Single = 6
        Dim rectShape As RectangleF = New RectangleF(marginX, marginY, drawACopy + 4, Owner.Font.Height + 6)
        Dim smallWidth = lineWidth + leftPadding + linePadding
        Dim legendRectangle As New RectangleF(rectShape.X - smallWidth, rectShape.Y, rectShape.Width, rectShape.Height)

        Dim drawOffsetX As Single = 0
        Region.MakeEmpty()
        Using stringFormat As New StringFormat With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center}
            For Each m_Series As Series In seriesSortByID.Values
                Dim name As String = String.Format("{0} ({1})", m_Series.DisplayName, m_Series.VerticalAxis.DisplayName)
                Dim stringWidth As SizeF = g.MeasureString(name, Owner.Font)
                legendRectangle.Width = stringWidth.Width + smallWidth
                g.FillRectangle(Owner.BackColorBrush, legendRectangle)
                If Owner.DrawSeriesPoint Then
                    ' The pens are the series' own, so their width is set to 1 only for the legend
                    ' and the stored width is put back afterwards.
                    Dim cachePointPatternWidth As Single = m_Series.PointPen.Width
                    m_Series.PointPen.Width = 1
                    Manager.DrawPointPattern(g, New PointF(legendRectangle.Location.X + 2, legendRectangle.Location.Y + legendRectangle.Height / 2), 1, m_Series.PointPattern, m_Series.PointPen, Owner.BackColorBrush)
                    m_Series.PointPen.Width = cachePointPatternWidth
                End If

                Dim cacheLineWidth As Single = m_Series.Pen.Width
                m_Series.Pen.Width = 1
                ' The line sample is 16 px long and ends 4 px left of the label, vertically
                ' centred in the row.
                g.DrawLine(m_Series.Pen, New PointF(rectShape.X - lineWidth - 4, rectShape.Y + rectShape.Height / 2), New PointF(rectShape.X - 4, rectShape.Y + rectShape.Height / 2))
                m_Series.Pen.Width = cacheLineWidth
                g.DrawString(name, m_Series.VerticalAxis.Font, m_Series.Brush, rectShape, stringFormat)
                m_Series.SetLegendRegion(legendRectangle)
                Region.Union(legendRectangle)

                If m_Series.InvalidItems.Count > 0 Then
                    ' A series that has invalid points gets a red X marker 8 px left of its row.
                    ' The marker is added to both the series' NameRegion and Region, so it can be
                    ' hit-tested too.
                    Dim invalidLegendRectangle = Manager.DrawInvalidPoint(g, New PointF(legendRectangle.X - 8, legendRectangle.Y + 10), Owner.BackColorBrush, Owner.BackColorBrush, Pens.Red, 0, InvalidPointMode.X)
                    m_Series.NameRegion.Union(invalidLegendRectangle)
                    Region.Union(invalidLegendRectangle)
                End If
                ' Each row sits one Font.Height + 6 below the previous one.
                rectShape.Y += rectShape.Height
                legendRectangle.Y = rectShape.Y
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The Disposed flag turns repeated calls into no-ops. Region is released only on the disposing
    ''' path.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Disposed = True Then Return
        If disposing Then
            Manager.Dispose(Region)
        End If
        Disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

End Class
End Namespace
