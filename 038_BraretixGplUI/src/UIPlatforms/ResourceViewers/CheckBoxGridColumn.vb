Imports System.Windows.Forms

Namespace UIPlatforms.ResourceViewers

    ''' <summary>
    ''' Shared implementation of a CheckBox column. Must be derived.
    ''' </summary>
    Public MustInherit Class CheckBoxGridColumn
        Inherits ResourceGridColumn

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Protected Sub New(name As String, grid As ResourceViewGrid)
            ' The name doubles as the header text.
            Me.New(name, grid, name)
        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Protected Sub New(name As String, grid As ResourceViewGrid, text As String)
            MyBase.New(name, grid, text)

            'this will automatically update the column
            MyBase.RefreshOnPropertyChange = True

            Dim style As New DataGridViewCellStyle

            style.Alignment = DataGridViewContentAlignment.MiddleCenter

            ' Centres the check box. The style replaces the column's default cell style outright.
            MyBase.DataGridColumn.DefaultCellStyle = style

            MyBase.DataGridColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            ' The grid holds this handler, and with it the column, for as long as the grid exists.
            AddHandler grid.CurrentCellDirtyStateChanged, AddressOf Me.OnCurrentCellDirtyStateChanged
        End Sub

        ''' <summary>
        ''' gets the value of the column from a resourceWrapper. False by default
        ''' </summary>
        Public Overrides Function GetValue(resourceWrapper As ResourceWrapper) As Object
            ' Subclasses that do not override this show an unchecked box. The matching SetValue
            ' discards writes.
            Return False
        End Function

        ''' <summary>
        ''' Sets the value of the column in the management objects. Default behaviour does nothing and should be overriden
        ''' </summary>
        Public Overrides Sub SetValue(resourceWrapper As ResourceWrapper, value As Object)

        End Sub

        ''' <summary>
        ''' Returns a new CheckBoxColumn
        ''' </summary>
        Protected Overrides Function GetDataGridViewColumn() As DataGridViewColumn
            Return New DataGridViewCheckBoxColumn
        End Function

        ''' <summary>
        ''' We use this to commit value as soon as possible
        ''' </summary>
        Private Sub OnCurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
            ' A check box cell normally commits only when focus leaves it. Ending the edit on the
            ' first change commits the toggle at once. The index test is needed because every
            ' check box column hooks the same grid event.
            If MyBase.Grid.CurrentCell.ColumnIndex = MyBase.Index Then
                MyBase.Grid.EndEdit()
            End If
        End Sub


    End Class

End Namespace
