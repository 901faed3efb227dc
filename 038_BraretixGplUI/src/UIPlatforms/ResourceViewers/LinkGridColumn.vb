Imports System.Drawing
Imports System.Windows.Forms

Namespace UIPlatforms.ResourceViewers

    ''' <summary>
    ''' A grid column that displays links
    ''' </summary>
    Public Class LinkGridColumn
        Inherits TextGridColumn

        ''' <summary>
        ''' Uses its own EventArgs type so handlers receive the clicked row and column.
        ''' </summary>
        Public Delegate Sub LinkClickedEventHandler(sender As Object, e As LinkClickedEventArgs)

        ''' <summary>
        ''' Bubbles the event with an unchanged eventargs
        ''' </summary>
        Public Event LinkClicked As LinkClickedEventHandler


        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid)
            Me.New(name, grid, name)
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, text As String)
            MyBase.New(name, grid, text)

            'links are not editable and no need to print them
            MyBase.ReadOnly = True
            ' Excluded from printing.
            MyBase.Printable = False

            'create the style
            Dim style As New DataGridViewCellStyle
            style.Alignment = DataGridViewContentAlignment.MiddleCenter
            style.Padding = New Padding(4, 0, 4, 0)
            style.WrapMode = DataGridViewTriState.False

            'avoid iceberg
            MyBase.DataGridColumn.DefaultCellStyle = style

            ' These casts rely on GetDataGridViewColumn returning a DataGridViewLinkColumn. An
            ' override returning another type fails here.
            DirectCast(MyBase.DataGridColumn, DataGridViewLinkColumn).TrackVisitedState = False
            ' With TrackVisitedState off, links keep this colour after they are clicked.
            DirectCast(MyBase.DataGridColumn, DataGridViewLinkColumn).LinkColor = Color.FromArgb(81, 120, 207)
            DirectCast(MyBase.DataGridColumn, DataGridViewLinkColumn).ActiveLinkColor = SystemColors.HighlightText

            MyBase.DataGridColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            'bind the click event to the grid content.
            AddHandler grid.CellContentClick, AddressOf Me.OnColumnContentClick
        End Sub

        ''' <summary>
        ''' Returns a new LinkColumn
        ''' </summary>
        Protected Overrides Function GetDataGridViewColumn() As DataGridViewColumn
            Return New DataGridViewLinkColumn
        End Function

        ''' <summary>
        ''' gets the value of the column from a resourceWrapper.
        ''' Default behaviour returns the column text
        ''' </summary>
        Public Overrides Function GetValue(resourceWrapper As ResourceWrapper) As Object
            ' By default every row shows the column's header text as its link.
            Return MyBase.Text
        End Function

        ''' <summary>
        ''' Event handler for the DataGridView
        ''' </summary>
        Private Sub OnColumnContentClick(sender As Object, e As DataGridViewCellEventArgs)
            ' Row index -1 is the header row. The column test is needed because every column
            ' receives this grid event.
            If e.RowIndex >= 0 AndAlso e.ColumnIndex = MyBase.Index Then
                Me.OnLinkClicked(New LinkClickedEventArgs(MyBase.Grid.Rows(e.RowIndex), Me))
            End If
        End Sub

        ''' <summary>
        ''' Raise the LinkClickedEvent for the column
        ''' </summary>
        Protected Overridable Sub OnLinkClicked(e As LinkClickedEventArgs)
            RaiseEvent LinkClicked(Me, e)
        End Sub

    End Class

End Namespace
