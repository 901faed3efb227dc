' Read-only text column that shows a resource's format, rendered against the resource's own
' project, and leaves the cell empty when the resource has no format.
Namespace UIPlatforms.ResourceViewers

    Public Class FormatGridColumn
        Inherits TextGridColumn

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid)
            Me.New(name, grid, name)
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, text As String)
            MyBase.New(name, grid, text)

            ' The text is derived from the format, and SetValue is not overridden here, so edits
            ' are blocked at the grid rather than silently dropped.
            MyBase.ReadOnly = True

            MyBase.RefreshOnPropertyChange = True
        End Sub


        ''' <summary>
        ''' gets the value of the column from a resourceWrapper
        ''' </summary>
        Public Overrides Function GetValue(resourceWrapper As ResourceWrapper) As Object
            ' A resource without a format yields String.Empty instead of Nothing, so the cell
            ' stays blank and ToString is never called on a missing format.
            If resourceWrapper.Resource.ResourceFormat IsNot Nothing Then
                Return resourceWrapper.Resource.ResourceFormat.ToString(resourceWrapper.Resource.Project)
            Else
                Return String.Empty
            End If
        End Function

    End Class

End Namespace
