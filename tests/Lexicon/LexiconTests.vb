' Round-trips a translation through a workbook. One LexiconManager run writes a workbook of keyed
' texts, the test fills in the third column with ClosedXML and saves it, and a second run writes a
' translated copy into an Out folder that is then reopened from disk. Column 1 holds the key and
' column 2 the source text. Both runs take the same workbook arguments, and Files maps the one
' input path to its output path. The last test checks only that an enumeration's key survives a
' save and reload after its name has changed.
Imports Braretix.Gpl.Conversion.Lexicon
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks

''' <summary>The lexicon engine: a workbook created from a BACnet controller's project, filled in and used to translate it.</summary>
Public Class LexiconTests

    <Fact>
    Public Sub WorkbookCreatedFromAProjectTranslatesIt()
        Using folder As New TempFolder()
            Dim gfx = Path.Combine(folder.Path, "Plant.gfx")
            Dim book = Path.Combine(folder.Path, "Plant.xlsx")
            Dim project As New Project() With {.Name = "Plant"}
            Dim sheet As New DrawingDocument("AHU")
            sheet.Shapes.Add(New OutgoingTag() With {.TagName = "Supply temperature"})
            project.Documents.Add(sheet)
            ' A project of a BACnet controller, as GFX saves it (BacnetPlatform.SaveExternalProjectFiles): the lexicon engine opens it on a free device of that model.
            project.Properties.CustomProperties.WriteProperty("DeviceModelType", "Controller")
            project.SaveToFile(gfx)

            ' For creation the project is passed as both input and output; what the test reads
            ' afterwards is the workbook at book.
            Dim creation As New LexiconManager(LexiconConversionTasks.CreateExcelFile, Files(gfx, gfx), New LexiconExcelFileInfo(book, 2))
            creation.Run()
            Dim workbook As New ClosedXML.Excel.XLWorkbook(book)
            ' Doubled quotes put literal quotes in the key; Single fails if the text has no row or
            ' more than one.
            Dim row = workbook.Worksheet(1).RowsUsed().Single(Function(r) r.Cell(1).GetString() = "Block.Tag[""Supply temperature""].Name")
            Assert.Equal("Supply temperature", row.Cell(2).GetString())
            row.Cell(3).Value = "Température de soufflage"
            ' Saved in place, since the translation run reads the workbook from the file.
            workbook.Save()

            ' CreateDirectory returns the folder, creating it if needed; writing there under the
            ' same name makes the output path differ from the source path.
            Dim translated = Path.Combine(Directory.CreateDirectory(Path.Combine(folder.Path, "Out")).FullName, "Plant.gfx")
            Dim translation As New LexiconManager(LexiconConversionTasks.TranslateGfxProject, Files(gfx, translated), New LexiconExcelFileInfo(book, 2))
            translation.Run()
            ' Reopened from disk so the check sees what the translation saved; exactly one tag
            ' must exist.
            Dim tag = Project.FromFile(translated).GetShapesOfType(GetType(OutgoingTag)).Cast(Of OutgoingTag).Single()
            Assert.Equal("Température de soufflage", tag.TagName)
        End Using
    End Sub

    <Fact>
    Public Sub WorkbookTranslatesTheEnumerationsOfASnippet()
        Using folder As New TempFolder()
            Dim snippetFile = Path.Combine(folder.Path, "Fan.sptx")
            Dim book = Path.Combine(folder.Path, "Fan.xlsx")
            ' The snippet gets an empty shape collection; only its enumerations carry text here.
            Dim snippet As New CodeLibrary.CodeSnippetPlaceHolder() With {.Snippet = New Shapes.GraphicalObjectCollection()}
            Dim speed As New CustomEnumerations.Enumeration("Speed")
            speed.Members.Add(New CustomEnumerations.FixedValueEnumerationMember("Low", 1))
            snippet.Enumerations.Add(speed)
            snippet.SaveToFile(snippetFile)

            Dim creation As New LexiconManager(LexiconConversionTasks.CreateExcelFile, Files(snippetFile, snippetFile), New LexiconExcelFileInfo(book, 2))
            creation.Run()
            Dim workbook As New ClosedXML.Excel.XLWorkbook(book)
            Dim rows = workbook.Worksheet(1).RowsUsed()
            rows.Single(Function(r) r.Cell(1).GetString() = "Enumeration.Custom[""Speed""].Name").Cell(3).Value = "Vitesse"
            rows.Single(Function(r) r.Cell(1).GetString() = "Enumeration.Custom[""Speed""].Member[1].Name").Cell(3).Value = "Basse"
            workbook.Save()

            Dim translated = Path.Combine(Directory.CreateDirectory(Path.Combine(folder.Path, "Out")).FullName, "Fan.sptx")
            Dim translation As New LexiconManager(LexiconConversionTasks.TranslateSnippetFile, Files(snippetFile, translated), New LexiconExcelFileInfo(book, 2))
            translation.Run()
            Dim enumeration = CodeLibrary.CodeSnippetPlaceHolder.FromFile(translated).Enumerations.Single()
            Assert.Equal("Vitesse", enumeration.Name)
            ' Both the enumeration's name and its member's text come from column 3.
            Assert.Equal("Basse", enumeration.Members.Single().TextValue)
        End Using
    End Sub

    ''' <summary>A snippet's enumeration renamed as a workbook translates it keeps its key once saved and opened again.</summary>
    <Fact>
    Public Sub ARenamedEnumerationOfASnippetKeepsItsKey()
        Using folder As New TempFolder()
            Dim snippetFile = Path.Combine(folder.Path, "Fan.sptx")
            Dim snippet As New CodeLibrary.CodeSnippetPlaceHolder() With {.Snippet = New Shapes.GraphicalObjectCollection()}
            ' The constructor argument becomes the key, asserted below, while Name is set
            ' separately to the translated text.
            Dim speed As New CustomEnumerations.Enumeration("Speed") With {.Name = "Vitesse"}
            speed.Members.Add(New CustomEnumerations.FixedValueEnumerationMember("Low", 1))
            snippet.Enumerations.Add(speed)
            snippet.SaveToFile(snippetFile)

            Dim enumeration = CodeLibrary.CodeSnippetPlaceHolder.FromFile(snippetFile).Enumerations.Single()
            Assert.Equal("Speed", enumeration.Key)
            Assert.Equal("Vitesse", enumeration.Name)
            Assert.Equal("Low", enumeration.Members.Single().TextValue)
        End Using
    End Sub

    ''' <summary>
    ''' One dictionary entry, keyed by the input path, whose value carries the input and output
    ''' paths together.
    ''' </summary>
    Private Shared Function Files(input As String, output As String) As Dictionary(Of String, Braretix.Gpl.Conversion.Lexicon.FileInfo)
        Return New Dictionary(Of String, Braretix.Gpl.Conversion.Lexicon.FileInfo) From {{input, New FolderBasedOutputFileInfo(input, output)}}
    End Function

End Class
