' Stand-in for Infragistics.Documents.Excel (the commercial Infragistics Excel library): the called
' members only, handing on to ClosedXML so that the workbooks are real .xlsx files.
Imports ClosedXML.Excel

Namespace Infragistics.Documents.Excel

    Public Enum WorkbookFormat
        Excel97To2003
        Excel2007
    End Enum

    Public Enum WorksheetColumnWidthUnit
        Character
        Character256th
        Pixel
        Point
        Twip
    End Enum

    ''' <summary>An Excel workbook held by a ClosedXML workbook.</summary>
    Public Class Workbook
        Friend ReadOnly Book As XLWorkbook

        Public Sub New()
            Me.New(New XLWorkbook())
        End Sub

        Private Sub New(book As XLWorkbook)
            Me.Book = book
            Worksheets = New WorksheetCollection(Me)
        End Sub

        Public ReadOnly Property Worksheets As WorksheetCollection
        Public ReadOnly Property CurrentFormat As WorkbookFormat = WorkbookFormat.Excel2007

        ''' <summary>
        ''' Only records the format. Save below ignores it and always writes an .xlsx file through
        ''' ClosedXML, unlike Infragistics, which writes the older binary format when Excel97To2003
        ''' is set.
        ''' </summary>
        Public Sub SetCurrentFormat(format As WorkbookFormat)
            _CurrentFormat = format
        End Sub

        ''' <summary>
        ''' ClosedXML opens only the .xlsx family of files, so an .xls workbook that Infragistics
        ''' could load fails here.
        ''' </summary>
        Public Shared Function Load(fileName As String) As Workbook
            Return New Workbook(New XLWorkbook(fileName))
        End Function

        Public Sub Save(fileName As String)
            Book.SaveAs(fileName)
        End Sub
    End Class

    Public Class WorksheetCollection
        Implements IEnumerable(Of Worksheet)
        Private ReadOnly m_Book As Workbook

        Friend Sub New(book As Workbook)
            m_Book = book
        End Sub

        Public Function Add(name As String) As Worksheet
            Return New Worksheet(m_Book.Book.Worksheets.Add(name))
        End Function

        ''' <summary>
        ''' Each lookup wraps the ClosedXML sheet in a new Worksheet, so two lookups of one sheet
        ''' give two different objects. Infragistics keeps one object per sheet.
        ''' </summary>
        Default Public ReadOnly Property Item(name As String) As Worksheet
            Get
                Dim sheet As IXLWorksheet = Nothing
                If Not m_Book.Book.Worksheets.TryGetWorksheet(name, sheet) Then Throw New InvalidOperationException("No worksheet named " & name)
                Return New Worksheet(sheet)
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Return New Worksheet(m_Book.Book.Worksheet(index + 1))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Book.Book.Worksheets.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Worksheet) Implements IEnumerable(Of Worksheet).GetEnumerator
            Return m_Book.Book.Worksheets.Select(Function(s) New Worksheet(s)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Sheet As IXLWorksheet

        Friend Sub New(sheet As IXLWorksheet)
            Me.Sheet = sheet
        End Sub

        Public Property Name As String
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property

        ''' <summary>Sets the width of every column; pixels and points are turned into characters.</summary>
        Public Sub SetDefaultColumnWidth(value As Single, units As WorksheetColumnWidthUnit)
            Dim chars As Double = value
            Select Case units
                Case WorksheetColumnWidthUnit.Pixel : chars = value / 7.0
                Case WorksheetColumnWidthUnit.Point : chars = value / 5.25
                Case WorksheetColumnWidthUnit.Twip : chars = value / 105.0
                Case WorksheetColumnWidthUnit.Character256th : chars = value / 256.0
            End Select
            Sheet.ColumnWidth = chars
        End Sub

        ''' <summary>Inserts an empty cell at the address, moving the cells below it down one row.</summary>
        Public Sub InsertCells(address As String)
            Dim cell = Sheet.Cell(address)
            If Sheet.LastRowUsed() IsNot Nothing AndAlso cell.Address.RowNumber <= Sheet.LastRowUsed().RowNumber() Then
                cell.InsertCellsAbove(1)
            End If
        End Sub

        Public Function GetCell(address As String) As WorksheetCell
            Return New WorksheetCell(Sheet.Cell(address))
        End Function

        ''' <summary>The rows that hold cells, top to bottom.</summary>
        Public ReadOnly Property Rows As IEnumerable(Of WorksheetRow)
            Get
                Return Sheet.RowsUsed().Select(Function(r) New WorksheetRow(r)).ToList()
            End Get
        End Property
    End Class

    Public Class WorksheetRow
        Private ReadOnly m_Row As IXLRow

        Friend Sub New(row As IXLRow)
            m_Row = row
            Cells = New WorksheetCellCollection(row)
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return m_Row.RowNumber() - 1
            End Get
        End Property

        Public ReadOnly Property Cells As WorksheetCellCollection
    End Class

    Public Class WorksheetCellCollection
        Private ReadOnly m_Row As IXLRow

        Friend Sub New(row As IXLRow)
            m_Row = row
        End Sub

        ''' <summary>The cell of the zero-based column.</summary>
        Default Public ReadOnly Property Item(index As Integer) As WorksheetCell
            Get
                Return New WorksheetCell(m_Row.Cell(index + 1))
            End Get
        End Property
    End Class

    Public Class WorksheetCell
        Private ReadOnly m_Cell As IXLCell

        Friend Sub New(cell As IXLCell)
            m_Cell = cell
        End Sub

        ''' <summary>The cell's value; Nothing when the cell is empty.</summary>
        Public Property Value As Object
            Get
                If m_Cell.Value.IsBlank Then Return Nothing
                If m_Cell.Value.IsNumber Then Return m_Cell.Value.GetNumber()
                If m_Cell.Value.IsBoolean Then Return m_Cell.Value.GetBoolean()
                If m_Cell.Value.IsDateTime Then Return m_Cell.Value.GetDateTime()
                Return m_Cell.Value.ToString()
            End Get
            Set(value As Object)
                m_Cell.Value = XLCellValue.FromObject(value)
            End Set
        End Property
    End Class

End Namespace
