Imports System.Drawing.Printing
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI

''' <summary>GFX's (038) Print Project of a text document on the machine's printer, and its window's top strip.</summary>
Public Class PrintPagesAndTopStripTests

    <Fact>
    Public Sub PrintProjectPrintsATextWhoseLastLineFillsAPageOnOnePage()
        ' 35 lines typed with a final Return fill a page of A4 landscape, which File › Print prints on one page.
        Using folder As New TempFolder(), box As New RichTextBox() With {.Text = String.Concat(Enumerable.Range(1, 35).Select(Function(i) "Line " & i & vbLf))}
            Dim text As New TextDocument("Notes") With {.Text = box.Rtf} ' as the text document's view keeps it
            Dim setup As New PrintDocument()
            setup.DefaultPageSettings.PaperSize = setup.PrinterSettings.PaperSizes.Cast(Of PaperSize)().First(Function(p) p.PaperName = "A4")
            setup.DefaultPageSettings.Landscape = True
            Dim printer As New Printing.ProjectPrinter() With {.PrinterSettings = setup.PrinterSettings, .PageSettings = setup.DefaultPageSettings}
            ' Print Project's job (its documents' printers joined in one print document) printed to a PostScript file.
            Dim job As New Printing.MultiPrintDocument(CType(GetType(Printing.ProjectPrinter).GetMethod("SetupPrintDocuments", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(printer, {New IDocument() {text}}), PrintDocument()))
            job.DefaultPageSettings = setup.DefaultPageSettings
            job.PrinterSettings.PrintToFile = True
            job.PrinterSettings.PrintFileName = Path.Combine(folder.Path, "job.ps")
            job.Print()
            Assert.Equal(1, File.ReadAllText(job.PrinterSettings.PrintFileName).Split({"%%Page:"}, StringSplitOptions.None).Length - 1)
        End Using
    End Sub

    <Fact>
    Public Sub EveryToolOfTheTopStripIsShownOnIt()
        Using main As New Forms.Main()
            main.Show()
            main.Location = Drawing.Point.Empty ' Mono places each new window further down and right
            Application.DoEvents()
            ' Tabs, quick access and tab item tools (Help Contents, About), each where a click reaches it, on the screen.
            Dim strip = main.MainMenuStrip
            Assert.True(Screen.FromControl(main).Bounds.Contains(strip.RectangleToScreen(strip.ClientRectangle)))
            Assert.All(strip.Items.Cast(Of ToolStripItem)().Where(Function(i) i.Available), Sub(i) Assert.True(i.Placement = ToolStripItemPlacement.Main AndAlso strip.ClientRectangle.Contains(i.Bounds), i.Text))
        End Using
    End Sub

End Class
