' Vertical scroll bar drawn along a vertical axis. Paint places an 8-pixel-wide thumb centered on
' the axis X, offset down by Value times Ratio. It rebuilds a slightly wider hit Region and stores
' the thumb in Bounds. Click pages by LargeChange when the point lies above or below those Bounds.
' Move converts the vertical drag distance since StartScrollPoint into value units by dividing by
' Ratio, adding the result to BackupValue.
Namespace Graphics.TrendLog
	Public Class VerticalScrollBar
		Inherits ScrollBar

#Region " Constructor"
		Public Sub New(owner As TrendLogManager, axis As VerticalAxisInfo)
			MyBase.New(owner, axis)

		End Sub
#End Region

#Region " Public Overriden Method(s)"
		Public Overrides Sub Paint(g As System.Drawing.Graphics)

			If Not Me.IsDrawing() Then Exit Sub

			' Cleared each paint so a thumb position from an earlier paint no longer counts as a
			' hit.
			Me.Region.MakeEmpty()

			' The bar sits below the top of the axis by Value * Ratio pixels, since values grow
			' downward. Example: Value 100 and Ratio 0.444 put it about 44 pixels down.
			Dim ptBounds As PointF = Me.Axis.Location + New SizeF(0, Me.Value * Me.Ratio)
			' The thumb grows by 2 pixels while pressed.
			Dim barLength As Single = Me.Length + IIf(Me.SelectedOnMouseDown, 2, 0)
			Dim barBounds = New Rectangle(ptBounds.X - 4, ptBounds.Y, 8, barLength)

			' The hit area is 12 pixels wide, extending 2 pixels past each side of the 8-pixel
			' thumb.
			Me.Region.Union(New Rectangle(ptBounds.X - 4 - 2, ptBounds.Y, 12, barLength))
			Me.Bounds = barBounds

			' Holds the start X, end X and middle Y of the three grip lines, drawn at the middle
			' and 2 pixels above and below it.
			Dim ptControls() As Single = _
					{barBounds.Left + 2, _
					 barBounds.Left + 4 + 2, _
					 barBounds.Top + (barLength / 2)}

			Using br = New Drawing2D.LinearGradientBrush(barBounds, Me.GetGradientColor(), Me.Axis.Color, Drawing2D.LinearGradientMode.Horizontal)
				g.FillRectangle(br, barBounds)

				g.DrawLine(Pens.Gray, New Point(barBounds.Left + 1, barBounds.Top), New Point(barBounds.Right - 1, barBounds.Top))
				g.DrawLine(Pens.Gray, New Point(barBounds.Left + 1, barBounds.Bottom), New Point(barBounds.Right - 1, barBounds.Bottom))
				g.DrawLine(Pens.Gray, New Point(barBounds.Left, barBounds.Top + 1), New Point(barBounds.Left, barBounds.Bottom - 1))
				g.DrawLine(Pens.Gray, New Point(barBounds.Right, barBounds.Top + 1), New Point(barBounds.Right, barBounds.Bottom - 1))

				'-- draw indicators lines
				Using p As New Pen(Me.Owner.BackColor)
					g.DrawLine(p, New Point(CInt(ptControls(0)), CInt(ptControls(2) - 2)), New Point(CInt(ptControls(1)), CInt(ptControls(2) - 2)))
					g.DrawLine(p, New Point(CInt(ptControls(0)), CInt(ptControls(2))), New Point(CInt(ptControls(1)), CInt(ptControls(2))))
					g.DrawLine(p, New Point(CInt(ptControls(0)), CInt(ptControls(2) + 2)), New Point(CInt(ptControls(1)), CInt(ptControls(2) + 2)))
				End Using
			End Using
		End Sub

		Public Overrides Sub Click(e As PointF)
			If Not Me.Visible Then Exit Sub

			' Compares against Bounds from the last Paint. A click inside the thumb changes
			' nothing.
			If (e.Y < Me.Bounds.Top) Then
				Me.Value -= Me.LargeChange
			ElseIf (e.Y > Me.Bounds.Bottom) Then
				Me.Value += Me.LargeChange
			End If
		End Sub

		Public Overrides Sub Move(e As PointF)
			' With BackupValue 100, a drag of 20 pixels down and Ratio 0.25, the result is 100 +
			' 80 = 180, then clamped to the range.
			Me.Value = Math.Min(Me.Maximum,
													Math.Max(Me.Minimum,
																	 Me.BackupValue + (((e.Y) - Me.StartScrollPoint.Y) / Me.Ratio)))
		End Sub

#End Region

	End Class

End Namespace
