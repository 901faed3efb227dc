' User control for one LCD text line row. It shows a hand cursor while the pointer is over its
' delete picture and restores the default cursor when the pointer leaves.
Namespace UIPlatforms.Common
    Public Class LcdScreenTextLine

        Private Sub LcdScreenTextLine_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        End Sub

        Private Sub pbDelete_MouseEnter(sender As Object, e As EventArgs) Handles pbDelete.MouseEnter
            Me.Cursor = Cursors.Hand
        End Sub

        Private Sub pbDelete_MouseLeave(sender As Object, e As EventArgs) Handles pbDelete.MouseLeave
            Me.Cursor = Cursors.Default
        End Sub
    End Class
End Namespace
