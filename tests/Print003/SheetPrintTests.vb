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
            printer.Print(g, New Rectangle(0, 0, 3000, 2000), 0.26F, False, New PointF(75, 75))
            Dim inked = Function(r As Rectangle) Enumerable.Range(r.Left, r.Width).Any(Function(x) Enumerable.Range(r.Top, r.Height).Any(Function(y) page.GetPixel(CInt(75 + x * 0.26), CInt(75 + y * 0.26)).ToArgb() <> Color.White.ToArgb()))
            Assert.True(inked(New Rectangle(96, 96, 40, 40)))
            Assert.True(inked(New Rectangle(600, 400, 40, 40)))
            ' The link runs between the blocks.
            Assert.True(inked(New Rectangle(210, 96, 380, 290)))
        End Using
    End Sub

End Class
