Imports System.Drawing
Imports System.Drawing.Printing

''' <summary>013's rich text box printer as GFX (038) prints a text document with it, onto preview pages.</summary>
Public Class TextDocumentPrintTests

    <Fact>
    Public Sub ATextDocumentPrintsItsTextPageByPageAndTheJobEnds()
        Dim text = String.Join(" ", Enumerable.Range(1, 1500).Select(Function(i) "word" & i))
        Dim preview As New PreviewPrintController()
        Using printer As New Braretix.Gpl.UI.Printing.TextDocumentPrinter(New Braretix.Gpl.Model.TextDocument("Notes") With {.Text = text}),
              document As New PrintDocument() With {.PrintController = preview}
            printer.Print(document)
            document.Print()
        End Using
        Dim pages = preview.GetPreviewPageInfo()
        Assert.InRange(pages.Length, 2, 5) ' the text runs over more than one page, and the job ends
        For Each page In pages
            Using sheet As New Bitmap(page.Image)
                Assert.Contains(Enumerable.Range(0, sheet.Height \ 4).SelectMany(Function(y) Enumerable.Range(0, sheet.Width \ 4).Select(Function(x) sheet.GetPixel(x * 4, y * 4).GetBrightness())), Function(b) b < 0.5F)
            End Using
        Next
    End Sub

End Class
