' Runs OctreeQuantizer on small generated bitmaps: a two-colour image must come back 8-bit indexed
' with exactly its own colours, and a 256-colour gradient must be merged down to fewer colours.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Braretix.Shared.Tools

''' <summary>The colour reduction the LCD about-page image goes through (OctreeQuantizer).</summary>
Public Class LcdImageQuantizerTests

    <Fact>
    Public Sub ImageBecomesIndexedWithItsOwnColours()
        Using source As New Bitmap(4, 2, PixelFormat.Format32bppArgb)
            For x As Integer = 0 To 3
                source.SetPixel(x, 0, Color.FromArgb(255, 200, 0, 0))
                source.SetPixel(x, 1, Color.FromArgb(255, 0, 0, 200))
            Next

            ' With only two source colours nothing needs merging, so each pixel must keep its
            ' exact ARGB value.
            Using result As Bitmap = New OctreeQuantizer(16, 8).Quantize(source)
                Assert.Equal(PixelFormat.Format8bppIndexed, result.PixelFormat)
                Assert.Equal(Color.FromArgb(255, 200, 0, 0).ToArgb(), result.GetPixel(1, 0).ToArgb())
                Assert.Equal(Color.FromArgb(255, 0, 0, 200).ToArgb(), result.GetPixel(2, 1).ToArgb())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ColoursAreMergedDownToTheLimit()
        Using source As New Bitmap(16, 16, PixelFormat.Format32bppArgb)
            For x As Integer = 0 To 15
                For y As Integer = 0 To 15
                    ' Red and green step by 16 across x and y while blue stays at 128, giving 256
                    ' distinct colours.
                    source.SetPixel(x, y, Color.FromArgb(255, x * 16, y * 16, 128))
                Next
            Next

            Using result As Bitmap = New OctreeQuantizer(8, 8).Quantize(source)
                Dim seen As New HashSet(Of Integer)
                For x As Integer = 0 To 15
                    For y As Integer = 0 To 15
                        seen.Add(result.GetPixel(x, y).ToArgb())
                    Next
                Next
                ' The count must stay below 8 and above 1: colours were merged, but not all into a
                ' single one.
                Assert.InRange(seen.Count, 2, 7)
            End Using
        End Using
    End Sub

End Class
