Imports System.Windows.Forms

Namespace UIPlatforms.ResourceViewers

    ''' <summary>
    ''' Base text grid column. Derived classes can override functions
    ''' </summary>
    Public MustInherit Class TextGridColumn
        Inherits ResourceGridColumn

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Protected Sub New(name As String, grid As ResourceViewGrid)
            ' The base class uses the name as the header text.
            MyBase.New(name, grid)
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Protected Sub New(name As String, grid As ResourceViewGrid, text As String)
            MyBase.New(name, grid, text)
        End Sub

        ''' <summary>
        ''' gets the value of the column from a resourceWrapper
        ''' </summary>
        Public Overrides Function GetValue(resourceWrapper As ResourceWrapper) As Object
            ' Subclasses that do not override this show blank cells. The matching SetValue
            ' discards writes.
            Return String.Empty
        End Function

        ''' <summary>
        ''' Sets the value of the column in the management objects
        ''' </summary>
        Public Overrides Sub SetValue(resourceWrapper As ResourceWrapper, value As Object)

        End Sub

        ''' <summary>
        ''' Returns a new TextBoxColumn
        ''' </summary>
        Protected Overrides Function GetDataGridViewColumn() As DataGridViewColumn
            ' Subclasses that need another cell type override this.
            Return New DataGridViewTextBoxColumn
        End Function

    End Class

End Namespace
