Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.UI

''' <summary>GFX's (038) File › Print › Page Setup with the machine's printer (the README's CUPS PDF printer).</summary>
Public Class PageSetupTests

    <Fact>
    Public Sub PageSetupListsThePrintersPapersAndOkAppliesTheChoiceAndKeepsTheSheetsSize()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            app.CreateNewProject(False)
            Dim sheet = CType(app.ProjectManager.ActiveDocument.Document, Gpl.Model.IDrawingDocument)
            Dim sheetSize = sheet.PageSize ' 1100 x 850, no paper's size
            Dim papers As Integer = -1
            Dim current As String = Nothing
            Dim chosen As String = Nothing
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    Dim dialog = Application.OpenForms.OfType(Of Printing.PageSetupDialog)().FirstOrDefault()
                    If dialog Is Nothing Then Return
                    timer.Stop()
                    Dim paperBox = CType(dialog.Controls.Find("cboPaperSize", True).Single(), ComboBox)
                    papers = paperBox.Items.Count
                    current = paperBox.Text
                    If papers > 1 Then
                        paperBox.SelectedIndex = If(paperBox.SelectedIndex = 1, 0, 1)
                        chosen = paperBox.Text
                    End If
                    CType(dialog.Controls.Find("OK_Button", True).Single(), Button).PerformClick()
                    ' A dialog left open by a failed check is closed so the test ends.
                    If dialog.Visible Then dialog.Close()
                End Sub
            timer.Start()
            app.ShowPageSetup()

            Assert.True(papers > 1, "paper sizes listed: " & papers)
            ' The printer's paper the print document has is shown as chosen.
            Assert.NotEmpty(current)
            Assert.Equal(chosen, app.DefaultPrintDocument.DefaultPageSettings.PaperSize.PaperName)
            Assert.Equal(sheetSize, sheet.PageSize)
        End Using
    End Sub

End Class
