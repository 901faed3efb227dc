' Shows one small image per resource row in a grid column, drawn by a callback that the caller
' passes in. The column cannot be edited, printed, sorted or resized. It keeps a fixed narrow
' width and zooms each image to fit. Each value read goes through GetValue, which hands the column
' itself and the row's wrapper to the callback.
Namespace UIPlatforms.ResourceViewers
    Public Class ImageGridColumn
        Inherits ResourceGridColumn

#Region " Constructor/Destructor "

        Public Sub New(ByVal name As String, ByVal grid As ResourceViewGrid, ByVal getImageCallback As Func(Of ImageGridColumn, ResourceWrapper, Image))

            ' The header text defaults to the column name when no separate text is given.
            Me.New(name, grid, name, getImageCallback)
        End Sub

        Public Sub New(ByVal name As String, ByVal grid As ResourceViewGrid, ByVal text As String, ByVal getImageCallback As Func(Of ImageGridColumn, ResourceWrapper, Image))

            MyBase.New(name, grid, text)

            m_GetImageCallback = getImageCallback

            Me.ReadOnly = True
            Me.RefreshOnPropertyChange = True
            Me.Printable = False
            Me.DataGridColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            Me.DataGridColumn.Resizable = DataGridViewTriState.[False]
            Me.DataGridColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None

            ' This cast works because GetDataGridViewColumn below supplies a
            ' DataGridViewImageColumn as the underlying grid column.
            CType(Me.DataGridColumn, DataGridViewImageColumn).ImageLayout = DataGridViewImageCellLayout.Zoom
            Me.DataGridColumn.Width = 20
            Me.DataGridColumn.CellTemplate.Style.Padding = New Padding(0, 0, 4, 0)
            ' With no null image, a row whose callback returns Nothing shows an empty cell rather
            ' than the grid's default missing-image placeholder.
            Me.DataGridColumn.DefaultCellStyle.NullValue = Nothing

        End Sub
#End Region

#Region " Protected Methods "

        Public Overrides Function GetValue(ByVal resourceWrapper As ResourceWrapper) As Object

            ' The callback runs on every value read and gets this column as well as the row, so
            ' one callback can serve several image columns.
            Return m_GetImageCallback.Invoke(Me, resourceWrapper)

        End Function

        Public Function GetFormattedNumberValue(ByVal resourceWrapper As ResourceWrapper) As String

            Return String.Empty
        End Function

        Protected Overrides Function GetDataGridViewColumn() As DataGridViewColumn

            Return New DataGridViewImageColumn()
        End Function

        Public Overrides Sub SetValue(ByVal resourceWrapper As ResourceWrapper, ByVal value As Object)

        End Sub
#End Region

#Region " Members "

        Private m_GetImageCallback As Func(Of ImageGridColumn, ResourceWrapper, Image)
#End Region

    End Class
End Namespace
