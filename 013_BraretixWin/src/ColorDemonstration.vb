''' <summary>
''' Draws a swatch for each KnownColor value on a black form: an outline in that color with its name
''' inside and its R, G, B values below. The paint handler walks the enum in order, one 90-pixel
''' cell per color, filling columns top to bottom.
''' </summary>
Public Class ColorDemonstration
    Private Sub ColorDemonstration_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

    End Sub

    Private Sub ColorDemonstration_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim posLeft As Integer = 0
        Dim posTop As Integer = 0
        Using g As System.Drawing.Graphics = Me.CreateGraphics()
            Me.BackColor = Color.Black
            For Each item As KnownColor In [Enum].GetValues(GetType(KnownColor))
                ' System colors resolve to the current theme's values, so the printed numbers can
                ' differ between machines.
                Dim itemColor As Color = Color.FromKnownColor(item)
                ' Draw color.
                Dim rect As New Rectangle(posLeft + 10, posTop + 10, 60, 30)
                Using itemPen As New Pen(itemColor, 4)
                    g.DrawRectangle(itemPen, rect)
                    g.DrawString(item.ToString(), Me.Font, Brushes.White, posLeft + 20, posTop + 20)
                    g.DrawString(String.Format("{0}, {1}, {2}", itemColor.R, itemColor.G, itemColor.B), Me.Font, Brushes.White, posLeft, posTop + 50)
                End Using

                ' Each cell is 90 pixels tall, so 900 holds 10 rows. When posTop wraps to 0 the
                ' column moves right; after 18 columns (1620) drawing restarts over the first
                ' column.
                posTop = ((posTop + 90) Mod 900)
                ' posTop only takes multiples of 90, so below 90 means exactly 0.
                If posTop < 90 Then posLeft = ((posLeft + 90) Mod 1620)
            Next

        End Using
    End Sub
End Class
