Imports System.Drawing.Drawing2D

Namespace Graphics.TrendLog
    ''' <summary>
    ''' Defines an information function that gives access to the source value based on the actual
    ''' serie configuration.  
    ''' </summary>
    ''' <remarks>In theory, useful to automaticaly order series values.
    ''' May be remove in future version of this component</remarks>
    Public Class PlanMapInfo

        ''' <summary>
        ''' The owner
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Owner As TrendLogManager

        ''' <summary>
        ''' Horizontal Mapping info
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property HorizontalMapInfo() As LineMapInfo

        ''' <summary>
        ''' Gets or sets the mapping information of the vertical axis.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property VerticalMapInfo() As LineMapInfo

        ''' <summary>
        ''' The owner-less constructor leaves this as Nothing.
        ''' </summary>
        Public Property Owner() As TrendLogManager
            Get
                Return m_Owner
            End Get
            Protected Set(ByVal value As TrendLogManager)
                m_Owner = value
            End Set
        End Property

#Region "Constructor"

        ''' <summary>
        ''' Creates a new instance
        ''' </summary>
        ''' <param name="owner"></param>
        ''' <param name="horizontal"></param>
        ''' <param name="vertical"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal owner As TrendLogManager, ByVal horizontal As LineMapInfo, ByVal vertical As LineMapInfo)
            ' Both maps are stored by reference, so later changes to them show in every conversion
            ' here.
            Me.Owner = owner
            Me.HorizontalMapInfo = horizontal
            Me.VerticalMapInfo = vertical
        End Sub

        ''' <summary>
        ''' Creates a new instance without owner
        ''' </summary>
        ''' <param name="target"></param>
        ''' <param name="source"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal target As RectangleF, ByVal source As RectangleF)
            ' Neither map has an owner, so neither subscribes to manager events or can run
            ' AdjustDisplayLocation. A target width or height of zero or less leaves that axis on
            ' its defaults.
            HorizontalMapInfo = New LineMapInfo(Nothing, source.Location.X, source.Size.Width, target.Location.X, target.Size.Width, False, "H")
            VerticalMapInfo = New LineMapInfo(Nothing, source.Location.Y, source.Size.Height, target.Location.Y, target.Size.Height, True, "V")
            ' The LineMapInfo constructor reverses vertical maps; this standalone plan maps Y in
            ' the same direction on both sides.
            VerticalMapInfo.Reversed = False
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Returns the target value related to the source value.  Can be used if
        ''' a Target function is not needed.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The convertion of the source vector in the target.  Used with reverse and the special properties.</returns>
        ''' <remarks></remarks>
        Public Overridable Function SourceToTarget(ByVal value As PointF) As PointF
            ' Each axis is converted on its own; X and Y never mix.
            Dim converted = New PointF(HorizontalMapInfo.SourceToTarget(value.X),
                                       VerticalMapInfo.SourceToTarget(value.Y))

            Return converted
        End Function

        ''' <summary>
        ''' Returns the source value related to the target value.  Can be used if
        ''' a Target function is not needed.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The convertion of the target vector in the source.  Used with reverse and the special properties.</returns>
        ''' <remarks></remarks>
        Public Overridable Function TargetToSource(ByVal value As PointF) As PointF
            Dim converted = New PointF(HorizontalMapInfo.TargetToSource(value.X),
                                       VerticalMapInfo.TargetToSource(value.Y))

            Return converted
        End Function


        ''' <summary>
        ''' Returns the target value related to the source value.  Can be used if
        ''' a Target function is not needed.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The convertion of the source vector in the target.  Used with reverse and the special properties.</returns>
        ''' <remarks></remarks>
        Public Overridable Function HorizontalSourceToTarget(ByVal value As Single) As Single
            Return HorizontalMapInfo.SourceToTarget(value)
        End Function

        ''' <summary>
        ''' Returns the target value related to the source value.  Can be used if
        ''' a Target function is not needed.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The convertion of the source vector in the target.  Used with reverse and the special properties.</returns>
        ''' <remarks></remarks>
        Public Overridable Function VerticalSourceToTarget(ByVal value As Single) As Single
            Return VerticalMapInfo.SourceToTarget(value)
        End Function


        ''' <summary>
        ''' Returns the source value related to the target value.  Can be used if
        ''' a Target function is not needed.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The convertion of the target vector in the source.  Used with reverse and the special properties.</returns>
        ''' <remarks></remarks>
        Public Overridable Function VerticalTargetToSource(ByVal value As Single) As Single
            Return VerticalMapInfo.TargetToSource(value)
        End Function

        ''' <summary>
        ''' Returns the source value related to the target value.  Can be used if
        ''' a Target function is not needed.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The convertion of the target vector in the source.  Used with reverse and the special properties.</returns>
        ''' <remarks></remarks>
        Public Overridable Function HorizontalTargetToSource(ByVal value As Single) As Single
            Return HorizontalMapInfo.TargetToSource(value)
        End Function


        ''' <summary>
        ''' e1 is the anchor point and e the current point, and the signed size is then normalized.
        ''' Example: anchor (50, 40) and current (20, 10) give (20, 10, 30, 30).
        ''' </summary>
        Public Shared Function GetMouseRectangle(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal e1 As System.Windows.Forms.MouseEventArgs) As RectangleF
            Dim newFirstLocation = New Point(e1.X, e1.Y)
            Dim newDelta = New Size(e.X - e1.X, e.Y - e1.Y)
            Return PlanMapInfo.ConvertRectangle(New Rectangle(newFirstLocation, newDelta))
        End Function

        ''' <summary>
        ''' Shifts the origin by any negative width or height and keeps the absolute size, so
        ''' dragging in any direction yields the same rectangle.
        ''' </summary>
        Public Shared Function ConvertRectangle(ByVal rect As RectangleF) As RectangleF
            'rect.Width can't be <0 since + Math.min(rect.Width,0)
            Dim rect2 = New RectangleF(rect.X + Math.Min(rect.Width, 0), _
                                       rect.Y + Math.Min(rect.Height, 0), _
                                       Math.Abs(rect.Width), Math.Abs(rect.Height))

            Return rect2
        End Function

        ''' <summary>
        ''' Returns the destination position in the source (Surface.Rectangle.Size) coordinate.  
        ''' A bit slow, because of the convertion
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The convertion of the target vector in the source.  Used with reverse and the special properties.</returns>
        ''' <remarks></remarks>
        Public Overridable Function TargetToSource(ByVal value As RectangleF) As RectangleF
            'Mapping zoomRectangle to be compatible to the surface
            Dim firstLocation = TargetToSource(value.Location)
            ' The far corner is converted separately because a reversed vertical map swaps top and
            ' bottom.
            Dim secondLocation = TargetToSource(New PointF(value.Right, value.Bottom))
            ' Only Y is reordered. Width is second X minus first X, which is positive only while
            ' the horizontal map keeps left-to-right order.
            If firstLocation.Y < secondLocation.Y Then
                'Rectangle bounds in the Source coordinate
                Return New RectangleF(firstLocation.X, firstLocation.Y, secondLocation.X - firstLocation.X, secondLocation.Y - firstLocation.Y)
            Else
                Return New RectangleF(firstLocation.X, secondLocation.Y, secondLocation.X - firstLocation.X, firstLocation.Y - secondLocation.Y)
            End If
        End Function

        ''' <summary>
        ''' Returns the destination position in the source (Surface.Rectangle.Size) coordinate.  
        ''' A bit slow, because of the convertion
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The convertion of the target vector in the source.  Used with reverse and the special properties.</returns>
        ''' <remarks></remarks>
        Public Overridable Function SourceToTarget(ByVal value As RectangleF) As RectangleF
            'Mapping zoomRectangle to be compatible to the surface
            Dim firstLocation = SourceToTarget(value.Location)
            Dim secondLocation = SourceToTarget(New PointF(value.Right, value.Bottom))
            If firstLocation.Y < secondLocation.Y Then
                'Rectangle bounds in the Source coordinate
                Return New RectangleF(firstLocation.X, firstLocation.Y, secondLocation.X - firstLocation.X, secondLocation.Y - firstLocation.Y)
            Else
                Return New RectangleF(firstLocation.X, secondLocation.Y, secondLocation.X - firstLocation.X, firstLocation.Y - secondLocation.Y)
            End If
        End Function

        ''' <summary>
        ''' Gets the target to source transformational matrix.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetTargetToSourceTransformMatrix() As Matrix
            ' The matrix is built from location and ratio only, so it matches TargetToSource only
            ' for axes that are neither Reversed nor overridden. A Matrix holds a GDI+ object, so
            ' the caller owns it and must dispose it.
            Return New Matrix(CSng(HorizontalMapInfo.RatioToTarget), 0.0F, 0.0F, CSng(VerticalMapInfo.RatioToTarget), HorizontalMapInfo.SourceLocation - (HorizontalMapInfo.TargetLocation * HorizontalMapInfo.RatioToTarget), _
                              VerticalMapInfo.SourceLocation - (VerticalMapInfo.TargetLocation * VerticalMapInfo.RatioToTarget))
        End Function

        ''' <summary>
        ''' Gets the source to target transformational matrix.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetSourceToTargetTransformMatrix() As Matrix
            ' This is the inverse of the matrix above: scale 1 / RatioToTarget and offset
            ' TargetLocation - SourceLocation / RatioToTarget, with the same limits on reversal.
            Return New Matrix(CSng(1.0 / HorizontalMapInfo.RatioToTarget), 0.0F, 0.0F, CSng(1.0 / VerticalMapInfo.RatioToTarget), HorizontalMapInfo.TargetLocation - (HorizontalMapInfo.SourceLocation / HorizontalMapInfo.RatioToTarget), _
                              VerticalMapInfo.TargetLocation - (VerticalMapInfo.SourceLocation / VerticalMapInfo.RatioToTarget))
        End Function

#End Region

    End Class
End Namespace
