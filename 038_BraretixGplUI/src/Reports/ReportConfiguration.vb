' A Windows Forms dialog lets the user choose which subreports (tables) and which of their columns
' go into a report, and set title, date, page-number, grid and column-width options. On load,
' selection state is built from the subreport list and overlaid with saved settings, then the
' checkbox states are restored from settings. The check-list handlers keep the shared
' SelectedTableOptions current. Each action button calls SetReportOptions and then SetTableOptions
' before it hands off to the Report, and closing the form writes everything back to settings. The
' caller must assign Report, Project and Subreports before the form loads.
Imports Braretix.Gpl.Model
Imports Braretix.Network.Win
Imports Braretix.Shared.Collections

Namespace Reports
Public Class ReportConfiguration

  Private m_Report As Report
  Private m_Project As Project
  ''' <summary>
  ''' Selection flags per table and per column, shared by the check-list handlers,
  ''' SetSelectedColumns and SaveSettings; LoadTableOptions replaces it on each call.
  ''' </summary>
  Private m_SelectedTableOptions As SelectedTableOptions
  ''' <summary>
  ''' Starts as an empty list so that loading works even if the caller never assigns Subreports.
  ''' </summary>
  Private m_Subreports As PowerList(Of Subreport) = New PowerList(Of Subreport)
  ''' <summary>
  ''' Read only during Load, where it swaps the print and preview buttons for the save button.
  ''' </summary>
  Private m_IsFromPrintProject As Boolean = False

#Region "Properties"
  Public Property Report() As Report
    Get
      Return m_Report
    End Get
    Set(ByVal value As Report)
      m_Report = value
    End Set
  End Property

  Public Property IsFromPrintProject() As Boolean
    Get
      Return m_IsFromPrintProject
    End Get
    Set(ByVal value As Boolean)
      m_IsFromPrintProject = value
    End Set
  End Property

  ''' <summary>
  ''' Passes straight through to the report, so Report must be assigned before this property is read
  ''' or set.
  ''' </summary>
  Public Property PrintDocument() As System.Drawing.Printing.PrintDocument
    Get
      Return m_Report.PrintDocument
    End Get
    Set(ByVal value As System.Drawing.Printing.PrintDocument)
      m_Report.PrintDocument = value
    End Set
  End Property

  Public Property Project() As Project
    Get
      Return m_Project
    End Get
    Set(ByVal value As Project)
      m_Project = value
    End Set
  End Property

  Public Property Subreports() As PowerList(Of Subreport)
    Get
      Return m_Subreports
    End Get
    Set(ByVal value As PowerList(Of Subreport))
      m_Subreports = value
    End Set
  End Property

#End Region

