Namespace Graphics.TrendLog

    Partial Public MustInherit Class Series

        ''' <summary>
        ''' Frees the pens, brushes, regions and mapping the series paints with, once.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Me.Disposed Then Return
            If disposing Then
                Tools.Manager.Dispose(Me.Pen)
                Tools.Manager.Dispose(Me.Brush)
                Tools.Manager.Dispose(Me.PointPen)
                Tools.Manager.Dispose(Me.PointBrush)
                Tools.Manager.Dispose(Me.Region)
                Tools.Manager.Dispose(Me.NameRegion)
                Tools.Manager.Dispose(Me.MappingInfo)
            End If
            Me.Disposed = True
        End Sub

    End Class

End Namespace
