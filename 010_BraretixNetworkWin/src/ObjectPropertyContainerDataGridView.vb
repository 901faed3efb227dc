' Shows a collection of property containers as a read-only grid, with one text column per
' reportable property plus a trailing fill column, and one row per element whose Tag holds that
' element. Columns come from a prototype built with T's parameterless constructor; rows are built
' by CreateRow and kept in step with the collection through its Inserted and Removed events, which
' are marshalled to the UI thread. IsRowFiltered decides each row's visibility from the optional
' element callback and the RowFilter text, and a label over the client area appears when no row is
' visible. Row changes run with m_DisableSelection set, so SetSelectedRowCore ignores selection
' changes. Removals and filter passes switch column autosizing off after backing up each column's
' mode, and insertions and filter passes put it back.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Win.Controls

Public Class ObjectPropertyContainerDataGridView(Of T As IObjectPropertyContainer)
    Inherits DataGridView

    Private Const DefaultNoDataMessage As String = "No Data"

#Region "Private members"

    ''' <summary>
    ''' Assigned only after the initial rows are built, so the Handles clauses start receiving
    ''' Inserted and Removed from then on. Setting it to Nothing detaches them.
    ''' </summary>
    Private WithEvents m_Elements As ObjectPropertyContainerCollection(Of T)
    ''' <summary>
    ''' Optional predicate; when it is Nothing, every element is shown.
    ''' </summary>
    Private m_IsReportableElementCallback As Func(Of T, Boolean)
    ''' <summary>
    ''' While True, SetSelectedRowCore drops selection changes, so rows added, inserted or removed
    ''' leave the current selection as it is.
    ''' </summary>
    Private m_DisableSelection As Boolean = False
    Private m_RowFilter As String = String.Empty
    ''' <summary>
    ''' Filled once by BackupAutosizeColumnsModes and emptied by RestoreAutosizeColumnsMode; a
    ''' non-empty backup means autosizing is currently switched off.
    ''' </summary>
    Private m_ColumnsAutosizeModesBackup As Dictionary(Of DataGridViewColumn, DataGridViewAutoSizeColumnMode) = New Dictionary(Of DataGridViewColumn, DataGridViewAutoSizeColumnMode)()
    Private m_NoDataIndicator As Label = New Label()
    ''' <summary>
    ''' Keys are matched against the lowercased column name in OnSortCompare, so they must be
    ''' lowercase to ever match.
    ''' </summary>
    Private m_ColumnSorters As Dictionary(Of String, Action(Of DataGridViewSortCompareEventArgs)) = New Dictionary(Of String, Action(Of DataGridViewSortCompareEventArgs))
#End Region

#Region "Public properties"

    Public ReadOnly Property ColumnSorters As Dictionary(Of String, Action(Of DataGridViewSortCompareEventArgs))
      Get
        Return m_ColumnSorters
      End Get
    End Property

    Public Property RowFilter As String
      Get
        Return m_RowFilter
      End Get
      Set
         ' The comparison ignores case, so changing only the case of the filter skips the
         ' re-filter. Matching lowercases both sides anyway, so the result would not change.
         If Not String.Equals(m_RowFilter, Value, StringComparison.CurrentCultureIgnoreCase) Then
            m_RowFilter = Value
            ApplyFilter()
         End If
      End Set
    End Property

    Public Property NoDataMessage As String
       Get
          Return m_NoDataIndicator.Text
       End Get
       Set
          m_NoDataIndicator.Text = Value
       End Set
    End Property

#End Region

#Region "Public events"

    Public Event ObjectPropertyContainerDoubleClicked(ByVal sender As Object, ByVal e As ObjectPropertyContainerDoubleClickedEventArgs(Of T))

#End Region

#Region "Constructors"

    Public Sub New(ByVal elements As ObjectPropertyContainerCollection(Of T))
        Me.New(elements, Nothing)
    End Sub

    Public Sub New(elements As ObjectPropertyContainerCollection(Of T), isReportableElement As Func(Of T, Boolean))
        MyBase.New()

        ' The delegate
        m_IsReportableElementCallback = isReportableElement

        ' Specific grid style
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        AllowUserToOrderColumns = False
        AllowUserToResizeRows = False
        AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        BorderStyle = BorderStyle.None
        CellBorderStyle = DataGridViewCellBorderStyle.None
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        [ReadOnly] = True
        RowHeadersVisible = False
        RowTemplate.DefaultCellStyle.Padding = New Padding(4, 0, 0, 0)
        RowTemplate.Height = 18
        SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Dim columnHeaderStyle = New DataGridViewCellStyle() With {
            .Alignment = DataGridViewContentAlignment.MiddleCenter,
            .BackColor = SystemColors.Control,
            .Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CByte(0)),
            .ForeColor = SystemColors.WindowText,
            .SelectionBackColor = SystemColors.Highlight,
            .SelectionForeColor = SystemColors.HighlightText,
            .WrapMode = DataGridViewTriState.[True]
        }
        ColumnHeadersDefaultCellStyle = columnHeaderStyle

        ' No data message label
        m_NoDataIndicator.BackColor = BackgroundColor
        ' The label uses the grid's font family, two points larger and in italic.
        m_NoDataIndicator.Font = New Font(Font.FontFamily, Font.Size + 2, FontStyle.Italic)
        m_NoDataIndicator.Text = DefaultNoDataMessage
        m_NoDataIndicator.TextAlign = ContentAlignment.MiddleCenter
        ' This is a first guess from the element count; RefreshNoDataIndicatorVisibility below
        ' corrects it once the rows and their visibility exist.
        m_NoDataIndicator.Visible = (elements.Count = 0)

        InitializeColumns()
        InitializeRows(elements)
        RefreshNoDataIndicatorVisibility()

        ' Subscribing after InitializeRows keeps an insertion from adding a second row for an
        ' element that was already loaded.
        m_Elements = elements
        Controls.Add(m_NoDataIndicator)

    End Sub

#End Region

    Protected Overrides Sub Dispose(disposing As Boolean)

        ' Clearing the WithEvents field unhooks the collection handlers, so a disposed grid no
        ' longer receives events from a collection that outlives it.
        m_Elements = Nothing
        MyBase.Dispose(disposing)

    End Sub

#Region "Initialization"

    Private Sub InitializeColumns()
        ' T must have a public parameterless constructor, and its properties must come in the same
        ' order as on every element, because CreateRow fills cells by position.
        Dim prototype As T = CType(Activator.CreateInstance(GetType(T)), T)
        For Each reportableProp In prototype.Properties.Where(Function(anyProp) IsPropertyReportable(anyProp)).ToList()
            Dim column = New DataGridViewTextBoxColumn() With {
                .Name = reportableProp.Name,
                .HeaderText = reportableProp.DisplayName,
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells,
                .SortMode = DataGridViewColumnSortMode.Automatic
            }
            Me.Columns.Add(column)
        Next

        ' A trailing Fill column takes up the leftover width. Its cell gets no value, since
        ' CreateRow supplies only the reportable values.
        Dim dummyCol = New DataGridViewTextBoxColumn() With {
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
            .HeaderText = String.Empty,
            .Name = "DummyCol",
            .[ReadOnly] = True,
            .Resizable = DataGridViewTriState.[False],
            .SortMode = DataGridViewColumnSortMode.NotSortable
        }
        Me.Columns.Add(dummyCol)
    End Sub

    Private Sub InitializeRows(ByVal elements As ObjectPropertyContainerCollection(Of T))
        Try
            m_DisableSelection = True
            For Each anyElement In elements
                Rows.Add(CreateRow(anyElement))
            Next
        Finally
            m_DisableSelection = False
        End Try
    End Sub

#End Region

#Region "Collection events handlers"

    ''' <summary>
    ''' Rows mirror the collection index for index, hidden rows included, so e.Index is also the row
    ''' index.
    ''' </summary>
    Private Sub OnElementAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of T)) Handles m_Elements.Inserted
        If Me.InvokeRequired Then
            Me.BeginInvoke(Sub() Me.OnElementAdded(sender, e))
            Return
        End If

        Try
            RestoreAutosizeColumnsMode()
            m_DisableSelection = True
            ' An index equal to RowCount means the element was appended. For example, with 3 rows,
            ' index 3 adds the row at the end and index 1 inserts it before the current second
            ' row.
            If e.Index = RowCount Then
                Rows.Add(CreateRow(e.Element))
            Else
                Rows.Insert(e.Index, CreateRow(e.Element))
            End If
            RefreshNoDataIndicatorVisibility()
        Catch ex As Exception
            LoggingProvider.Default.Debug("OnElementAdded", ex)
            ' The exception is logged and then rethrown to the caller; the Finally block still
            ' clears the selection guard.
            Throw
        Finally
            m_DisableSelection = False
        End Try
    End Sub

    Private Sub OnElementRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of T)) Handles m_Elements.Removed
        If Me.InvokeRequired Then
            Me.BeginInvoke(Sub() Me.OnElementRemoved(sender, e))
            Return
        End If

        Try
            ' Autosizing stays off after a removal until the next insertion or filter pass
            ' restores it.
            DisableAutosizeColumnsModes()
            ' The row leaves the selection before the flag blocks SetSelectedRowCore, through which Mono's grid
            ' deselects a removed row: else the grid keeps the detached row selected and throws when disposed.
            Rows(e.Index).Selected = False
            m_DisableSelection = True
            Rows.RemoveAt(e.Index)
            RefreshNoDataIndicatorVisibility()
        Catch ex As Exception
            LoggingProvider.Default.Debug("OnElementRemoved", ex)
            Throw
        Finally
            m_DisableSelection = False
        End Try
    End Sub

#End Region

#Region "Events handling"

    Protected Overrides Sub SetSelectedRowCore(rowIndex As Integer, selected As Boolean)
        If Not m_DisableSelection Then
            MyBase.SetSelectedRowCore(rowIndex, selected)
        End If
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        Try
            m_DisableSelection = True
            MyBase.OnHandleCreated(e)
        Finally
            m_DisableSelection = False
        End Try
    End Sub

    ''' <summary>
    ''' The event fires only for a left double-click on a data row while exactly one row is
    ''' selected.
    ''' </summary>
    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)

        If e.Button <> Windows.Forms.MouseButtons.Left OrElse Rows.Count = 0 Then
            Return
        End If

        ' The hit test uses the current cursor position rather than e.Location.
        Dim cursorPos = Me.PointToClient(System.Windows.Forms.Cursor.Position)
        Dim hti = HitTest(cursorPos.X, cursorPos.Y)
        ' RowIndex is -1 on the column header, so header double-clicks are ignored.
        If hti Is Nothing OrElse hti.RowIndex < 0 OrElse SelectedRows.Count <> 1 Then
            Return
        End If

        RaiseEvent ObjectPropertyContainerDoubleClicked(Me, New ObjectPropertyContainerDoubleClickedEventArgs(Of T)() With {.ObjectPropertyContainer = CType(Rows(hti.RowIndex).Tag, T)})
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        ' The label covers the client area below the column headers, leaving the headers visible
        ' and clickable.
        m_NoDataIndicator.Width = ClientSize.Width
        m_NoDataIndicator.Height = ClientSize.Height - ColumnHeadersHeight
        m_NoDataIndicator.Location = New Point(0, ColumnHeadersHeight)
    End Sub

    Private Function CreateRow(ByVal element As T) As DataGridViewRow
      Dim row = New DataGridViewRow()
      row.Tag = element
      Try
         ' Define reportable objects' properties as cell values for every row
         Dim cells = element.Properties.Where(Function(anyProp) IsPropertyReportable(anyProp)).Select(Function(reportableProp) reportableProp.Value).ToArray()
         row.CreateCells(Me, cells)
      Catch ex As Exception
         ' If reading any property fails, the row gets a single error-text cell instead, in the
         ' first column.
         row.CreateCells(Me, String.Format("Error getting '{0}' properties:{1}", element.Name, ex.Message))
      End Try
      row.Visible = Not IsRowFiltered(row)

      Return row
    End Function

    Private Sub BackupAutosizeColumnsModes()
        ' An existing backup is kept. With two removals in a row, the second call would otherwise
        ' save the None modes set by the first and lose the original ones.
        If m_ColumnsAutosizeModesBackup.Count > 0 Then
            Return
        End If

        m_ColumnsAutosizeModesBackup.Clear()
        For Each col As DataGridViewColumn In Columns
            m_ColumnsAutosizeModesBackup.Add(col, col.AutoSizeMode)
        Next
    End Sub

    Private Sub DisableAutosizeColumnsModes()
        BackupAutosizeColumnsModes()
        For Each col As DataGridViewColumn In Columns
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        Next
    End Sub

    Private Sub RestoreAutosizeColumnsMode()
        If m_ColumnsAutosizeModesBackup.Count = 0 Then
            Return
        End If

        For Each col As DataGridViewColumn In Columns
            ' VB passes the property ByRef by copying it in and writing it back after the call,
            ' which is how a column's backed-up mode gets restored.
            m_ColumnsAutosizeModesBackup.TryGetValue(col, col.AutoSizeMode)
        Next

        m_ColumnsAutosizeModesBackup.Clear()
    End Sub

#End Region

#Region "Rendering"

    Private Function IsElementReportable(ByVal element As T) As Boolean
        Return (m_IsReportableElementCallback Is Nothing OrElse m_IsReportableElementCallback.Invoke(element))
    End Function

    Private Function IsPropertyReportable(ByVal prop As ObjectProperty) As Boolean
        Dim reportableAttr = prop.GetAttribute(Of ReportableAttribute)()
        Return (Not reportableAttr Is Nothing AndAlso reportableAttr.Reportable)
    End Function

    Private Sub ApplyFilter()
        ' Both layout suspensions and the autosize switch-off keep the grid from re-measuring
        ' after every visibility change during the loop. The Finally block undoes them in every
        ' case.
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        SuspendLayout()
        LayoutLogic.SuspendLayout(Me)
        DisableAutosizeColumnsModes()

        Try
            For Each row As DataGridViewRow In Rows
                row.Visible = Not IsRowFiltered(row)
            Next
        Catch ex As Exception
            ' NOOP
        Finally
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            RestoreAutosizeColumnsMode()
            ResumeLayout()
            LayoutLogic.ResumeLayout(Me)
            RefreshNoDataIndicatorVisibility()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the row should be hidden. A non-reportable element is always hidden, and
    ''' an empty filter shows every reportable element.
    ''' </summary>
    Private Function IsRowFiltered(row As DataGridViewRow) As Boolean
        If Not IsElementReportable(CType(row.Tag, T)) Then
            Return True
        End If

        If String.IsNullOrEmpty(RowFilter) Then
            Return False
        End If

        ' If any row data complies with the filter then row is displayed in the view
        Dim f = True
        Try
            For Each cell As DataGridViewCell In row.Cells
                ' The filter is wrapped in asterisks and both sides are lowercased. For example,
                ' RowFilter "Ab" becomes "*ab*" and is tested against each cell's lowercased text,
                ' and the first matching cell shows the row.
                If Not cell.Value Is Nothing AndAlso TextTools.IsTextLike(cell.Value.ToString().ToLower(), ("*" + RowFilter + "*").ToLower()) Then
                    f = False
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' NOOP
        End Try

        ' If reading a cell throws before any match is found, f stays True and the row stays
        ' hidden.
        Return f
    End Function

    Private Sub RefreshNoDataIndicatorVisibility()
      ' With no rows, or with every row hidden, the label stays visible.
      Dim visible As Boolean = True
      For Each row As DataGridViewRow In Rows
         If row.Visible Then
            visible = False
            Exit For
         End If
      Next

      m_NoDataIndicator.Visible = visible
    End Sub

    Protected Overrides Sub OnSortCompare(e As DataGridViewSortCompareEventArgs)
      ' A registered sorter replaces the base call, which is what raises SortCompare, so the
      ' action itself must set e.SortResult and e.Handled.
      If ColumnSorters.ContainsKey(e.Column.Name.ToLower()) Then
        ColumnSorters(e.Column.Name.ToLower).Invoke(e)
        Return
      End If

      MyBase.OnSortCompare(e)
    End Sub

#End Region

End Class

''' <summary>
''' Carries the element taken from the Tag of the double-clicked row.
''' </summary>
Public Class ObjectPropertyContainerDoubleClickedEventArgs(Of T As IObjectPropertyContainer)
    Inherits EventArgs

    Public Property ObjectPropertyContainer As T

End Class
