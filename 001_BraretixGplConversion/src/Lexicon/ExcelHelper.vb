' Writes a string-to-string lexicon to an Excel 2007 workbook and reads lexicon data back from
' one, using the Infragistics Excel library. Saving builds one sheet through AddExcelSheet, which
' writes the header row, and then adds one row per entry through AddTablePoints, which addresses
' cells by letter. Loading finds a sheet, skips the header row and fills the caller's collection
' in place. Failures are rethrown as a new Exception whose message names the file and, for row
' failures, the 1-based row number, with the original kept as the inner exception.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Infragistics.Documents.Excel
Imports Braretix.Gpl.Conversion.Lexicon.Encoding

Namespace Lexicon

    Public NotInheritable Class ExcelHelper
        Public Const DefaultTableName As String = "Translation Table"

        ''' <summary>
        ''' Puts the given column titles into row 1, so data rows have to start at row 2.
        ''' </summary>
        Public Shared Function AddExcelSheet(book As Workbook, sheetName As String, ParamArray columns As String()) As Worksheet
            Dim sheet As Worksheet = book.Worksheets.Add(sheetName)
            sheet.SetDefaultColumnWidth(500F, Infragistics.Documents.Excel.WorksheetColumnWidthUnit.Pixel)

            AddTablePoints(1, sheet, columns)

            Return sheet
        End Function

        Public Shared Sub SaveExcelFile(filename As FileInfo, value As Dictionary(Of String, String))
            ' Copying into a SortedDictionary writes the rows in key order under the default
            ' string comparer rather than in insertion order.
            Dim sortedValues = New SortedDictionary(Of String, String)(value)

            Dim outputDirectory As String = Path.GetDirectoryName(filename.OutputFileName)

            Try
                ' Starts at the header row, and the increment before each write puts the first
                ' entry in row 2.
                Dim row As Integer = 1

                Dim book As New Workbook()
                Dim current_sheet = AddExcelSheet(book, DefaultTableName, "Key", "Origin Value", "Translated Value")

                For Each snippetKeyValue In sortedValues
                    row += 1
                    ' Only the key and the value are written, into columns A and B, so the third
                    ' header column, C, stays blank on data rows.
                    AddTablePoints(row, current_sheet, snippetKeyValue.Key, snippetKeyValue.Value)
                Next

                book.SetCurrentFormat(WorkbookFormat.Excel2007)

                'create folder if needed
                If Not Directory.Exists(outputDirectory) Then Directory.CreateDirectory(outputDirectory)

                book.Save(filename.OutputFileName)
            Catch ex As Exception
                Throw New Exception(String.Format("Saving lexicon Excel file '{0}' error: {1}.", filename.OutputFileName, ex.Message), ex)
            End Try
        End Sub

        ''' <summary>
        ''' Turns each value's index into a column letter from 'A' with Chr(65 + index); for
        ''' example, index 1 in row 3 gives cell "B3". This addressing reaches only up to column Z,
        ''' so it allows at most 26 values.
        ''' </summary>
        Private Shared Sub AddTablePoints(row As Integer, sheet As Worksheet, ParamArray value As Object())
            For column As Integer = 0 To value.Length - 1
                sheet.InsertCells(Chr(65 + column) & row)
                sheet.GetCell(Chr(65 + column) & row).Value = value(column)
            Next
        End Sub

        ''' <summary>
        ''' Uses column 0 as the key and startColumn as the value for every row after the header,
        ''' and writes into the caller's dictionary, so a repeated key keeps the last row's value.
        ''' The workbook is opened from file.Name.
        ''' </summary>
        Public Shared Sub LoadExcelFile(file As FileInfo, lexicon As Dictionary(Of String, String), startColumn As Integer)
            Dim r As New Dictionary(Of String, String)
            Try
                Dim sheet As Worksheet = GetFirstSheet(Workbook.Load(file.Name), DefaultTableName)
                Dim line As Integer
                Dim noData As Boolean = True
                For Each row As Infragistics.Documents.Excel.WorksheetRow In sheet.Rows
                    line += 1
                    If line = 1 Then Continue For

                    Try
                        ' An empty value cell still records its key, with an empty string as the
                        ' value.
                        If String.IsNullOrEmpty(CStr(row.Cells(startColumn).Value)) Then
                            lexicon(CStr(row.Cells(0).Value)) = String.Empty
                        Else
                            noData = False
                            lexicon(CStr(row.Cells(0).Value)) = row.Cells(startColumn).Value.ToString
                        End If
                    Catch ex As Exception
                        Throw New Exception(String.Format("The row {0} error : {1}.", line, ex.Message), ex)
                    End Try
                Next

                ' When no row had a value in startColumn, partial entries are cleared before the
                ' error is raised; the outer handler then wraps that error again with the file
                ' name.
                If noData Then
                    lexicon.Clear()
                    Throw New Exception(String.Format("Loading lexicon Excel file error : no data loaded from the column {0}", startColumn))
                End If

            Catch ex As Exception
                Throw New Exception(String.Format("Loading lexicon Excel file '{0}' error: {1}.", file.Name, ex.Message), ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the sheet with the given name; if that lookup throws, it falls back to the
        ''' book's first sheet, and it returns Nothing when the book has no sheets.
        ''' </summary>
        Private Shared Function GetFirstSheet(book As Workbook, defaulttabname As String) As Worksheet
            Dim sheet As Worksheet = Nothing
            Try
                sheet = book.Worksheets.Item(defaulttabname)
            Catch ex As Exception
                For Each w As Worksheet In book.Worksheets
                    sheet = w
                    Exit For
                Next
            End Try
            Return sheet
        End Function

        ''' <summary>
        ''' Appends the text in valueColumn from each row after the header of the sheet named
        ''' "Resources". A cell with no value makes ToString fail, and the error is reported with
        ''' its row number.
        ''' </summary>
        Public Shared Sub LoadExcelFile(filename As String, lexicon As List(Of String), valueColumn As Integer)
            Dim r As New Dictionary(Of String, String)
            Try
                Dim book As Workbook = Workbook.Load(filename)
                Dim sheet As Worksheet = book.Worksheets("Resources")
                Dim line As Integer
                For Each row As Infragistics.Documents.Excel.WorksheetRow In sheet.Rows
                    line += 1
                    If line = 1 Then Continue For

                    Try
                        lexicon.Add(row.Cells(valueColumn).Value.ToString)

                    Catch ex As Exception
                        Throw New Exception(String.Format("The row {0} error : {1}.", line, ex.Message), ex)
                    End Try
                Next

            Catch ex As Exception
                Throw New Exception(String.Format("Loading lexicon Excel file '{0}' error: {1}.", filename, ex.Message), ex)
            End Try

        End Sub

        ''' <summary>
        ''' Maps column index to title for the consecutive non-empty header cells from startColumn
        ''' onward. For example, with headers "Key", "Origin Value", "fr", "de" and startColumn 2,
        ''' the result is {2: "fr", 3: "de"}.
        ''' </summary>
        Public Shared Function GetColumns(fileName As String, startColumn As Integer) As Dictionary(Of Integer, String)
            Dim r As New Dictionary(Of Integer, String)

            Dim sheet As Worksheet = GetFirstSheet(Workbook.Load(fileName), DefaultTableName)

            ' load the next language pattern
            Dim _col = startColumn
            For Each row As Infragistics.Documents.Excel.WorksheetRow In sheet.Rows
                While True
                    If String.IsNullOrEmpty(CStr(row.Cells(_col).Value)) Then
                        ' Exit For leaves the row loop, not just the While loop, so only the first
                        ' row is ever read.
                        Exit For
                    Else
                        r(_col) = row.Cells(_col).Value.ToString
                        _col += 1
                    End If
                End While
            Next
            Return r
        End Function
    End Class

End Namespace
