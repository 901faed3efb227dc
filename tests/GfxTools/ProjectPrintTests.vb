Imports System.Drawing.Printing
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI

''' <summary>GFX's (038) Print Project to the machine's printer (the README's CUPS PDF printer, which writes the printing user's ~/PDF).</summary>
Public Class ProjectPrintTests

    ''' <summary>The window shown with a new project, as GFX starts.</summary>
    Friend Shared Function StartWithNewProject(main As Forms.Main) As GplApplication
        main.Show()
        Application.DoEvents()
        Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
        app.CreateNewProject(False)
        Return app
    End Function

    <Fact>
    Public Sub PrintProjectPrintsOnThePageSetupsPaperAndOrientation()
        Using main As New Forms.Main()
            Dim app = StartWithNewProject(main)
            ' A5 landscape chosen in Page Setup, which the Print Project dialog hands to its printer.
            Dim setup = app.DefaultPrintDocument.DefaultPageSettings
            setup.PaperSize = app.DefaultPrintDocument.PrinterSettings.PaperSizes.Cast(Of PaperSize)().First(Function(p) p.PaperName = "A5")
            setup.Landscape = True
            Dim printer As New Printing.ProjectPrinter() With {.PrinterSettings = app.DefaultPrintDocument.PrinterSettings, .PageSettings = setup}
            Dim home = File.ReadAllLines("/etc/passwd").Select(Function(l) l.Split(":"c)).First(Function(f) f(0) = Environment.UserName)(5)
            Dim folder = Path.Combine(home, "PDF")
            Dim before = If(Directory.Exists(folder), Directory.GetFiles(folder, "*.pdf"), New String() {})
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       Dim ok = Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Modal).Select(Function(f) f.AcceptButton).OfType(Of Button)().FirstOrDefault()
                                       If ok Is Nothing Then Return
                                       timer.Stop()
                                       ok.PerformClick() ' the print dialog's OK
                                   End Sub
            timer.Start()
            printer.PrintDocuments(app.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().ToList(), Nothing, Nothing)
            timer.Dispose()
            Dim printed As String = Nothing
            Assert.True(EmulatorGfxSession.WaitFor(Function()
                                                       printed = If(Directory.Exists(folder), Directory.GetFiles(folder, "*.pdf").Except(before).FirstOrDefault(), Nothing)
                                                       Return printed IsNot Nothing
                                                   End Function, 30))
            Threading.Thread.Sleep(1000)
            Assert.Contains("/MediaBox [0 0 594 420]", File.ReadAllText(printed)) ' A5 landscape, in points
        End Using
    End Sub

    <Fact>
    Public Sub PrintProjectPrintsATextDocumentAfterASheetAsItPrintsAlone()
        Using main As New Forms.Main(), folder As New TempFolder()
            Dim app = StartWithNewProject(main)
            Dim text As New TextDocument("Notes")
            Using box As New RichTextBox() With {.Text = "Plant notes" & vbLf & "Last line."}
                text.Text = box.Rtf ' as the text document's view keeps it
            End Using
            Dim printer As New Printing.ProjectPrinter() With {.PrinterSettings = app.DefaultPrintDocument.PrinterSettings, .PageSettings = app.DefaultPrintDocument.DefaultPageSettings}
            ' Print Project's job (its documents' printers joined in one print document) on the machine's printer, its
            ' PostScript kept in a file: the text of its last page as Mono's printer page places it.
            Dim lastText = Function(documents As IDocument()) As String
                               Dim job As New Printing.MultiPrintDocument(CType(GetType(Printing.ProjectPrinter).GetMethod("SetupPrintDocuments", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(printer, {documents}), PrintDocument()))
                               job.PrinterSettings.PrintToFile = True
                               job.PrinterSettings.PrintFileName = Path.Combine(folder.Path, documents.Length & ".ps")
                               job.Print()
                               Dim pages = File.ReadAllText(job.PrinterSettings.PrintFileName).Split({"%%Page:"}, StringSplitOptions.None)
                               Return pages.Last().Split({vbLf}, StringSplitOptions.None).First(Function(l) l.EndsWith(" Tm"))
                           End Function
            ' The text's size and place on the paper (its text matrix), after the sheet's page as on a page of its own.
            Assert.Equal(lastText({text}), lastText({app.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First(), text}))
        End Using
    End Sub

    <Fact>
    Public Sub PrintReportOfARowTallerThanAPageEnds()
        ' A viewer's table whose first row wraps to more than a page, then one short row, printed as Print Report prints it.
        Using grid As New DataGridView(), document As New PrintDocument() With {.PrintController = New PreviewPrintController()}
            grid.Columns.Add("Name", "Name")
            grid.Rows.Add(String.Join(" ", Enumerable.Repeat("Description", 2000)))
            grid.Rows.Add("Last")
            Dim table As New Reports.SubreportDataGridViewTable(grid) With {.Title = "Variables", .WrapText = True, .MaxColumnWidth = 300}
            table.SelectedColumns.Add(0)
            Dim report As New Reports.Report() With {.PrintDocument = document}
            report.Subreports.Add(table)
            Dim pages = 0
            AddHandler document.PrintPage, Sub(sender, e)
                                               pages += 1
                                               If pages = 20 Then e.HasMorePages = False
                                           End Sub
            document.Print()
            ' The title and header on the first page, the tall row cut to the second, the short row on the third.
            Assert.Equal(3, pages)
        End Using
    End Sub

End Class
