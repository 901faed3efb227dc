Imports Braretix.Shared.Properties

''' <summary>
''' A grid of property containers with a filter box above it: only the rows holding the typed text
''' are shown.
''' </summary>
Public Class ObjectPropertyContainerSelector(Of T As IObjectPropertyContainer)
    Inherits UserControl

    Private WithEvents m_FilterTextBox As TextBox
    Private WithEvents m_Grid As ObjectPropertyContainerDataGridView(Of T)

    ''' <summary>
    ''' Raised when the filter text changes.
    ''' </summary>
    Public Event FilterValueChanged As EventHandler

    ''' <summary>
    ''' Raised when the grid selection changes; the sender is the grid.
    ''' </summary>
    Public Event SelectionChanged As EventHandler

    Public Event ObjectPropertyContainerDoubleClicked(ByVal sender As Object, ByVal e As ObjectPropertyContainerDoubleClickedEventArgs(Of T))

    Public Sub New(elements As ObjectPropertyContainerCollection(Of T))
        Me.New(elements, Nothing)
    End Sub

    ''' <summary>
    ''' Lists the elements for which isReportableElement returns True (all when it is Nothing).
    ''' </summary>
    Public Sub New(elements As ObjectPropertyContainerCollection(Of T), isReportableElement As Func(Of T, Boolean))
        m_Grid = New ObjectPropertyContainerDataGridView(Of T)(elements, isReportableElement)
        m_Grid.Dock = DockStyle.Fill

        m_FilterTextBox = New TextBox()
        m_FilterTextBox.Dock = DockStyle.Top

        Me.Controls.Add(m_Grid)
        Me.Controls.Add(m_FilterTextBox)
    End Sub

    Public Property FilterText As String
        Get
            Return m_FilterTextBox.Text
        End Get
        Set(value As String)
            m_FilterTextBox.Text = value
        End Set
    End Property

    Public Property MultiSelect As Boolean
        Get
            Return m_Grid.MultiSelect
        End Get
        Set(value As Boolean)
            m_Grid.MultiSelect = value
        End Set
    End Property

    Public Property NoDataMessage As String
        Get
            Return m_Grid.NoDataMessage
        End Get
        Set(value As String)
            m_Grid.NoDataMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Sorts the column of the named property (name matched without case) with the given comparison.
    ''' </summary>
    Public Sub RegisterPropertySorter(propertyName As String, sorter As Action(Of DataGridViewSortCompareEventArgs))
        m_Grid.ColumnSorters(propertyName.ToLower()) = sorter
    End Sub

    Private Sub m_FilterTextBox_TextChanged(sender As Object, e As EventArgs) Handles m_FilterTextBox.TextChanged
        m_Grid.RowFilter = m_FilterTextBox.Text
        RaiseEvent FilterValueChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub m_Grid_SelectionChanged(sender As Object, e As EventArgs) Handles m_Grid.SelectionChanged
        RaiseEvent SelectionChanged(m_Grid, e)
    End Sub

    Private Sub m_Grid_ObjectPropertyContainerDoubleClicked(sender As Object, e As ObjectPropertyContainerDoubleClickedEventArgs(Of T)) Handles m_Grid.ObjectPropertyContainerDoubleClicked
        RaiseEvent ObjectPropertyContainerDoubleClicked(Me, e)
    End Sub

End Class
