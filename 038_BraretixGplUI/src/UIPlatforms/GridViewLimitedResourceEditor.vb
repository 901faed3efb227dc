' Provides a drop-down grid that lists the resources of one type available in the current project
' and returns the index the user picks. The constructor styles the grid and adds the number
' column; EditValue fills one row per available index, opens the grid through the editor service
' and blocks until CloseDropDown runs. While the drop-down is open, mouse, cell-click and key
' handling set ItemSelected and close it, and VisibleChanged preselects the current resource's row
' and sizes the grid. Each row's Tag holds its resource index, which matches the current value and
' becomes the result. Integer.MinValue means no choice was made.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Namespace UIPlatforms
Public Class GridViewLimitedResourceEditor
    Inherits DataGridView
    Implements ILimitedResourceEditor

#Region "Members..."
    Private m_Application As GplApplication
    Private m_ResourceType As Type
    ''' <summary>
    ''' Column descriptors whose Name keys the cells of each row; each descriptor adds its own
    ''' DataGridViewColumn to this grid when it is built.
    ''' </summary>
    Private m_ResourceGridColumns As List(Of LimitedResourceEditorGridColumn) = New List(Of LimitedResourceEditorGridColumn)
    Private m_Loading As Boolean
    Private m_Provider As IServiceProvider
    ''' <summary>
    ''' Index of the resource being edited, set by EditValue and used to preselect the matching row
    ''' when the drop-down shows.
    ''' </summary>
    Private m_LimitedResourceIndex As Integer
    ''' <summary>
    ''' True from just before the drop-down opens until CloseDropDown, so VisibleChanged does its
    ''' setup only while the editor is open.
    ''' </summary>
    Private m_DropDownIsOpen As Boolean
    Private m_AddResourceLinkLabel As LinkLabel
    ''' <summary>
    ''' Set only when the user commits a row by click or Enter; EditValue reads it to tell a choice
    ''' from a dismissal and clears it.
    ''' </summary>
    Private m_ItemSelected As Boolean = False

#End Region

#Region " Properties"
    ''' <summary>
    ''' Get the application object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Application() As GplApplication
        Get
            Return Me.m_Application
        End Get
    End Property

    Public ReadOnly Property LimitedResourceIndex() As Integer
        Get
            Return Me.m_LimitedResourceIndex
        End Get
    End Property
    Public ReadOnly Property ResourceGridColumns() As List(Of LimitedResourceEditorGridColumn)
        Get
            Return Me.m_ResourceGridColumns
        End Get
    End Property
    Public ReadOnly Property ResourceType() As Type
        Get
            Return Me.m_ResourceType
        End Get
    End Property

    Protected Overridable ReadOnly Property ProvideAddResourceLabel() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overridable ReadOnly Property AddResourceLabelText() As String
        Get
            Return "Add Resource..."
        End Get
    End Property

    Protected Property ItemSelected() As Boolean
        Get
            Return Me.m_ItemSelected
        End Get
        Set(ByVal value As Boolean)
            Me.m_ItemSelected = value
        End Set
    End Property
