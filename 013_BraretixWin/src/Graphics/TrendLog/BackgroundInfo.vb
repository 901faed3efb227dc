' Draws the chart background of a trend log owned by a TrendLogManager, and reports whether a
' point falls on the legend or an axis. Painting runs in two passes around the series. Paint
' clears to the owner's back color and draws both axes with the flag True. PaintAfterSeries draws
' the axes again with False, then puts the legend on top when the owner's LegendOn is set. Every
' drawing setting is read from the owner at call time, and the only object kept here is the
' legend, which is disposed with this instance.
Namespace Graphics.TrendLog
    Public Class BackgroundInfo
        Implements IDisposable

        Private m_BackColor As Color
        Private m_Disposed As Boolean = False

        Private m_Owner As TrendLogManager

        Private m_Legend As LegendInfo
        Public Property Legend As LegendInfo
            Get
                Return m_Legend
            End Get
            Set(ByVal value As LegendInfo)
                m_Legend = value
            End Set
        End Property

        Public Property Owner As TrendLogManager
            Get
                Return m_Owner
            End Get
            Set(ByVal value As TrendLogManager)
                m_Owner = value
            End Set
        End Property

        Public Property Disposed() As Boolean
            Get
                Return m_Disposed
            End Get
            Protected Set(ByVal value As Boolean)
                m_Disposed = value
            End Set
        End Property

        ''' <summary>
        ''' The owner is assigned before the legend is built because the legend is constructed from
        ''' Me.Owner.
        ''' </summary>
        Public Sub New(ByVal owner As TrendLogManager)
            Me.Owner = owner
            m_Legend = New LegendInfo(Me.Owner)
        End Sub
        Public Sub Paint(ByVal g As System.Drawing.Graphics)

            g.Clear(Owner.BackColor)

            Owner.HorizontalAxis.Paint(g, Owner.MultipleHorizontalAxisPaint, True)
            ' The clip band spans the control's full width but only the target bounds' height,
            ' which limits the vertical axis drawing to that band. The clip is not reset
            ' afterwards, so anything the caller draws next on g stays inside the same rectangle.
            Dim axisbounds As New RectangleF(0, 0, Owner.Control.Width, Owner.TargetBounds.Height)
            g.SetClip(axisbounds)
            Owner.VerticalAxis.Paint(g, Owner.MultipleVerticalAxisPaint, True)

        End Sub
        Public Sub PaintAfterSeries(ByVal g As System.Drawing.Graphics)
            Owner.HorizontalAxis.Paint(g, Owner.MultipleHorizontalAxisPaint, False)
            Owner.VerticalAxis.Paint(g, Owner.MultipleVerticalAxisPaint, False)

            If Owner.LegendOn = True Then
                Legend.Paint(g)
            End If
        End Sub
        Private Function IsVisible(ByVal item As AxisInfo) As Boolean
            If item.Selected = False Then
                If Owner.MultipleVerticalAxisPaint AndAlso TypeOf item Is VerticalAxisInfo Then
                    'do nothing
                ElseIf Owner.MultipleHorizontalAxisPaint AndAlso TypeOf item Is HorizontalAxisInfo Then
                    'do nothing
                Else
                    Return False
                End If
            End If

            Return True
        End Function
        ''' <summary>
        ''' The legend region is tested first, then the horizontal axis, then the vertical axis,
        ''' each axis receiving the owner's matching multiple-axis flag. The first hit returns True.
        ''' </summary>
        Public Function IsReservedRegion(ByVal e As PointF) As Boolean

            If Legend.Region.IsVisible(e) Then
                Return True
            End If

            If Owner.HorizontalAxis.IsReservedRegion(e, Owner.MultipleHorizontalAxisPaint) Then
                Return True
            End If

            If Owner.VerticalAxis.IsReservedRegion(e, Owner.MultipleVerticalAxisPaint) Then
                Return True
            End If
            Return False
        End Function
        'standard IDisposable pattern
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The legend is released only on the first call made with disposing True. Disposed
            ' becomes True even after a False call, so a later Dispose() will not release the
            ' legend.
            If Not Disposed Then
                If disposing Then
                    'dispose managed state (managed objects).
                    Tools.Manager.Dispose(Me.Legend)
                End If
            End If
            Disposed = True
        End Sub
        'standard IDisposable pattern
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            'suppress calling the finalizer since we've already dealt with the resources
            GC.SuppressFinalize(Me)
        End Sub

    End Class
End Namespace