#Region "Handles"
  ''' <summary>
  ''' Order matters: LoadSubreports reads the table options built just before it, and
  ''' SelectScreenOptions runs after LoadSettings so that enabled states match the restored
  ''' checkboxes.
  ''' </summary>
  Private Sub ReportConfiguration_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
    LoadTableOptions()
    LoadSubreports()
    Me.LoadColumns(0)

    LoadSettings()

    SelectScreenOptions()

    If m_IsFromPrintProject Then
      btnSaveOptions.Enabled = True
      btnSaveOptions.Visible = True

      btnPrint.Enabled = False
      btnPrint.Visible = False

      btnPreview.Enabled = False
      btnPreview.Visible = False
    End If
  End Sub

  ''' <summary>
  ''' Runs on every close, including Cancel, so the last checkbox and selection states are always
  ''' persisted.
  ''' </summary>
  Private Sub ReportConfiguration_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
    SaveSettings()
  End Sub

#End Region

#Region "Methods"
  ''' <summary>
  ''' The For Each casts every element to SubreportDataGridViewTable and applies the same grid
  ''' options to all subreports, checked or not; WrapText is forced on.
  ''' </summary>
  Private Sub SetTableOptions()
    For Each subreport As SubreportDataGridViewTable In m_Subreports
      subreport.PrintGrid = chkPrintGrid.Checked
      subreport.TableHeaderOnNewPage = chkHeaderOnNewPage.Checked
      subreport.ScaleToPage = chkScale.Checked
      subreport.ColumnWidthFromGrid = optWidthFromGrid.Checked
      subreport.MaxColumnWidth = CInt(txtMaxWidth.Text)
      subreport.WrapText = True
    Next
  End Sub

  ''' <summary>
  ''' Subreport and column selections are copied first, then the checkbox values; with the title box
  ''' checked and holding "Inventory", PrintTitle becomes "Inventory", otherwise it is empty.
  ''' </summary>
  Private Sub SetReportOptions()
    SetSelectedSubreports()
    SetSelectedColumns()

    m_Report.Project = m_Project
    m_Report.StartOnNewPage = chkStartOnNewPage.Checked
    m_Report.PrintPageNumbers = chkPrintPageNumbers.Checked
    m_Report.PrintDate = chkPrintDate.Checked
    m_Report.PrintTitle = IIf(chkPrintTitle.Checked, txtTitle.Text, String.Empty)
    ' When the device name is printed, this needs m_Project.DevicePlatform.Device. The Print, Preview
    ' and Page Setup handlers check DevicePlatform first.
    m_Report.PrintDeviceName = If(chkPrintDeviceName.Checked, m_Project.DevicePlatform.Device.Path, String.Empty)
    ' Margins are never printed, whatever the settings hold.
    m_Report.PrintMargins = False
    m_Report.PrintProjectProperties = chkPrintProjectProperties.Checked
  End Sub

  ''' <summary>
  ''' Lets a caller push the saved settings into the report without the user interacting: it
  ''' rebuilds the options, fills the list, restores the checkboxes and then applies everything.
  ''' </summary>
  Public Sub SetOptions()
    LoadTableOptions()
    LoadSubreports()
    LoadSettings()

    SetReportOptions()
    SetTableOptions()
  End Sub

  ''' <summary>
  ''' Rebuilds the report's subreport list from the checked items, keeping list order.
  ''' </summary>
  Private Sub SetSelectedSubreports()
    m_Report.Subreports.Clear()

    For i As Integer = 0 To clbSubreports.Items.Count - 1
      If clbSubreports.GetItemChecked(i) Then
        m_Report.Subreports.Add(CType(clbSubreports.Items(i), Subreport))
      End If
    Next
  End Sub

  ''' <summary>
  ''' Pairs subreport i with the i-th entry of the table options, which relies on FromSubreports
  ''' keeping the subreport order; for selected columns "Name" and "Type" with headers at grid
  ''' indexes 0 and 2, SelectedColumns becomes {0, 2}.
  ''' </summary>
  Private Sub SetSelectedColumns()
    Dim subreport As New SubreportDataGridViewTable
    For i As Integer = 0 To m_Subreports.Count - 1
      If TypeOf m_Subreports(i) Is SubreportDataGridViewTable Then
        subreport = CType(m_Subreports(i), SubreportDataGridViewTable)
      End If

      Dim selectedColumns As New List(Of Integer)
      Dim item As New SelectedTableOptions.Table
      item = m_SelectedTableOptions.GetTable(i)
      For c As Integer = 0 To item.Columns.Count - 1
        If item.GetColumn(c).IsSelected Then
          selectedColumns.Add(GetColumnIndexFromHeaderText(item.Columns(c).Name, subreport))
        End If
      Next
      subreport.SelectedColumns = selectedColumns
    Next
  End Sub

  ''' <summary>
  ''' Returns the grid index of the first column whose header text equals the given name, or -1 when
  ''' none does.
  ''' </summary>
  Private Function GetColumnIndexFromHeaderText(ByVal header As String, ByVal subreport As SubreportDataGridViewTable) As Integer
    For Each column As DataGridViewColumn In subreport.Table.Columns
      If column.HeaderText = header Then
        Return column.Index
      End If
    Next
    Return -1
  End Function

  ''' <summary>
  ''' Builds one entry per subreport, then overlays the selection flags saved in settings.
  ''' </summary>
  Private Sub LoadTableOptions()
    m_SelectedTableOptions = New SelectedTableOptions
    m_SelectedTableOptions = SelectedTableOptions.FromSubreports(m_Subreports)
    m_SelectedTableOptions.LoadSelectedFromSettings(My.Settings.ReportTableOptions)
  End Sub

  ''' <summary>
  ''' The subreport objects themselves become the list items, checked by the saved flag found by
  ''' title; selecting index 0 shows the first table's columns.
  ''' </summary>
  Private Sub LoadSubreports()
    Dim tableOption As SelectedTableOptions.Table

    For i As Integer = 0 To m_Subreports.Count - 1
      tableOption = m_SelectedTableOptions.GetTable(m_Subreports(i).Title)
      clbSubreports.Items.Add(m_Subreports(i), tableOption.IsSelected)
    Next

    If clbSubreports.Items.Count > 0 Then
      clbSubreports.SelectedIndex = 0
    End If
  End Sub

  ''' <summary>
  ''' Only printable columns are listed, so a list position can differ from the grid index: with
  ''' PrintableColumns {0, 2, 3}, list item 1 is grid column 2.
  ''' </summary>
  Private Sub LoadColumns(ByVal tableIndex As String)
    Dim subreport As New SubreportDataGridViewTable
    If m_Subreports.Count >= tableIndex + 1 AndAlso m_Subreports(CInt(tableIndex)) IsNot Nothing AndAlso TypeOf m_Subreports(CInt(tableIndex)) Is SubreportDataGridViewTable Then
      subreport = CType(m_Subreports(CInt(tableIndex)), SubreportDataGridViewTable)

      gbSelectedColumns.Text = String.Format("Selected {0} Columns", subreport.Title)
      clbColumns.Items.Clear()

      Dim tableOption As SelectedTableOptions.Column
      For i As Integer = 0 To subreport.Table.Columns.Count - 1
        If subreport.PrintableColumns.Contains(i) Then
          tableOption = m_SelectedTableOptions.GetTable(subreport.Title).GetColumn(subreport.Table.Columns(i).HeaderText)
          clbColumns.Items.Add(subreport.Table.Columns(i).HeaderText, tableOption.IsSelected)
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' The two width options form a pair, so auto-adjust is set as the inverse of width-from-grid.
  ''' </summary>
  Private Sub LoadSettings()
    chkPrintTitle.Checked = My.Settings.ReportPrintTitle
    chkPrintProjectProperties.Checked = My.Settings.ReportPrintProjectProperties
    chkPrintDate.Checked = My.Settings.ReportPrintDate
    chkPrintDeviceName.Checked = My.Settings.ReportPrintDeviceName
    chkPrintPageNumbers.Checked = My.Settings.ReportPrintPageNumbers
    chkStartOnNewPage.Checked = My.Settings.ReportStartOnNewPage
    chkPrintGrid.Checked = My.Settings.ReportPrintGrid
    chkHeaderOnNewPage.Checked = My.Settings.ReportRepeatHeader
    chkScale.Checked = My.Settings.ReportScale
    optWidthFromGrid.Checked = My.Settings.ReportColumnWidthFromGrid
    optAutoAdjust.Checked = Not optWidthFromGrid.Checked
    txtMaxWidth.Text = My.Settings.ReportMaxColumnWidth

    LoadMargins()
  End Sub

  ''' <summary>
  ''' Settings hold "left|right|top|bottom", so "100|100|50|50" becomes Margins(100, 100, 50, 50);
  ''' an empty setting leaves the document's margins as they are.
  ''' </summary>
  Private Sub LoadMargins()
    If Not String.IsNullOrEmpty(My.Settings.ReportMargins) Then
      Dim margins As String()
      margins = My.Settings.ReportMargins.Split("|"c)

      Dim _margins As New System.Drawing.Printing.Margins(Int32.Parse(margins(0)), Int32.Parse(margins(1)), Int32.Parse(margins(2)), Int32.Parse(margins(3)))

      m_Report.PrintDocument.DefaultPageSettings.Margins = _margins
    End If
  End Sub

  Private Sub SaveSettings()
    'report settings
    My.Settings.ReportPrintTitle = chkPrintTitle.Checked
    My.Settings.ReportPrintProjectProperties = chkPrintProjectProperties.Checked
    My.Settings.ReportPrintDate = chkPrintDate.Checked
    My.Settings.ReportPrintDeviceName = chkPrintDeviceName.Checked
    My.Settings.ReportPrintPageNumbers = chkPrintPageNumbers.Checked
    My.Settings.ReportStartOnNewPage = chkStartOnNewPage.Checked

    'grid settings
    My.Settings.ReportPrintGrid = chkPrintGrid.Checked
    My.Settings.ReportRepeatHeader = chkHeaderOnNewPage.Checked
    My.Settings.ReportScale = chkScale.Checked
    My.Settings.ReportColumnWidthFromGrid = optWidthFromGrid.Checked
    ' Only numeric text is stored, so the last valid width survives invalid input.
    If IsNumeric(txtMaxWidth.Text) Then
      My.Settings.ReportMaxColumnWidth = CInt(txtMaxWidth.Text)
    End If

    SaveMargins()

    'table ////////////////////////
    My.Settings.ReportTableOptions = m_SelectedTableOptions.Serialize()
  End Sub

  ''' <summary>
  ''' Writes the same left, right, top, bottom order that LoadMargins reads.
  ''' </summary>
  Private Sub SaveMargins()
    If m_Report.PrintDocument.DefaultPageSettings.Margins Is Nothing Then
      My.Settings.ReportMargins = String.Empty
    End If

    Dim margins As New Text.StringBuilder
    margins.Append(m_Report.PrintDocument.DefaultPageSettings.Margins.Left)
    margins.Append("|")
    margins.Append(m_Report.PrintDocument.DefaultPageSettings.Margins.Right)
    margins.Append("|")
    margins.Append(m_Report.PrintDocument.DefaultPageSettings.Margins.Top)
    margins.Append("|")
    margins.Append(m_Report.PrintDocument.DefaultPageSettings.Margins.Bottom)

    My.Settings.ReportMargins = margins.ToString
  End Sub


  ''' <summary>
  ''' The title box is usable only when a title is printed, and the max-width box only under
  ''' auto-adjust.
  ''' </summary>
  Private Sub SelectScreenOptions()
    txtTitle.Enabled = chkPrintTitle.Checked
    txtMaxWidth.Enabled = optAutoAdjust.Checked
  End Sub

  ''' <summary>
  ''' Accepts 50 to 1000 inclusive: "40" sets the range error, "abc" sets the numeric error, "1000"
  ''' clears the error marker and returns True.
  ''' </summary>
  Private Function ValidateMaxSize() As Boolean
    If Not IsNumeric(txtMaxWidth.Text) Then
      epMain.SetError(Me.txtMaxWidth, "The size must be a numeric value.")
      Return False
    End If

    Dim maxWidth As Double = CDbl(txtMaxWidth.Text)
    If maxWidth < 50 Or maxWidth > 1000 Then
      epMain.SetError(Me.txtMaxWidth, String.Format("The maximum width must be greater or equal to {0} and less than or equal to {1}.", 50, 1000))
      Return False
    End If

    epMain.SetError(txtMaxWidth, String.Empty)
    Return True
  End Function

  ''' <summary>
  ''' This member hides Visual Basic's own IsNumeric inside the form; the initial value of result is
  ''' discarded because TryParse always assigns it.
  ''' </summary>
  Public Function IsNumeric(ByVal text As String) As Boolean
    Dim result As Double = 32
    If Double.TryParse(text, result) Then
      Return True
    Else
      Return False
    End If
  End Function