#End Region
#Region " Constructors... "
    ''' <summary>
    ''' This constructor creates grid and configures it
    ''' </summary>
    ''' <param name="resourceType"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal application As GplApplication, ByVal resourceType As Type)
        Me.m_ResourceType = resourceType
        Me.m_Application = application
        ' BeginInit/EndInit group the property changes and the column added by AddNumberColumn
        ' into one initialization.
        CType(Me, ISupportInitialize).BeginInit()

        Me.AllowUserToAddRows = False
        Me.AllowUserToDeleteRows = False
        Me.AllowUserToResizeRows = False
        Me.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Me.BackgroundColor = SystemColors.Window
        Me.BorderStyle = BorderStyle.None
        Me.CellBorderStyle = DataGridViewCellBorderStyle.None
        Me.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.RowHeadersVisible = False
        Me.RowTemplate.Height = 18
        Me.MultiSelect = False
        Me.SelectionMode = DataGridViewSelectionMode.FullRowSelect

        Dim columnStyle As New DataGridViewCellStyle()
        columnStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        columnStyle.BackColor = System.Drawing.SystemColors.Control
        columnStyle.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        columnStyle.ForeColor = System.Drawing.SystemColors.WindowText
        columnStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight
        columnStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        columnStyle.WrapMode = DataGridViewTriState.True
        Me.ColumnHeadersDefaultCellStyle = columnStyle
        Dim defaultStyle As New DataGridViewCellStyle
        defaultStyle.Padding = New Padding(6, 0, 6, 0)
        Me.DefaultCellStyle = defaultStyle

        ' AddNumberColumn and ProvideAddResourceLabel are overridable but called from this
        ' constructor, so overrides run before a derived constructor's body and must not rely on
        ' fields it sets.
        AddNumberColumn()
        CType(Me, ISupportInitialize).EndInit()
        If Me.ProvideAddResourceLabel Then
            'add add resource label
            m_AddResourceLinkLabel = New LinkLabel()
            m_AddResourceLinkLabel.Font = New Font("Tahoma", 8)
            m_AddResourceLinkLabel.Text = Me.AddResourceLabelText
            m_AddResourceLinkLabel.AutoSize = True
            ' The label is only created here; it is placed on the drop-down's parent in
            ' OnGridViewVisibleChanged once the grid is shown.
            m_AddResourceLinkLabel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left

        End If
    End Sub
