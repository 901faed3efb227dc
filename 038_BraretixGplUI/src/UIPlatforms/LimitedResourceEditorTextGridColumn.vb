' A limited resource editor grid column that shows text cells. All construction is passed to the
' base class, and GetDataGridViewColumn supplies a DataGridViewTextBoxColumn as the underlying
' column.
Namespace UIPlatforms
    Public Class LimitedResourceEditorTextGridColumn
        Inherits LimitedResourceEditorGridColumn

        Public Sub New(grid As GridViewLimitedResourceEditor, name As String, text As String, objectQuery As String)
            MyBase.New(grid, name, text, objectQuery)
        End Sub

        Public Sub New(grid As GridViewLimitedResourceEditor, name As String, text As String, objectQuery As String, format As String)
            MyBase.New(grid, name, text, objectQuery, format)
        End Sub

        Protected Overrides Function GetDataGridViewColumn() As DataGridViewColumn
            Return New DataGridViewTextBoxColumn()
        End Function
    End Class
End Namespace
