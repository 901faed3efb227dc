' Shows each installed font family as an owner-drawn list row: a bordered swatch with "Abc" drawn
' in that family, then the family name in the list's own font. LoadFonts fills the items, and
' OnDrawItem casts every item to FontFamily, so only FontFamily objects should be added.
Imports System.ComponentModel

Namespace PropertyGrid
Public Class BraretixFontList
  Inherits ListBox

  Const FixedItemHeight As Integer = 20
  Const SwatchWidth As Integer = 30

  Public Sub New()
    ' In the designer the list keeps normal drawing, so OnDrawItem runs only at runtime.
    If LicenseManager.UsageMode = LicenseUsageMode.Runtime Then
      Me.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
    Else
      Me.DrawMode = Windows.Forms.DrawMode.Normal
    End If
    Me.ItemHeight = FixedItemHeight
  End Sub

  Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
    e.DrawBackground()
    Dim facename As String, rect As Rectangle, item As FontFamily, font As Font
    item = Me.Items(e.Index)
    facename = item.Name

    ' The swatch is inset 2 px and is 30 px wide; with the fixed 20 px row height it is 16 px
    ' tall.
    rect = New Rectangle(e.Bounds.Left + 2, e.Bounds.Y + 2, SwatchWidth, e.Bounds.Height - 4)
    Using swatchBrush As New SolidBrush(SystemColors.Control), borderPen As New Pen(Me.ForeColor, 1.5F)
      e.Graphics.FillRectangle(swatchBrush, rect)
      e.Graphics.DrawRectangle(borderPen, rect)
    End Using

    ' The sample font uses the list's own point size, so every family is shown at the same size.
    font = New Font(item, Me.Font.Size)
    TextRenderer.DrawText(e.Graphics, "Abc", font, rect, Me.ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
    ' The name area begins 2 px right of the swatch and takes the rest of the row width.
    TextRenderer.DrawText(e.Graphics, font.Name, Me.Font, _
                          New Rectangle(rect.Right + 2, e.Bounds.Top, e.Bounds.Width - rect.Right - 2, e.Bounds.Height), _
                          Me.ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
  End Sub

  Public Sub LoadFonts()
    ' Clearing first means repeated calls replace the list rather than appending duplicates.
    Me.Items.Clear()
    Dim ifc As New Drawing.Text.InstalledFontCollection
    For Each f As FontFamily In ifc.Families
      Me.Items.Add(f)
    Next
  End Sub


End Class
End Namespace