#End Region


    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        'Are we clicking on an existing row or on an empty area?
        Dim coordinate As Point = Me.PointToClient(Control.MousePosition)
        Dim info As DataGridView.HitTestInfo = Me.HitTest(coordinate.X, coordinate.Y)
        ' A click on a row that is already selected keeps the selection. A click on any other row
        ' makes that row the only selection, and a click outside the rows clears it, before the
        ' base class handles the click.
        If Not info Is Nothing AndAlso info.RowIndex >= 0 Then
            'Clicking on a row
            Dim found As Boolean = False
            For Each row As DataGridViewRow In Me.SelectedRows
                If row.Index = info.RowIndex Then
                    found = True
                    Exit For
                End If
            Next
            'If the row isn't selected yet, then force it unique selection
            If Not found Then
                Me.ClearSelection()
                Me.Rows(info.RowIndex).Selected = True
            End If
        Else
            'Clicking in an empty area
            Me.ClearSelection()
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnSortCompare(ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs)
        MyBase.OnSortCompare(e)
    End Sub

    ''' <summary>
    ''' Link cells in the formatted row get HighlightText when selected so they stay readable on the
    ''' highlight, and otherwise take their column's LinkColor. This assumes every link cell sits in
    ''' a DataGridViewLinkColumn.
    ''' </summary>
    Protected Overrides Sub OnCellFormatting(ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)
        If e.RowIndex >= 0 Then
            For Each dataGridViewcell As DataGridViewCell In Me.Rows(e.RowIndex).Cells
                If TypeOf dataGridViewcell Is DataGridViewLinkCell Then
                    If dataGridViewcell.Selected = True Then
                        CType(dataGridViewcell, DataGridViewLinkCell).LinkColor = SystemColors.HighlightText
                    Else
                        CType(dataGridViewcell, DataGridViewLinkCell).LinkColor = CType(Me.Columns(dataGridViewcell.ColumnIndex), DataGridViewLinkColumn).LinkColor

                    End If

                End If

            Next
        End If


        MyBase.OnCellFormatting(e)
    End Sub
#Region " GridView loading"
    ''' <summary>
    ''' Load resources from project and clear grid columns
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub LoadResourcesList()
        ' Setting RowCount to zero drops all rows from a previous EditValue so rows are not
        ' duplicated.
        Me.RowCount = 0
        Me.m_Loading = True
        Try
            'Then add a line for each resource
            For Each index As Integer In GetIndexList()
                AddResourceIndexInView(index)
            Next
        Finally
            Me.m_Loading = False
        End Try
        ' Rows are appended unsorted, so an active sort column is applied again to keep the user's
        ' sort after a reload.
        If SortedColumn IsNot Nothing Then
            Sort(SortedColumn, IIf(Me.SortOrder = SortOrder.Ascending, ListSortDirection.Ascending, ListSortDirection.Descending))
        End If
    End Sub

    ''' <summary>
    ''' Get list of indexes of resources of specified type
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function GetIndexList() As List(Of Integer)
        ' Which indexes appear is decided by the device platform for the current project and this
        ' editor's resource type.
        Return Application.DevicePlatform.GetAvailableResourceIndexes(Application.ProjectManager.Project, Me.m_ResourceType)
    End Function

    ''' <summary>
    ''' Add specified reosurce index in a new row of the datagridview
    ''' </summary>
    ''' <param name="index"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddResourceIndexInView(ByVal index As Integer)
        Dim row As DataGridViewRow
        Me.m_Loading = True
        Try
            'Add a row in grid...
            Me.Rows.Add()
            'Get back the created row
            row = Me.Rows(Me.Rows.Count - 1)
            'Set the index (ru/rs/rb) as the TAG of the row
            row.Tag = index
        Finally
            Me.m_Loading = False

        End Try

        'Initialize values of all columns according to the column specification

        For Each column As LimitedResourceEditorGridColumn In Me.m_ResourceGridColumns
            ' Each column gets its value from a separate inactive resource built for this index,
            ' so with two columns two resources are created per row.
            row.Cells(column.Name).Value = GetColumnValueToDisplay(index, column)
        Next
    End Sub

    Protected Overridable Function GetColumnValueToDisplay(ByVal resourceIndex As Integer, ByVal column As LimitedResourceEditorGridColumn) As Object
        ' An inactive resource is created only to read display values. When the resource manager
        ' returns Nothing, the cell stays empty.
        Dim resource As ResourceUsageInfo = Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(Me.m_ResourceType, resourceIndex)
        If resource IsNot Nothing Then
            Return column.GetFormattedValue(resource)
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region " EditValue methods "
    Public Function EditValue(ByVal application As GplApplication, ByVal provider As System.IServiceProvider, ByVal limitedResource As ILimitedResource) As Integer Implements ILimitedResourceEditor.EditValue
        ' Rows must be loaded and the current index stored before the drop-down opens, because
        ' VisibleChanged uses both while showing the grid.
        LoadResourcesList()
        Me.m_LimitedResourceIndex = limitedResource.Index
        If Me.ProvideAddResourceLabel Then
            AddHandler m_AddResourceLinkLabel.LinkClicked, AddressOf OnAddResourceLabelClicked
        End If
        ' The provider is kept because CloseDropDown needs the same editor service to end the
        ' drop-down.
        Me.m_Provider = provider

        AddHandler Me.CellClick, AddressOf OnEditValueCellClick
        Me.m_DropDownIsOpen = True
        ' DropDownControl does not return until the drop-down is closed, either by CloseDropDown
        ' or by the user dismissing it. Everything after this line runs after the user is done.
        CType(m_Provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService).DropDownControl(Me)
        ' Handlers are removed after each edit so repeated EditValue calls on the same grid do not
        ' stack them.
        RemoveHandler Me.CellClick, AddressOf OnEditValueCellClick
        If Me.ProvideAddResourceLabel Then
            RemoveHandler m_AddResourceLinkLabel.LinkClicked, AddressOf OnAddResourceLabelClicked
            If Not m_AddResourceLinkLabel.Parent Is Nothing Then
                m_AddResourceLinkLabel.Parent.Controls.Remove(m_AddResourceLinkLabel)
                m_AddResourceLinkLabel.Dispose()
            End If
        End If
        OnEditValueFinished()
        'Getting the result resource index
        Dim resourceIndex As Integer = Integer.MinValue
        If Me.ItemSelected Then
            Me.ItemSelected = False
            ' If a row was committed but none is selected, the original index is returned, so the
            ' value is unchanged.
            resourceIndex = If(Me.SelectedRows.Count > 0, Me.SelectedRows(0).Tag, limitedResource.Index)
        End If
        Return resourceIndex
    End Function

    Protected Overridable Sub OnEditValueFinished()

    End Sub

    ''' <summary>
    ''' A click on any cell of a data row commits that row; header clicks have RowIndex -1 and are
    ''' ignored, which leaves column sorting to the grid.
    ''' </summary>
    Protected Overridable Sub OnEditValueCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        'Checking the clicked row
        If e.RowIndex >= 0 Then

            Me.ItemSelected = True
            Me.Rows(e.RowIndex).Selected = True

            Me.CloseDropDown()
        End If
    End Sub
#End Region

    Protected Overrides Function ProcessDataGridViewKey(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean
        Select Case e.KeyCode
            ' Enter commits whichever row is selected. Home and End move the single selection to
            ' the first or last row and scroll it into view. On an empty grid they are consumed
            ' and do nothing. All other keys go to the base class.
            Case Keys.Enter
                Me.ItemSelected = True
                Me.CloseDropDown()
                Return True
            Case Keys.Home
                If Me.Rows.Count = 0 Then Return True
                Me.ClearSelection()
                Me.Rows(0).Selected = True
                Me.FirstDisplayedScrollingRowIndex = 0
                Return True
            Case Keys.End
                If Me.Rows.Count = 0 Then Return True
                Me.ClearSelection()
                Me.Rows(Me.Rows.Count - 1).Selected = True
                Me.FirstDisplayedScrollingRowIndex = Me.Rows.Count - 1
                Return True
            Case Else
                Return MyBase.ProcessDataGridViewKey(e)
        End Select
    End Function

    Private Sub OnGridViewVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible AndAlso Not Me.Disposing AndAlso Not Me.IsDisposed AndAlso Me.m_DropDownIsOpen Then
            If Me.ProvideAddResourceLabel Then
                'set add resource label location
                m_AddResourceLinkLabel.Left = 24
                MyBase.Parent.Controls.Add(m_AddResourceLinkLabel)

                m_AddResourceLinkLabel.Top = (Me.Bottom) + 3
            End If


            ClearSelection()
            'Selecting the resource line corresponding to the current resource index
            For Each row As DataGridViewRow In MyBase.Rows
                If row.Tag = Me.m_LimitedResourceIndex Then
                    ' The current cell moves to column 0 of the matching row, so keyboard
                    ' navigation starts from the preselected row rather than from row 0.
                    SetCurrentCellAddressCore(0, row.Index, False, False, False)
                    row.Selected = True
                    Me.FirstDisplayedScrollingRowIndex = row.Index
                    Exit For
                End If
            Next
            'Set the grid width according to the total width of columns
            Dim gridWidth As Integer
            For Each column As DataGridViewColumn In MyBase.Columns
                gridWidth += column.Width
            Next
            MyBase.Width = gridWidth
            'Adding the width of vertical scrollbar if necessary
            If MyBase.VerticalScrollBar.Visible Then
                MyBase.Width += MyBase.VerticalScrollBar.Width
            End If
            'Call the extension Post
            OnShowEditor()
            'Set the focus on the grid
            MyBase.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Called when editor is shown
    ''' </summary>
    Protected Overridable Sub OnShowEditor()

    End Sub

    Protected Overridable Sub OnAddResourceLabelClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)

    End Sub

    ''' <summary>
    ''' Close the combo box editor
    ''' </summary>
    Protected Sub CloseDropDown()
        ' The flag is cleared before closing so the VisibleChanged raised by closing does not
        ' repeat the setup. m_Provider must already be set by EditValue.
        Me.m_DropDownIsOpen = False
        CType(m_Provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService).CloseDropDown()
    End Sub
#Region " Columns initialization "

    ''' <summary>
    ''' Add a new column in grid to display the resource number
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub AddNumberColumn()
        ' The Number column is added through its constructor, which registers a read-only column
        ' named "Number" on this grid.
        ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Number", "Number", "GetDefaultNameToDisplay()"))
    End Sub

#End Region

End Class
End Namespace
