Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Gpl.Graphics
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks

''' <summary>A programming sheet painted onto a page as GFX's Print Project paints it (003's printer for a sheet, beside the open sheet's editor).</summary>
Public Class SheetPrintTests

    <Fact>
    Public Sub ASheetWithLinkedBlocksPaintsItsBlocksAndLinkOnTheWholeLogicPage()
        Dim sheet As New DrawingDocument("Sheet")
        Dim source As New Absolute() With {.Location = New Point(96, 96)}
        Dim target As New Absolute() With {.Location = New Point(600, 400)}
        sheet.Shapes.Add(source)
        sheet.Shapes.Add(target)
        Assert.True(Block.CreateLink(CType(source.OutputPorts(0), IOutputPort), CType(target.InputPorts(0), IInputPort)))

        Using form As New Form() With {.Size = New Size(800, 600)}, edit As New GraphEdit() With {.Dock = DockStyle.Fill},
              printer As New DrawingDocumentPrinter(sheet), page As New Bitmap(850, 1100), g = System.Drawing.Graphics.FromImage(page)
            form.Controls.Add(edit)
            form.Show()
            edit.Document = sheet
            Application.DoEvents()
            ' The whole 3000 x 2000 logic page fitted on a letter page in 1/100 inch, as Fit Page prints it.
            g.Clear(Color.White)
            printer.Print(g, New Rectangle(0, 0, 3000, 2000), 0.26F, False, New PointF(75 / 0.26F, 75 / 0.26F)) ' the margin in logic units
            Dim inked = Function(r As Rectangle) Enumerable.Range(r.Left, r.Width).Any(Function(x) Enumerable.Range(r.Top, r.Height).Any(Function(y) page.GetPixel(CInt(75 + x * 0.26), CInt(75 + y * 0.26)).ToArgb() <> Color.White.ToArgb()))
            Assert.True(inked(New Rectangle(96, 96, 40, 40)))
            Assert.True(inked(New Rectangle(600, 400, 40, 40)))
            ' The link runs between the blocks.
            Assert.True(inked(New Rectangle(210, 96, 380, 290)))
        End Using
    End Sub

    <Fact>
    Public Sub ASheetFittedOnAnA5PortraitPagePrintsItsBlockFromTheTopLeftMargin()
        Dim sheet As New DrawingDocument("Sheet")
        sheet.Shapes.Add(New Absolute() With {.Location = New Point(40, 40)})
        sheet.PageSetup.PrintZoomOption = PrintZoomOptions.FitToOnePage
        Using printer As New DrawingDocumentPrinter(sheet), document As New Printing.PrintDocument() With {.PrintController = New Printing.PreviewPrintController()}
            document.DefaultPageSettings.PaperSize = New Printing.PaperSize("A5", 583, 827)
            document.DefaultPageSettings.Landscape = False
            printer.Print(document) ' as File › Print hands the sheet's printer its document
            document.Print()
            Dim page = CType(CType(document.PrintController, Printing.PreviewPrintController).GetPreviewPageInfo()(0).Image, Bitmap)
            ' The block's corner lands at the 1-inch margin plus its scaled 40 units, well inside the page.
            Dim inked = Enumerable.Range(0, 300).SelectMany(Function(y) Enumerable.Range(0, page.Width).Where(Function(x) page.GetPixel(x, y).ToArgb() <> Color.White.ToArgb()).Select(Function(x) New Point(x, y))).ToList()
            Assert.NotEmpty(inked)
            Assert.InRange(inked.Min(Function(p) p.X), 100, 140)
            Assert.InRange(inked.Min(Function(p) p.Y), 100, 140)
        End Using
    End Sub

End Class
