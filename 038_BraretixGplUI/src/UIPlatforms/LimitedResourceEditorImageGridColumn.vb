' A limited resource editor grid column that shows an image in each cell. The base class builds it
' from the grid, name, text and object query, and GetDataGridViewColumn supplies a
' DataGridViewImageColumn as its grid column.
Namespace UIPlatforms
    Public Class LimitedResourceEditorImageGridColumn
        Inherits LimitedResourceEditorGridColumn

        Public Property Image As Image
            Get
                ' The cast only works while DataGridColumn is a DataGridViewImageColumn, such as
                ' the one GetDataGridViewColumn returns.
                Return CType(DataGridColumn, DataGridViewImageColumn).Image
            End Get

            Set
                CType(DataGridColumn, DataGridViewImageColumn).Image = Value
            End Set
        End Property

        Public Sub New(grid As GridViewLimitedResourceEditor, name As String, text As String, objectQuery As String)
            MyBase.New(grid, name, text, objectQuery)
        End Sub

        Public Sub New(grid As GridViewLimitedResourceEditor, name As String, text As String, objectQuery As String, format As String)
            MyBase.New(grid, name, text, objectQuery, format)
        End Sub

        Protected Overrides Function GetDataGridViewColumn() As DataGridViewColumn
            Return New DataGridViewImageColumn()
        End Function
    End Class
End Namespace
