' Provides page-by-page printing of report sections, with a shared base that tracks the section's
' report, drawing position, font and printable area, and a DataGridView version that lays its rows
' out as a table. Each Print call gets the page's PrintPageEventArgs and draws from the current
' Top downward. It returns False with e.HasMorePages set when the page fills up, and True once
' everything is drawn. Between calls the table keeps its next row index and whether the title is
' done, so Initailize must run before the first page of a run.
Namespace Reports

''' <summary>
''' Base for one printable section of a Report. Subclasses supply Configure, Initailize and Print.
''' The protected helpers move Location down the page and may shrink PrintableArea, so the order of
''' calls on a page matters.
''' </summary>
Public MustInherit Class Subreport
    Private m_Report As Report
    Private m_PrintableArea As PrintableArea
    Private m_Title As String
    Private m_Location As Point
    ''' <summary>
    ''' Stays -1 until a caller sets it, and PrintPageNumber prints whatever value it holds.
    ''' </summary>
    Private m_PageNumber As Integer = -1
    Private m_Font As Font
    Private m_PrintAction As System.Drawing.Printing.PrintAction
    Private m_PrintHeader As Boolean
    Private m_PrintFooter As Boolean

    Public MustOverride Sub Configure()
    Public MustOverride Sub Initailize()
    Public MustOverride Function Print(ByVal e As Drawing.Printing.PrintPageEventArgs) As Boolean

    ''' <summary>
    ''' Holds the same field that SetReportObject writes, so either route sets the owning report.
    ''' </summary>
    Protected Property Report() As Report
        Get
            Return Me.m_Report
        End Get
        Set(ByVal Value As Report)
            Me.m_Report = Value
        End Set
    End Property

    Protected Property PrintableArea() As PrintableArea
        Get
            Return Me.m_PrintableArea
        End Get
        Set(ByVal value As PrintableArea)
            Me.m_PrintableArea = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return Me.m_Title
        End Get
        Set(ByVal Value As String)
            Me.m_Title = Value
        End Set
    End Property

    Public Property Location() As Point
        Get
            Return Me.m_Location
        End Get
        Set(ByVal value As Point)
            Me.m_Location = value
        End Set
    End Property

    ''' <summary>
    ''' Point is a value type, so the Left and Top setters build a new Location that keeps the other
    ''' coordinate.
    ''' </summary>
    Protected Property Left() As Integer
        Get
            Return Me.m_Location.X
        End Get
        Set(ByVal value As Integer)
            Me.m_Location = New Point(value, Me.m_Location.Y)
        End Set
    End Property

    Protected Property Top() As Integer
        Get
            Return Me.m_Location.Y
        End Get
        Set(ByVal Value As Integer)
            Me.m_Location = New Point(Me.m_Location.X, Value)
        End Set
    End Property

    Public Property PageNumber() As Integer
        Get
            Return Me.m_PageNumber
        End Get
        Set(ByVal Value As Integer)
            Me.m_PageNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' When no font has been set, the first read takes the owning report's font and caches it.
    ''' Later changes to the report's font are then not seen. With no report and no font it returns
    ''' Nothing.
    ''' </summary>
    Public Property Font() As Font
        Get
            If Me.m_Font Is Nothing AndAlso Me.m_Report IsNot Nothing Then
                Me.m_Font = Me.m_Report.Font
            End If
            Return Me.m_Font
        End Get
        Set(ByVal Value As Font)
            Me.m_Font = Value
        End Set
    End Property

    Public Property PrintAction() As Drawing.Printing.PrintAction
        Get
            Return Me.m_PrintAction
        End Get
        Set(ByVal Value As Drawing.Printing.PrintAction)
            Me.m_PrintAction = Value
        End Set
    End Property

    ''' <summary>
    ''' Public way to attach the owning report, which the protected Report setter does not allow
    ''' from outside.
    ''' </summary>
    Public Sub SetReportObject(ByVal report As Report)
        Me.m_Report = report
    End Sub

    ''' <summary>
    ''' Lets the subreport appear as its title wherever it is turned into text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.m_Title
    End Function

    ''' <summary>
    ''' Draws "Page N" flush with the bottom-right corner of the printable area, then raises
    ''' PrintableArea.Bottom by the text height. Any table or title drawn afterwards on the same
    ''' page therefore stops above the number, which is why PrintPage calls this first.
    ''' </summary>
    Protected Function PrintPageNumber(ByVal e As System.Drawing.Printing.PrintPageEventArgs) As Boolean
        Dim BoundingRectangle As Rectangle = New Rectangle()
        Dim Text As String = "Page " & Me.PageNumber

        ' One pixel is added to each measured dimension so the text is not clipped by its own
        ' bounding rectangle.
        BoundingRectangle.Height = e.Graphics.MeasureString(Text, Me.Font).Height + 1
        BoundingRectangle.Width = e.Graphics.MeasureString(Text, Me.Font).Width + 1
        BoundingRectangle.Location = New Point( _
            Me.PrintableArea.Right - BoundingRectangle.Width, _
            Me.PrintableArea.Bottom - BoundingRectangle.Height)
        Using StringFormat As New StringFormat(StringFormatFlags.NoWrap)
            e.Graphics.DrawString(Text, Me.Font, Brushes.Black, BoundingRectangle, StringFormat)
        End Using
        ' For example, with Bottom at 1000 and a 17-pixel-high label, later fit checks on this
        ' page use 983.
        Me.PrintableArea.Bottom = Me.PrintableArea.Bottom - BoundingRectangle.Height
    End Function

    ''' <summary>
    ''' Draws gray guide lines across the whole page at each of the four margin edges. PrintPage
    ''' only calls this for print preview with the report's PrintMargins set.
    ''' </summary>
    Protected Sub PrintMarginBounds(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        e.Graphics.DrawLine( _
            Pens.Gray, _
            New Point(e.MarginBounds.Left, e.PageBounds.Top), _
            New Point(e.MarginBounds.Left, e.PageBounds.Bottom))
        e.Graphics.DrawLine( _
            Pens.Gray, _
            New Point(e.MarginBounds.Right, e.PageBounds.Top), _
            New Point(e.MarginBounds.Right, e.PageBounds.Bottom))
        e.Graphics.DrawLine( _
            Pens.Gray, _
            New Point(e.PageBounds.Left, e.MarginBounds.Top), _
            New Point(e.PageBounds.Right, e.MarginBounds.Top))
        e.Graphics.DrawLine( _
            Pens.Gray, _
            New Point(e.PageBounds.Left, e.MarginBounds.Bottom), _
            New Point(e.PageBounds.Right, e.MarginBounds.Bottom))
    End Sub
End Class

''' <summary>
''' Prints a DataGridView as a bordered or ruled table: an optional title, a bold header row and one
''' line per grid row, continued across pages. Column widths and row heights are recomputed for
''' every page in InitializePage.
''' </summary>
Public Class SubreportDataGridViewTable
    Inherits Subreport

    Private m_Table As Windows.Forms.DataGridView
    Private m_PrintableColumns As New List(Of Integer)
    Private m_SelectedColumns As New List(Of Integer)
    Private m_PrintableRows As List(Of Integer)
    Private m_HeaderRowHeight As Integer
    ''' <summary>
    ''' Indexed by grid row. Each entry is the tallest measured cell text plus one, or the header
    ''' height for a row with no printable text.
    ''' </summary>
    Private m_RowHeights As Integer()
    ''' <summary>
    ''' Indexed by grid column, not by selected position. A width of 0 means the column is left out
    ''' of both the header and the rows.
    ''' </summary>
    Private m_ColumnWidths As Integer()
    Private m_TableHeaderOnNewPage As Boolean = True
    Private m_PrintGrid As Boolean = True
    Private m_ScaleToPage As Boolean
    Private m_WrapText As Boolean
    Private m_ColumnWidthFromGrid As Boolean
    Private m_MaxColumnWidth As Integer
    Private m_NextRowIndex As Integer
    Private m_TitlePrinted As Boolean
    ''' <summary>
    ''' The row that last failed to fit. PrintRow uses it to force that row onto the next page
    ''' instead of deferring it forever.
    ''' </summary>
    Private m_DeferredRow As Integer = -1
    ''' <summary>
    ''' Only its measured height is used, as the height of the header row and of rows without text.
    ''' </summary>
    Private m_TestText As String = "ABCyqp$^()\>"
    ''' <summary>
    ''' Both formats are created once and reused. SetStringFormats sets their trimming and flags
    ''' again on each page.
    ''' </summary>
    Private m_WrapStringFormat As New StringFormat()
    Private m_NoWrapStringFormat As New StringFormat()

    Public Property Table() As Windows.Forms.DataGridView
        Get
            Return m_Table
        End Get
        Set(ByVal value As Windows.Forms.DataGridView)
            m_Table = value
        End Set
    End Property

    Public Property PrintableColumns() As List(Of Integer)
        Get
            Return Me.m_PrintableColumns
        End Get
        Set(ByVal value As List(Of Integer))
            Me.m_PrintableColumns = value
        End Set
    End Property

    Public Property SelectedColumns() As List(Of Integer)
        Get
            Return Me.m_SelectedColumns
        End Get
        Set(ByVal value As List(Of Integer))
            Me.m_SelectedColumns = value
        End Set
    End Property

    Public Property TableHeaderOnNewPage() As Boolean
        Get
            Return m_TableHeaderOnNewPage
        End Get
        Set(ByVal value As Boolean)
            m_TableHeaderOnNewPage = value
        End Set
    End Property

    Public Property PrintGrid() As Boolean
        Get
            Return m_PrintGrid
        End Get
        Set(ByVal value As Boolean)
            m_PrintGrid = value
        End Set
    End Property

    Public Property ScaleToPage() As Boolean
        Set(ByVal value As Boolean)
            Me.m_ScaleToPage = value
        End Set
        Get
            Return Me.m_ScaleToPage
        End Get
    End Property

    Public Property WrapText() As Boolean
        Get
            Return Me.m_WrapText
        End Get
        Set(ByVal value As Boolean)
            Me.m_WrapText = value
        End Set
    End Property

    Public Property ColumnWidthFromGrid() As Boolean
        Get
            Return Me.m_ColumnWidthFromGrid
        End Get
        Set(ByVal value As Boolean)
            Me.m_ColumnWidthFromGrid = value
        End Set
    End Property

    Public Property MaxColumnWidth() As Integer
        Get
            Return Me.m_MaxColumnWidth
        End Get
        Set(ByVal value As Integer)
            Me.m_MaxColumnWidth = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves Table as Nothing. It must be assigned before Print, because InitializePage reads its
    ''' columns and rows.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal table As Windows.Forms.DataGridView)
        MyBase.New()
        m_Table = table
    End Sub

    Public Overrides Sub Configure()

    End Sub

    ''' <summary>
    ''' This resets the state for a new print run: rows restart at 0 and the title prints again.
    ''' </summary>
    Public Overrides Sub Initailize()
        m_NextRowIndex = 0
        m_TitlePrinted = False
        m_DeferredRow = -1
        Me.Location = New Point(0, 0)
    End Sub

    ''' <summary>
    ''' When no columns are selected, a single bold line of the title and a notice is printed in
    ''' place of the table. Its result tells whether that line fitted.
    ''' </summary>
    Public Overrides Function Print(ByVal e As System.Drawing.Printing.PrintPageEventArgs) As Boolean
        Me.InitializePage(e)
        If m_SelectedColumns.Count = 0 Then
            Return Me.PrintString(Me.Title & " - no columns selected for printing", Me.Font.Size + 1, FontStyle.Bold, 4, e)
        Else
            Return Me.PrintPage(e)
        End If
    End Function

    ''' <summary>
    ''' The order matters. Widths must be set before heights, because GetRowHeight skips zero-width
    ''' columns and wraps text to each column's width.
    ''' </summary>
    Private Sub InitializePage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Me.PrintableArea = New PrintableArea(e.PageBounds, e.PageSettings.Margins)
        Me.SetPrintableColumns()
        Me.Left = Me.PrintableArea.Left
        ' A LinePosition of -1 starts the table at the top of the printable area. Any other value
        ' continues at that vertical position on the page.
        If Me.Report.LinePosition = -1 Then
            Me.Top = Me.PrintableArea.Top
        Else
            Me.Top = Me.Report.LinePosition
        End If
        Me.SetStringFormats()
        Me.SetColumnWidth(e)
        Me.SetRowHeight(e)
    End Sub

    Private Function PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs) As Boolean

        If Me.Report.PrintPageNumbers Then
            Me.PrintPageNumber(e)
        End If
        If Me.Report.PrintMargins And Me.PrintAction = System.Drawing.Printing.PrintAction.PrintToPreview Then
            PrintMarginBounds(e)
        End If

        ' The title prints only once per run, on the first page of this table with room for it.
        ' The header prints while m_NextRowIndex is 0, and on later pages only when
        ' TableHeaderOnNewPage is set. A False return means the page is full and e.HasMorePages is
        ' already set.
        If (Not m_TitlePrinted AndAlso Not Me.PrintString(Title, Me.Font.Size + 1, FontStyle.Bold, 2, e)) Then
            Return False
        End If
        m_TitlePrinted = True
        If ((m_NextRowIndex = 0 Or (m_NextRowIndex > 0 And Me.m_TableHeaderOnNewPage)) AndAlso Not Me.PrintTableHeader(e)) Then
            Return False
        End If

        Return Me.PrintTable(e)
    End Function

    ''' <summary>
    ''' Fills the list with every grid column only when it is empty, so running this on every page
    ''' does not add duplicates. The widths below are driven by SelectedColumns.
    ''' </summary>
    Private Sub SetPrintableColumns()
        If Me.m_PrintableColumns.Count = 0 Then
            For col As Integer = 0 To m_Table.Columns.Count - 1
                Me.m_PrintableColumns.Add(col)
            Next
        End If
    End Sub

    Private Sub SetStringFormats()
        Me.m_WrapStringFormat.Trimming = StringTrimming.Word
        Me.m_NoWrapStringFormat.Trimming = StringTrimming.EllipsisPath
        Me.m_NoWrapStringFormat.FormatFlags = StringFormatFlags.NoWrap
    End Sub

    ''' <summary>
    ''' Either copies the on-screen column widths or measures the text. Scaling to the page then
    ''' applies to both results.
    ''' </summary>
    Private Sub SetColumnWidth(ByVal e As Drawing.Printing.PrintPageEventArgs)
        If Me.m_ColumnWidthFromGrid Then
            SetColumnWidthFromGrid(e)
        Else
            ' The measured width is capped at MaxColumnWidth. With the default of 0, every column
            ' gets width 0 and nothing of the table is drawn.
            SetColumnWidthToText(e, Me.m_MaxColumnWidth)
        End If
        If Me.m_ScaleToPage Then
            Me.ShrinkWidthToPage()
        End If
    End Sub

    ''' <summary>
    ''' Splits the printable width evenly among the selected columns, for example 600 pixels over 4
    ''' columns gives 150 each. SelectedColumns must not be empty.
    ''' </summary>
    Private Sub SetFixedColumnWidthToFillPage()
        ReDim m_ColumnWidths(m_Table.Columns.Count - 1)
        Dim CellWidth As Integer = Me.PrintableArea.Width \ Me.m_SelectedColumns.Count
        For col As Integer = 0 To m_Table.Columns.Count - 1
            If Me.m_SelectedColumns.Contains(col) Then
                m_ColumnWidths(col) = CellWidth
            Else
                m_ColumnWidths(col) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gives every selected column the same given width and every other column 0.
    ''' </summary>
    Private Sub SetFixedColumnWidth(ByVal width As Integer)
        ReDim m_ColumnWidths(m_Table.Columns.Count - 1)
        For col As Integer = 0 To m_Table.Columns.Count - 1
            If Me.m_SelectedColumns.Contains(col) Then
                m_ColumnWidths(col) = width
            Else
                m_ColumnWidths(col) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same as the overload with a maximum, but with no cap on the measured width.
    ''' </summary>
    Private Sub SetColumnWidthToText(ByVal e As Drawing.Printing.PrintPageEventArgs)
        ReDim m_ColumnWidths(m_Table.Columns.Count - 1)
        For col As Integer = 0 To m_Table.Columns.Count - 1
            If Me.m_SelectedColumns.Contains(col) Then
                m_ColumnWidths(col) = Me.GetColumnWidth(col, e)
            Else
                Me.m_ColumnWidths(col) = 0
            End If
        Next
    End Sub

    Private Sub SetColumnWidthToText(ByVal e As Drawing.Printing.PrintPageEventArgs, ByVal maximum As Integer)
        ReDim m_ColumnWidths(m_Table.Columns.Count - 1)
        For col As Integer = 0 To m_Table.Columns.Count - 1
            If Me.m_SelectedColumns.Contains(col) Then
                Me.m_ColumnWidths(col) = Math.Min( _
                    Me.GetColumnWidth(col, e), maximum)
            Else
                Me.m_ColumnWidths(col) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Uses each DataGridViewColumn.Width as displayed in the grid, with no measuring.
    ''' </summary>
    Private Sub SetColumnWidthFromGrid(ByVal e As Drawing.Printing.PrintPageEventArgs)
        ReDim m_ColumnWidths(m_Table.Columns.Count - 1)
        For col As Integer = 0 To m_Table.Columns.Count - 1
            If Me.m_SelectedColumns.Contains(col) Then
                m_ColumnWidths(col) = m_Table.Columns(col).Width
            Else
                Me.m_ColumnWidths(col) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Width is the widest of the bold header text and every non-empty cell text in the table font,
    ''' plus one pixel.
    ''' </summary>
    Private Function GetColumnWidth(ByVal col As Integer, ByVal e As Drawing.Printing.PrintPageEventArgs) As Integer

        If Not Me.m_SelectedColumns.Contains(col) Then
            ' Nothing converts to 0 for an Integer result, so an unselected column gets zero
            ' width.
            Return Nothing
        End If

        Dim cell As DataGridViewCell
        Using font As New Font( _
                Me.m_Table.Font.Name, Me.m_Table.Font.Size, FontStyle.Bold)
            Dim width As Integer = CInt(e.Graphics.MeasureString(Me.m_Table.Columns(col).HeaderText, font).Width)
            For row As Integer = 0 To Me.m_Table.RowCount - 1
                cell = Me.m_Table.Rows(row).Cells(col)
                Dim text As String = GetCellValueToPrint(cell)
                If Not cell Is Nothing AndAlso Not String.IsNullOrEmpty(text) Then
                    width = Math.Max( _
                        width, e.Graphics.MeasureString(text, Me.m_Table.Font).Width)
                End If
            Next
            ' A column with no measurable header or cell text stays at 0 and is therefore hidden.
            Return CInt(IIf(width > 0, width + 1, 0))
        End Using
    End Function

    ''' <summary>
    ''' The header row height is one line of the table font. Every row's height is then measured
    ''' against the widths already computed.
    ''' </summary>
    Private Sub SetRowHeight(ByVal e As Drawing.Printing.PrintPageEventArgs)
        Me.m_HeaderRowHeight = e.Graphics.MeasureString( _
            Me.m_TestText, Me.m_Table.Font).Height
        SetRowHeightToText(e)
    End Sub

    Private Sub SetRowHeightToText(ByVal e As Drawing.Printing.PrintPageEventArgs)
        ReDim m_RowHeights(m_Table.RowCount - 1)
        For row As Integer = 0 To m_Table.RowCount - 1
            Me.m_RowHeights(row) = Me.GetRowHeight(row, e)
        Next
    End Sub

    ''' <summary>
    ''' Takes the tallest cell text in the row, counting only columns with a width above 0, and
    ''' rounds it up.
    ''' </summary>
    Private Function GetRowHeight(ByVal row As Integer, ByVal e As Drawing.Printing.PrintPageEventArgs) As Integer
        Dim cell As DataGridViewCell
        Dim height As Integer = 0
        For col As Integer = 0 To m_Table.Columns.Count - 1
            cell = Me.m_Table.Rows(row).Cells(col)
            If Not cell Is Nothing AndAlso Me.m_ColumnWidths(col) > 0 Then
                Dim text As String = GetCellValueToPrint(cell)
                If Not String.IsNullOrEmpty(text) Then
                    If Me.m_WrapText Then
                        ' A layout height of 0 leaves the height unbounded, so the result is the
                        ' height of the text wrapped to the column width.
                        height = Math.Max( _
                            height, Math.Ceiling( _
                                e.Graphics.MeasureString( _
                                    text, Me.m_Table.Font, _
                                    New SizeF(Me.m_ColumnWidths(col), 0)).Height))
                    Else
                        height = Math.Max(height, Math.Ceiling(e.Graphics.MeasureString(text, Me.m_Table.Font).Height))
                    End If
                End If
            End If
        Next
        ' Adds one pixel to a measured height. A row whose visible cells are all empty falls back
        ' to m_HeaderRowHeight rather than 0.
        Return CInt(IIf(height > 0, height + 1, Me.m_HeaderRowHeight))
    End Function

    ''' <summary>
    ''' When the columns together are wider than the printable area, every width is scaled by the
    ''' same ratio. For example, 300+200+100 = 600 on a 480-wide area gives a ratio of 0.8 and
    ''' widths 240, 160 and 80. Flooring can leave the total a few pixels short.
    ''' </summary>
    Private Sub ShrinkWidthToPage()
        Dim width As Integer
        For i As Integer = 0 To Me.m_ColumnWidths.Length - 1
            width += Me.m_ColumnWidths(i)
        Next i
        If width > Me.PrintableArea.Width Then
            Dim ratio As Double = Me.PrintableArea.Width / width
            For i As Integer = 0 To Me.m_ColumnWidths.Length - 1
                Dim d As Double = Me.m_ColumnWidths(i)
                d *= ratio
                Me.m_ColumnWidths(i) = CInt(Math.Floor(d))
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Draws one line of text at the left edge of the printable area in a derived font of the given
    ''' size and style. It then moves Top down by the text height plus space.
    ''' </summary>
    Private Function PrintString(ByVal text As String, ByVal fontSize As Integer, ByVal fontStyle As FontStyle, ByVal space As Integer, ByVal e As Drawing.Printing.PrintPageEventArgs) As Boolean
        Dim BoundingRectangle As New Rectangle
        Using font As New Font( _
            Me.Font.FontFamily, fontSize, fontStyle, Me.Font.Unit)
            BoundingRectangle.Height = CInt(e.Graphics.MeasureString(text, font).Height + 1)
            BoundingRectangle.Width = CInt(e.Graphics.MeasureString(text, font).Width + 1)
            ' Nothing is drawn and Top is left unchanged when the text does not fit, so the same
            ' call can be repeated on the next page.
            If Me.Location.Y + BoundingRectangle.Height > Me.PrintableArea.Bottom Then
                e.HasMorePages = True
                Return False
            End If
            Me.Left = Me.PrintableArea.Left
            BoundingRectangle.Location = Me.Location


            If Me.m_WrapText Then
                e.Graphics.DrawString(text, font, Brushes.Black, BoundingRectangle, m_WrapStringFormat)
            Else
                e.Graphics.DrawString(text, font, Brushes.Black, BoundingRectangle, m_NoWrapStringFormat)
            End If


            ' For example, a 20-pixel title with space 2 moves the next content 22 pixels down.
            Me.Top = Me.Top + BoundingRectangle.Height + space
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Draws one cell per visible column in the bold table font. Left advances by each column's
    ''' width and Top advances by the header height at the end.
    ''' </summary>
    Private Function PrintTableHeader(ByVal e As Drawing.Printing.PrintPageEventArgs) As Boolean
        Dim BoundingRectangle As New Rectangle()

        If Me.Top + Me.m_HeaderRowHeight > Me.PrintableArea.Bottom Then
            e.HasMorePages = True
            Return False
        End If
        Me.Left = Me.PrintableArea.Left
        BoundingRectangle.Height = Me.m_HeaderRowHeight
        For col As Integer = 0 To Me.m_Table.Columns.Count - 1
            If Me.m_ColumnWidths(col) > 0 Then
                BoundingRectangle.Width = Me.m_ColumnWidths(col)

                BoundingRectangle.Location = Me.Location
                ' With grid printing each header cell gets a full border. Without it, only top and
                ' bottom rules are drawn.
                If Me.m_PrintGrid Then
                    e.Graphics.DrawRectangle(Pens.Black, BoundingRectangle)
                Else
                    e.Graphics.DrawLine(Pens.Black, New Point(BoundingRectangle.X, BoundingRectangle.Y), New Point(BoundingRectangle.X + BoundingRectangle.Width, BoundingRectangle.Y))
                    e.Graphics.DrawLine(Pens.Black, New Point(BoundingRectangle.X, BoundingRectangle.Y + BoundingRectangle.Height), New Point(BoundingRectangle.X + BoundingRectangle.Width, BoundingRectangle.Y + BoundingRectangle.Height))
                End If
                Using font As New Font( _
                        Me.m_Table.Font.Name, Me.m_Table.Font.Size, FontStyle.Bold)
                    Dim text As String = Me.m_Table.Columns(col).HeaderText
                    ' With the grid, header text is centered both ways. Without it, header text is
                    ' only centered vertically and starts at the cell's left edge.
                    Dim textRect As Rectangle = DirectCast(
                            IIf(Me.m_PrintGrid, Me.GetCentered(BoundingRectangle, text, font, e), Me.GetCenteredVerticaly(BoundingRectangle, text, font, e)), Rectangle)
                    e.Graphics.DrawString(text, font, Brushes.Black, textRect, m_NoWrapStringFormat)
                    Me.Left = Me.Left + BoundingRectangle.Width
                End Using
            End If
        Next col
        ' Top advances even when no column is visible, because the height was set before the loop.
        Me.Top = Me.Top + BoundingRectangle.Height
        Return True

    End Function

    ''' <summary>
    ''' Continues from m_NextRowIndex, so each page resumes with the first row not yet drawn. It
    ''' returns False as soon as a row is deferred to a later page.
    ''' </summary>
    Private Function PrintTable(ByVal e As Drawing.Printing.PrintPageEventArgs) As Boolean
        For row As Integer = Me.m_NextRowIndex To Me.m_Table.RowCount - 1
            If Not Me.PrintRow(row, e) Then
                Return False
            End If
        Next row
        ' Leaves an empty band of one header height below the finished table before whatever
        ' prints next.
        Me.Top = Me.Top + Me.m_HeaderRowHeight
        Return True
    End Function

    ''' <summary>
    ''' When the row first does not fit, nothing is drawn, m_NextRowIndex stays on this row, and the
    ''' next Print call starts with it. If it again does not fit there, it is drawn cut to the space
    ''' left. Only a row that is drawn moves m_NextRowIndex on.
    ''' </summary>
    Private Function PrintRow(ByVal row As Integer, ByVal e As Drawing.Printing.PrintPageEventArgs) As Boolean
        Dim BoundingRectangle As Rectangle
        If Me.Top + Me.m_RowHeights(row) > Me.PrintableArea.Bottom AndAlso Me.m_DeferredRow <> row Then
            Me.m_DeferredRow = row
            e.HasMorePages = True
            Return False
        End If
        Me.Left = Me.PrintableArea.Left
        ' Normally the full row height. For a forced row it is cut to the space left, for example
        ' a 30-pixel row with 20 pixels left is drawn 20 high.
        BoundingRectangle.Height = Math.Min(Me.m_RowHeights(row), Me.PrintableArea.Bottom - Me.Top)
        ' Any exception while drawing the cells ends the loop early. Top and m_NextRowIndex are
        ' still advanced below, so the row counts as printed.
        Try
            Dim cell As DataGridViewCell
            For col As Integer = 0 To Me.m_Table.Columns.Count - 1
                If Me.m_ColumnWidths(col) > 0 Then
                    BoundingRectangle.Width = Me.m_ColumnWidths(col)
                    BoundingRectangle.Location = Me.Location
                    If Me.m_PrintGrid Then
                        e.Graphics.DrawRectangle(Pens.Black, BoundingRectangle)
                    End If
                    cell = Me.m_Table.Rows(row).Cells(col)
                    If Not cell Is Nothing Then
                        Dim text As String = GetCellValueToPrint(cell)
                        If Not String.IsNullOrEmpty(text) Then
                            Dim textRect As Rectangle = Me.GetCenteredVerticaly(BoundingRectangle, text, Me.m_Table.Font, e)
                            If Me.m_WrapText Then
                                e.Graphics.DrawString(text, Me.m_Table.Font, Brushes.Black, textRect, Me.m_WrapStringFormat)
                            Else
                                e.Graphics.DrawString(text, Me.m_Table.Font, Brushes.Black, textRect, Me.m_NoWrapStringFormat)
                            End If
                        End If
                    End If
                    Me.Left = Me.Left + BoundingRectangle.Width
                End If
            Next col
        Catch ex As Exception

        End Try
        ' Top moves by the possibly cut height, so the next row starts right after what was drawn.
        Me.Top = Me.Top + BoundingRectangle.Height
        Me.m_NextRowIndex += 1
        Return True
    End Function

    ''' <summary>
    ''' Narrows the rectangle to the text width plus one and centers it. For example, a cell at X
    ''' 100 with width 80 and text 50 wide gives width 51 and X = 100 + 29 \ 2 = 114.
    ''' </summary>
    Private Function GetCenteredHorizontaly(ByVal cell As Rectangle, ByVal text As String, ByVal font As Font, ByVal e As System.Drawing.Printing.PrintPageEventArgs) As Rectangle
        Dim r As Rectangle = cell
        r.Width = CInt(Math.Min(cell.Width, e.Graphics.MeasureString(text, font).Width + 1))
        r.X = cell.X + (cell.Width - r.Width) \ 2
        Return r
    End Function

    ''' <summary>
    ''' Keeps the cell width and shrinks the height to the text height, wrapped to the cell width
    ''' when WrapText is set. The result is centered in the cell and never taller than the cell.
    ''' </summary>
    Private Function GetCenteredVerticaly(ByVal cell As Rectangle, ByVal text As String, ByVal font As Font, ByVal e As System.Drawing.Printing.PrintPageEventArgs) As Rectangle
        Dim r As Rectangle = cell
        If Me.m_WrapText Then
            r.Height = CInt(Math.Min(cell.Height, e.Graphics.MeasureString(text, font, New SizeF(cell.Width, 0)).Height + 1))
        Else
            r.Height = CInt(Math.Min(cell.Height, e.Graphics.MeasureString(text, font).Height + 1))
        End If
        r.Y = cell.Y + (cell.Height - r.Height) \ 2
        Return r
    End Function

    ''' <summary>
    ''' Combines the horizontal and vertical centering, measuring width on one line and height
    ''' wrapped when WrapText is set.
    ''' </summary>
    Private Function GetCentered(ByVal cell As Rectangle, ByVal text As String, ByVal font As Font, ByVal e As System.Drawing.Printing.PrintPageEventArgs) As Rectangle
        Dim r As Rectangle = cell
        r.Width = CInt(Math.Min(cell.Width, e.Graphics.MeasureString(text, font).Width + 1))
        If Me.m_WrapText Then
            r.Height = CInt(Math.Min(cell.Height, e.Graphics.MeasureString(text, font, New SizeF(cell.Width, 0)).Height + 1))
        Else
            r.Height = CInt(Math.Min(cell.Height, e.Graphics.MeasureString(text, font).Height + 1))
        End If
        r.X = cell.X + (cell.Width - r.Width) \ 2
        r.Y = cell.Y + (cell.Height - r.Height) \ 2
        Return r
    End Function

    ''' <summary>
    ''' Empty value prints as an empty string and Boolean values print as YES or NO. Everything else
    ''' uses the value's own ToString.
    ''' </summary>
    Private Function GetCellValueToPrint(ByVal cell As DataGridViewCell) As String
        If cell.Value Is Nothing Then
            Return String.Empty
        ElseIf TypeOf cell.Value Is Boolean Then
            Return CType(IIf(CBool(cell.Value), "YES", "NO"), String)
        Else
            Return cell.Value.ToString()
        End If
    End Function

End Class

''' <summary>
''' ListView section that takes a ListView but keeps no other state. Its Configure and Initailize do
''' nothing.
''' </summary>
Public Class SubreportListViewTable
    Inherits Subreport

    Private m_Table As Windows.Forms.ListView

    Public Sub New(ByVal table As Windows.Forms.ListView)
        MyBase.New()
        m_Table = table
    End Sub

    Public Overrides Sub Configure()

    End Sub

    Public Overrides Sub Initailize()

    End Sub

    ''' <summary>
    ''' Draws nothing and reports the section as finished at once.
    ''' </summary>
    Public Overrides Function Print(ByVal e As System.Drawing.Printing.PrintPageEventArgs) As Boolean
        Return True
    End Function

End Class

End Namespace
