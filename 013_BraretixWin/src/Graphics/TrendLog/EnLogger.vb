#Region "NameSpace"
Imports System.Drawing.Drawing2D
#End Region

''' <summary>
''' Contains the specific classes to manage TrendLog components
''' </summary>
Namespace Graphics.TrendLog

#Region "HorizontalScrollBar"
    ''' <summary>
    ''' Represents the horizontal scroll bar used to change the visible scope of values.
    ''' </summary>
    Public Class HorizontalScrollBar
        Inherits ScrollBar
#Region "Constructors"
        ''' <summary>
        ''' Base constructor.
        ''' </summary>
        ''' <param name="owner">Current corresponding a TrendLogManager object.</param>
        ''' <param name="axis">Current corresponding a HorizontalAxisInfo object.</param>
        Public Sub New(owner As TrendLogManager, axis As HorizontalAxisInfo)
            MyBase.New(owner, axis)
        End Sub
#End Region
#Region "Functions"
        ''' <summary>
        ''' Draws the horizontal scroll bar using the specified graphics.
        ''' </summary>
        ''' <param name="g">Current graphics.</param>
        Public Overrides Sub Paint(g As System.Drawing.Graphics)
            ' Nothing is drawn and Bounds and Region keep their previous values while the bar is
            ' not being drawn.
            If Not IsDrawing() Then
                Return
            End If

            ' Region is rebuilt on every paint, so it is emptied first to drop the hit area left
            ' at the thumb's previous position.
            Region.MakeEmpty()
            ' Value times Ratio gives the thumb's pixel offset from the left edge of TargetBounds.
            Dim start = Value * Ratio
            Dim position As New PointF(start + Owner.TargetBounds.X, Axis.Location.Y)
            ' While the thumb is held down it is drawn 2 pixels wider. The grip lines below move 1
            ' pixel to stay centred.
            Dim length = CSng(Me.Length + IIf(SelectedOnMouseDown, 2, 0))
            ' The drawn thumb is 8 pixels tall and centred on the axis line.
            Bounds = New Rectangle(CInt(position.X), CInt(position.Y - 4), CInt(length), 8)
            ' The hit region is 12 pixels tall, 2 pixels taller than the drawn thumb above and
            ' below, so presses just off the thumb still hit it.
            Region.Union(New Rectangle(CInt(position.X), CInt(position.Y - 4 - 2), CInt(length), 12))
            ' These are the top and bottom of the grip lines (Top+2 to Top+6) and the thumb's
            ' centre x.
            Dim values() As Single = {Bounds.Top + 2, Bounds.Top + 4 + 2, Bounds.Left + (length / 2)}

            Using brush As New LinearGradientBrush(Bounds, GetGradientColor(), Axis.Color, LinearGradientMode.Vertical)
                g.FillRectangle(brush, Bounds)

                g.DrawLine(Pens.Gray, New Point(Bounds.Left + 1, Bounds.Top), New Point(Bounds.Right - 1, Bounds.Top))
                g.DrawLine(Pens.Gray, New Point(Bounds.Left + 1, Bounds.Bottom), New Point(Bounds.Right - 1, Bounds.Bottom))

                g.DrawLine(Pens.Gray, New Point(Bounds.Left, Bounds.Top + 1), New Point(Bounds.Left, Bounds.Bottom - 1))
                g.DrawLine(Pens.Gray, New Point(Bounds.Right, Bounds.Top + 1), New Point(Bounds.Right, Bounds.Bottom - 1))

                Using pen As New Pen(Owner.BackColor)
                    g.DrawLine(pen, New Point(CInt(values(2) - 2), CInt(values(0))), New Point(CInt(values(2) - 2), CInt(values(1))))
                    g.DrawLine(pen, New Point(CInt(values(2)), CInt(values(0))), New Point(CInt(values(2)), CInt(values(1))))
                    g.DrawLine(pen, New Point(CInt(values(2) + 2), CInt(values(0))), New Point(CInt(values(2) + 2), CInt(values(1))))
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Change instantly the scroll bar value by pressing one time with left mouse button on a position in the scroll bar.
        ''' </summary>
        ''' <param name="e">Current Point.</param>
        Public Overrides Sub Click(e As PointF)
            If Not Visible Then
                Return
            End If

            Dim x = e.X

            ' A click left or right of the thumb pages by LargeChange, clamped to Minimum and
            ' Maximum. A click on the thumb changes nothing.
            If x < Bounds.Left Then
                Value = Math.Max(Minimum, Value - LargeChange)
            ElseIf x > Bounds.Right Then
                Value = Math.Min(Maximum, Value + LargeChange)
            End If
        End Sub

        ''' <summary>
        ''' Moves the horizontal scroll bar by moving the mouse on the scroll bar.
        ''' </summary>
        ''' <param name="e">Current Point.</param>
        Public Overrides Sub Move(e As PointF)
            ' Pixels dragged since StartScrollPoint are divided by Ratio to give value units, then
            ' added to the value at drag start and clamped. For example, Ratio 2 and a 30 pixel
            ' drag add 15.
            Value = Math.Min(Maximum, Math.Max(Minimum, BackupValue + (e.X - StartScrollPoint.X) / Ratio))
        End Sub
#End Region
    End Class
#End Region

#Region "Types Handling"
#Region "HorizontalAxisCollection"
    ''' <summary>
    ''' Represents a collection of HorizontalAxisInfo objects.
    ''' </summary>
    Public Class HorizontalAxisCollection
        Inherits AxisCollection(Of HorizontalAxisInfo)
    End Class
#End Region
#End Region

End Namespace
