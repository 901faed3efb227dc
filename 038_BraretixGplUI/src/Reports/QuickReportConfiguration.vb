' Prints a single subreport as a quick report, configured from the user's saved application
' settings. Print runs its steps in a fixed order: table options are loaded first because column
' selection reads them, then page margins, then report-level options and subreport membership,
' then the grid table options, and only then does the report print. Report and Subreport must both
' be set beforehand, and the subreport is treated as a SubreportDataGridViewTable for the table
' options. The PrintDocument property reads and writes through the current Report.
Namespace Reports
Public Class QuickReportConfiguration
    Private m_Report As Report
    Private m_Subreport As Subreport
    Private m_SelectedTableOptions As SelectedTableOptions

    Public Property Report() As Report
        Get
            Return m_Report
        End Get
        Set(ByVal value As Report)
            m_Report = value
        End Set
    End Property

    Public Property PrintDocument() As System.Drawing.Printing.PrintDocument
        Get
            Return m_Report.PrintDocument
        End Get
        Set(ByVal value As System.Drawing.Printing.PrintDocument)
            m_Report.PrintDocument = value
        End Set
    End Property

    Public Property Subreport() As Subreport
        Get
            Return m_Subreport
        End Get
        Set(ByVal value As Subreport)
            m_Subreport = value
        End Set
    End Property

    Public Sub Print()
        LoadTableOptions()
        LoadMargins()
        SetReportOptions()
        SetTableOptions()
        m_Report.PrintReport()
    End Sub

    ''' <summary>
    ''' Builds options from the current subreport's tables, then marks which columns are selected
    ''' using the stored ReportTableOptions setting.
    ''' </summary>
    Private Sub LoadTableOptions()
        m_SelectedTableOptions = New SelectedTableOptions
        m_SelectedTableOptions = SelectedTableOptions.FromSingleSubreport(m_Subreport)
        m_SelectedTableOptions.LoadSelectedFromSettings(My.Settings.ReportTableOptions)
    End Sub

    Private Sub LoadMargins()
        ' An empty setting leaves the print document's existing margins in place. Otherwise the
        ' value holds four pipe-separated integers in the Margins constructor order left, right,
        ' top, bottom, in hundredths of an inch; for example "50|50|100|100" gives half-inch side
        ' margins and one-inch top and bottom margins.
        If Not String.IsNullOrEmpty(My.Settings.ReportMargins) Then
            Dim margins() As String = My.Settings.ReportMargins.Split("|"c)
            Dim pagesetupMergins As New System.Drawing.Printing.Margins(Integer.Parse(margins(0)), Integer.Parse(margins(1)), Integer.Parse(margins(2)), Integer.Parse(margins(3)))
            m_Report.PrintDocument.DefaultPageSettings.Margins = pagesetupMergins
        End If
    End Sub

    Private Sub SetTableOptions()
        ' Each line casts directly, so a subreport of another type throws InvalidCastException
        ' here.
        CType(m_Subreport, SubreportDataGridViewTable).PrintGrid = My.Settings.ReportPrintGrid
        CType(m_Subreport, SubreportDataGridViewTable).TableHeaderOnNewPage = My.Settings.ReportRepeatHeader
        CType(m_Subreport, SubreportDataGridViewTable).ScaleToPage = My.Settings.ReportScale
        CType(m_Subreport, SubreportDataGridViewTable).ColumnWidthFromGrid = My.Settings.ReportColumnWidthFromGrid
        CType(m_Subreport, SubreportDataGridViewTable).MaxColumnWidth = My.Settings.ReportMaxColumnWidth
        CType(m_Subreport, SubreportDataGridViewTable).WrapText = My.Settings.ReportWrapText
    End Sub

    Private Sub SetReportOptions()
        SetSelectedSubreports()
        SetSelectedColumns()

        ' Clears project-related output and turns off date, margin and property printing; only
        ' start-on-new-page and page numbers follow the settings.
        m_Report.Project = Nothing
        m_Report.StartOnNewPage = My.Settings.ReportStartOnNewPage
        m_Report.PrintPageNumbers = My.Settings.ReportPrintPageNumbers
        m_Report.PrintDate = False
        m_Report.PrintTitle = String.Empty
        m_Report.PrintDeviceName = String.Empty
        m_Report.PrintMargins = False
        m_Report.PrintProjectProperties = False
    End Sub

    Private Sub SetSelectedSubreports()
        ' The report prints only this subreport, replacing any it already held.
        m_Report.Subreports.Clear()
        m_Report.Subreports.Add(m_Subreport)
    End Sub

    Private Sub SetSelectedColumns()
        Dim m_Subreporta As SubreportDataGridViewTable = New SubreportDataGridViewTable
        If TypeOf m_Subreport Is SubreportDataGridViewTable Then
            m_Subreporta = CType(m_Subreport, SubreportDataGridViewTable)
        End If
        Dim selectedColumnIndices As New List(Of Integer)
        Dim tableOptions As New SelectedTableOptions.Table
        ' Only the first table's options are used, and indices are added in that table's column
        ' order.
        tableOptions = m_SelectedTableOptions.GetTable(0)
        For i As Integer = 0 To tableOptions.Columns.Count - 1
            If tableOptions.GetColumn(i).IsSelected Then
                ' Matching is by header text: selected columns "Size" then "Name", in a grid where
                ' Name has index 0 and Size index 2, produce the list {2, 0}. A name with no
                ' matching header adds -1.
                selectedColumnIndices.Add(GetColumnIndexFromHeaderText(tableOptions.Columns(i).Name, m_Subreporta))
            End If
        Next
        m_Subreporta.SelectedColumns = selectedColumnIndices
    End Sub

    Private Function GetColumnIndexFromHeaderText(ByVal text As String, ByVal subreport As SubreportDataGridViewTable) As Integer

        ' Returns the first column whose header matches the text exactly, or -1 when none does.
        For Each column As DataGridViewColumn In subreport.Table.Columns
            If column.HeaderText = text Then
                Return column.Index
            End If
        Next
        Return -1
    End Function


End Class
End Namespace