#End Region

#Region "User Interface Clicks"
  ''' <summary>
  ''' Page setup skips the max-width validation that print and preview perform.
  ''' </summary>
  Private Sub btnPageSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPageSetup.Click
    If m_Project.DevicePlatform Is Nothing Then
      Exit Sub
    End If

    SetReportOptions()
    SetTableOptions()

    m_Report.PageSetup()
  End Sub

  Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
    ' Or evaluates both sides, so under auto-adjust ValidateMaxSize runs and may show its error
    ' marker even when there is no device platform.
    If m_Project.DevicePlatform Is Nothing Or (optAutoAdjust.Checked AndAlso Not ValidateMaxSize()) Then
      Exit Sub
    End If

    SetReportOptions()
    SetTableOptions()

    m_Report.PrintPreview()
  End Sub

  Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
    If m_Project.DevicePlatform Is Nothing Or (optAutoAdjust.Checked AndAlso Not ValidateMaxSize()) Then
      Exit Sub
    End If

    SetReportOptions()
    SetTableOptions()

    m_Report.PrintReport()
  End Sub

  ''' <summary>
  ''' Needs no device platform check; DialogResult.Yes tells the caller that the options were
  ''' applied to the report.
  ''' </summary>
  Private Sub btnSaveOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveOptions.Click
    If optAutoAdjust.Checked AndAlso Not ValidateMaxSize() Then
      Exit Sub
    End If

    SetReportOptions()
    SetTableOptions()

    Me.DialogResult = Windows.Forms.DialogResult.Yes
    Me.Close()
  End Sub

  Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

  ''' <summary>
  ''' SetItemChecked raises ItemCheck for each item whose state changes, so the selection flags
  ''' follow.
  ''' </summary>
  Private Sub btlAllTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btlAllTables.Click
    For i As Integer = 0 To clbSubreports.Items.Count - 1
      clbSubreports.SetItemChecked(i, True)
    Next
  End Sub

  Private Sub btnAllColumns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAllColumns.Click
    For i As Integer = 0 To clbColumns.Items.Count - 1
      clbColumns.SetItemChecked(i, True)
    Next
  End Sub

  ''' <summary>
  ''' ItemCheck fires before the state changes, so e.NewValue is used; CBool maps Unchecked to False
  ''' and any other state to True.
  ''' </summary>
  Private Sub clbColumns_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles clbColumns.ItemCheck
    If Me.clbSubreports.SelectedIndex >= 0 Then
      m_SelectedTableOptions.GetTable(Me.clbSubreports.SelectedIndex).GetColumn(e.Index).IsSelected = CBool(e.NewValue)
    End If
  End Sub

  Private Sub clbSubreports_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles clbSubreports.ItemCheck
    m_SelectedTableOptions.GetTable(e.Index).IsSelected = CBool(e.NewValue)
  End Sub

  ''' <summary>
  ''' Refreshes the column list each time a different subreport is selected.
  ''' </summary>
  Private Sub clbSubreports_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles clbSubreports.SelectedIndexChanged
    LoadColumns(CStr(clbSubreports.SelectedIndex))
  End Sub

  Private Sub chkPrintTitle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPrintTitle.CheckedChanged
    SelectScreenOptions()
  End Sub

  Private Sub optColumn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAutoAdjust.CheckedChanged, optWidthFromGrid.CheckedChanged
    SelectScreenOptions()
  End Sub

  ''' <summary>
  ''' Validates on every keystroke so the error marker stays current.
  ''' </summary>
  Private Sub txtMaxWidth_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMaxWidth.TextChanged
    ValidateMaxSize()
  End Sub

#End Region

End Class
End Namespace
