' DataGridView that drops down under a property-grid cell, lists the available
' IP2ControlNumericArrayResource indexes and returns the one the user picks. EditValue loads one
' row per index, tagging each row with its index and filling cells from the project's resource
' info. It then hands itself to the editor service's DropDownControl, which blocks. When the grid
' becomes visible, the VisibleChanged handler adds a "Manage arrays..." link under it, preselects
' the current value and sizes the width. A cell click or Enter sets ItemSelected and closes the
' drop-down, and EditValue then returns the selected row's Tag, or Integer.MinValue if nothing was
' chosen.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP2

Namespace IP2
 Public Class GridViewControlNumericArrayResourceEditor
  Inherits DataGridView

  Private m_Application As GplApplication
  Private m_ResourceGridColumns As New List(Of EditorGridColumn)
  Private m_Loading As Boolean
  Private m_Provider As IServiceProvider
  ''' <summary>
  ''' Current property value, copied in EditValue and matched against row tags when the drop-down
  ''' appears.
  ''' </summary>
  Private m_ResourceIndex As Integer
  ''' <summary>
  ''' True only between EditValue opening the drop-down and CloseDropDown, so the VisibleChanged
  ''' setup runs only for an open drop-down.
  ''' </summary>
  Private m_DropDownIsOpen As Boolean
  Private m_AddResourceLinkLabel As LinkLabel
  ''' <summary>
  ''' Set by a cell click or Enter; read and reset by EditValue to tell a real choice from a
  ''' dismissal.
  ''' </summary>
  Private m_ItemSelected As Boolean = False
  Private m_NumericTextComparer As New Braretix.Shared.Tools.NumericTextComparer
  ''' <summary>
  ''' Set when the link opens the configurator, so OnEditValueFinished can drop the stale selection.
  ''' </summary>
  Private m_ResourceConfiguratorInvoked As Boolean

  Public ReadOnly Property Application() As GplApplication
   Get
    Return m_Application
   End Get
  End Property

  Public ReadOnly Property ResourceIndex() As Integer
   Get
    Return m_ResourceIndex
   End Get
  End Property

  Public ReadOnly Property ResourceGridColumns() As List(Of EditorGridColumn)
   Get
    Return m_ResourceGridColumns
   End Get
  End Property

  Private ReadOnly Property ResourceType() As Type
   Get
    Return GetType(IP2ControlNumericArrayResource)
   End Get
  End Property

  Private ReadOnly Property ProvideAddResourceLabel() As Boolean
   Get
    Return True
   End Get
  End Property

  Private ReadOnly Property AddResourceLabelText() As String
   Get
    Return "Manage arrays..."
   End Get
  End Property

  Private Property ItemSelected() As Boolean
   Get
    Return m_ItemSelected
   End Get
   Set(ByVal value As Boolean)
    m_ItemSelected = value
   End Set
  End Property

  Sub New(ByVal application As GplApplication)
   m_Application = application

   ' BeginInit/EndInit batch the property changes below into one initialisation.
   CType(Me, ISupportInitialize).BeginInit()

   AllowUserToAddRows = False
   AllowUserToDeleteRows = False
   AllowUserToResizeRows = False
   AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
   BackgroundColor = System.Drawing.SystemColors.Window
   BorderStyle = System.Windows.Forms.BorderStyle.None
   CellBorderStyle = DataGridViewCellBorderStyle.None
   ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
   ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
   RowHeadersVisible = False
   RowTemplate.Height = 18
   MultiSelect = False
   SelectionMode = DataGridViewSelectionMode.FullRowSelect

   Dim headerCellStyle As DataGridViewCellStyle = New DataGridViewCellStyle()
   headerCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
   headerCellStyle.BackColor = System.Drawing.SystemColors.Control
   headerCellStyle.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
   headerCellStyle.ForeColor = System.Drawing.SystemColors.WindowText
   headerCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight
   headerCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText
   headerCellStyle.WrapMode = DataGridViewTriState.[True]
   ColumnHeadersDefaultCellStyle = headerCellStyle

   Dim cellStyle As DataGridViewCellStyle = New DataGridViewCellStyle()
   cellStyle.Padding = New Padding(6, 0, 6, 0)
   Me.DefaultCellStyle = cellStyle

   AddNumberColumn()

   CType(Me, ISupportInitialize).EndInit()

   ' The label is created once here, added to the drop-down's parent on display, and disposed at
   ' the end of EditValue.
   If ProvideAddResourceLabel Then
    m_AddResourceLinkLabel = New LinkLabel()
    m_AddResourceLinkLabel.Font = New Font("Tahoma", 8)
    m_AddResourceLinkLabel.Text = AddResourceLabelText
    m_AddResourceLinkLabel.AutoSize = True
    m_AddResourceLinkLabel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
   End If

   ' AddResourceIndexInView looks up cells by each column's Name, so the grid must contain columns
   ' named Number, Name and Size.
   ResourceGridColumns.Add(New EditorTextGridColumn(Me, "Name", "Name", "Name"))
   ResourceGridColumns.Add(New EditorTextGridColumn(Me, "Size", "Size", "Size/Value"))
  End Sub

  ''' <summary>
  ''' The drop-down is closed without setting ItemSelected, so EditValue returns Integer.MinValue
  ''' and the caller keeps its old value.
  ''' </summary>
  Private Sub OnAddResourceLabelClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
   CloseDropDown()
   CType(Application.UIPlatform, IP2UIPlatform).ShowResourceConfiguration(GetType(IP2ControlNumericArrayResource))
   m_ResourceConfiguratorInvoked = True
  End Sub

  Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
   ' Selecting the row under the cursor before base handling makes the clicked row the one
   ' CellClick reports as selected.
   Dim point As Point = Me.PointToClient(MousePosition)
   Dim hti As HitTestInfo = Me.HitTest((point.X), (point.Y))

   If Not hti Is Nothing AndAlso hti.RowIndex >= 0 Then
    Dim isItemAlreadySelected As Boolean = False

    For Each r As DataGridViewRow In Me.SelectedRows
     If r.Index = hti.RowIndex Then
      ' Row is already selected, we don't change the selection.
      isItemAlreadySelected = True
      Exit For
     End If
    Next

    If Not isItemAlreadySelected Then
     ' Select the row that is under the mouse.
     ClearSelection()
     Me.Rows(hti.RowIndex).Selected = True
    End If
   Else
    ' Nothing has been hit.
    ClearSelection()
   End If

   MyBase.OnMouseDown(e)
  End Sub

  Protected Overrides Sub OnSortCompare(ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs)
   ' Cell values are compared as text by the shared comparer; setting Handled skips the grid's
   ' default comparison.
   e.SortResult = m_NumericTextComparer.Compare(CStr(e.CellValue1), CStr(e.CellValue2))
   e.Handled = True

   MyBase.OnSortCompare(e)
  End Sub

  Protected Overrides Sub OnCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)
   If e.RowIndex >= 0 Then
    For Each cell As DataGridViewCell In Me.Rows(e.RowIndex).Cells
     ' A selected link cell gets HighlightText so it stays readable on the highlight background;
     ' otherwise the column's own link colour is restored, which assumes link cells sit in a
     ' DataGridViewLinkColumn.
     If TypeOf (cell) Is DataGridViewLinkCell Then
      If cell.Selected Then
       CType(cell, DataGridViewLinkCell).LinkColor = SystemColors.HighlightText
      Else
       CType(cell, DataGridViewLinkCell).LinkColor = CType(Columns(cell.ColumnIndex), DataGridViewLinkColumn).LinkColor
      End If
     End If
    Next
   End If

   MyBase.OnCellFormatting(e)
  End Sub

  Private Sub LoadResourcesList()
   ' Clears existing rows so a reload doesn't duplicate indexes.
   RowCount = 0
   m_Loading = True

   Try
    For Each index As Integer In GetIndexList()
     AddResourceIndexInView(index)
    Next
   Finally
    m_Loading = False
   End Try

   ' Newly added rows are appended unsorted, so a column sort that was already active is reapplied
   ' after reloading.
   If Not Me.SortedColumn Is Nothing Then
    Sort(Me.SortedColumn, IIf(Me.SortOrder = SortOrder.Ascending, ListSortDirection.Ascending, ListSortDirection.Descending))
   End If
  End Sub

  Private Function GetIndexList() As List(Of Integer)
   Return Application.DevicePlatform.GetAvailableResourceIndexes(Application.ProjectManager.Project, ResourceType)
  End Function

  Private Sub AddResourceIndexInView(ByVal index As Integer)
   m_Loading = True

   Dim row As DataGridViewRow

   Try
    Rows.Add()
    row = Me.Rows(Me.Rows.Count - 1)
    row.Tag = index
   Finally
    m_Loading = False
   End Try

   For Each column As EditorGridColumn In m_ResourceGridColumns
    row.Cells(column.Name).Value = GetColumnValueToDisplay(index, column)
   Next
  End Sub

  Private Function GetColumnValueToDisplay(ByVal resourceIndex As Integer, ByVal column As EditorGridColumn) As Object
   ' If no info exists for an index, the row is still shown but its cells stay empty.
   Dim resourceInfo As Model.Configuration.ResourceUsageInfo = Application.ProjectManager.Project.ResourceManager.GetResourceInfo(ResourceType, resourceIndex, True)

   If Not resourceInfo Is Nothing Then
    Return column.GetFormattedValue(resourceInfo)
   Else
    Return Nothing
   End If
  End Function

  Public Function EditValue(ByVal application As GplApplication, ByVal provider As IServiceProvider, ByVal prop As Model.Shapes.IntegerProperty) As Integer
   LoadResourcesList()
   m_ResourceIndex = CInt(prop.Value)

   If ProvideAddResourceLabel Then AddHandler m_AddResourceLinkLabel.LinkClicked, AddressOf OnAddResourceLabelClicked
   m_Provider = provider
   AddHandler CellClick, AddressOf OnEditValueCellClick
   m_DropDownIsOpen = True
   ' DropDownControl blocks until CloseDropDown is called or the user dismisses the drop-down, so
   ' everything below runs after the edit ends.
   DirectCast(m_Provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService).DropDownControl(Me)

   RemoveHandler CellClick, AddressOf OnEditValueCellClick

   If ProvideAddResourceLabel Then
    RemoveHandler m_AddResourceLinkLabel.LinkClicked, AddressOf OnAddResourceLabelClicked

    ' The label has a parent only if the VisibleChanged handler added it while the drop-down was
    ' open.
    If Not m_AddResourceLinkLabel.Parent Is Nothing Then
     m_AddResourceLinkLabel.Parent.Controls.Remove(m_AddResourceLinkLabel)
     m_AddResourceLinkLabel.Dispose()
    End If
   End If

   OnEditValueFinished()

   ' MinValue means to leave without selection. This is the
   ' case if the configuration form cancels
   Dim selectedId As Integer = Integer.MinValue

   If ItemSelected Then
    ItemSelected = False
    ' For example, with a current value of 5 and the row tagged 7 selected, Enter returns 7; Enter
    ' with no row selected falls back to 5.
    selectedId = CInt(If(SelectedRows.Count > 0, SelectedRows(0).Tag, prop.Value))
   End If

   Return selectedId
  End Function

  ''' <summary>
  ''' Overridable hook run after the drop-down closes and before the result is read.
  ''' </summary>
  Protected Overridable Sub OnEditValueFinished()
   If m_ResourceConfiguratorInvoked Then
    ClearSelection()
    m_ResourceConfiguratorInvoked = False
   End If
  End Sub

  Private Sub OnEditValueCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
   If e.RowIndex >= 0 Then
    ItemSelected = True
    Rows(e.RowIndex).Selected = True
    CloseDropDown()
   End If
  End Sub

  Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
   Select Case e.KeyCode
    Case Keys.Enter
     ' Enter accepts whatever row is currently selected.
     ItemSelected = True
     CloseDropDown()
     Return True
    Case Keys.Home
     If Rows.Count > 0 Then
      ClearSelection()
      Rows(0).Selected = True
      FirstDisplayedScrollingRowIndex = 0
     End If
     ' Home and End report the key as handled even when the grid has no rows, so the base grid
     ' never processes them.
     Return True
    Case Keys.End
     If Rows.Count > 0 Then
      ClearSelection()
      Rows(Rows.Count - 1).Selected = True
      FirstDisplayedScrollingRowIndex = Rows.Count - 1
     End If
     Return True
    Case Else
     Return MyBase.ProcessDataGridViewKey(e)
   End Select
  End Function

  Private Sub OnGridViewVisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
   If Visible AndAlso Not Me.Disposing AndAlso Not Me.IsDisposed AndAlso m_DropDownIsOpen Then
    If ProvideAddResourceLabel Then
     ' The link sits in the drop-down host beside the grid, 24 px from its left edge and 3 px
     ' below the grid's bottom.
     m_AddResourceLinkLabel.Left = 24
     Parent.Controls.Add(m_AddResourceLinkLabel)

     m_AddResourceLinkLabel.Top = Me.Bottom + 3
    End If

    ClearSelection()

    For Each row As DataGridViewRow In Rows
     If row.Tag = Me.m_ResourceIndex Then
      ' Moving the current cell to column 0 of the matching row keeps keyboard navigation in step
      ' with the preselected row.
      SetCurrentCellAddressCore(0, row.Index, False, False, False)
      row.Selected = True
      FirstDisplayedScrollingRowIndex = row.Index
      Exit For
     End If
    Next

    ' Width is the sum of the column widths, plus the scrollbar if it shows; for example, columns
    ' of 60, 120 and 80 give 260, or 277 with a 17-px scrollbar.
    Dim totalWidth As Integer = 0

    For Each gridViewColumn As DataGridViewColumn In Columns
     totalWidth += gridViewColumn.Width
    Next

    Me.Width = totalWidth

    If VerticalScrollBar.Visible Then Me.Width += VerticalScrollBar.Width

    ' Hook for subclasses, called after layout and preselection and before the grid takes focus.
    OnShowEditor()

    Focus()
   End If
  End Sub

  Protected Overridable Sub OnShowEditor()
  End Sub

  Private Sub CloseDropDown()
   ' Cleared first, so later visibility changes don't add the label again or reset the selection.
   m_DropDownIsOpen = False

   DirectCast(m_Provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService).CloseDropDown()
  End Sub

  Private Sub AddNumberColumn()
   ' Called from the constructor before Name and Size are added, so it is the first entry in
   ' ResourceGridColumns.
   Me.ResourceGridColumns.Add(New EditorTextGridColumn(Me, "Number", "Number", "GetDefaultNameToDisplay()"))
  End Sub
 End Class ' class GridViewControlNumericArrayResourceEditor
End Namespace
