Imports Braretix.Gpl.Model.Configuration.NeuronChip

Namespace UIPlatforms.ResourceViewers.NeuronChip

    ''' <summary>
    ''' Shows and edits whether a resource is commissioned.
    ''' </summary>
    Public Class CommissionnedGridColumn
        Inherits CheckBoxGridColumn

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
        End Sub

        ''' <summary>
        ''' gets the value of the column from a resourceWrapper
        ''' </summary>
        Public Overrides Function GetValue(resourceWrapper As ResourceWrapper) As Object

            ' A resource that does not implement ICommissionnable shows unchecked, and writes to
            ' it are ignored.
            If TypeOf (resourceWrapper.Resource) Is ICommissionnable Then
                Return CType(resourceWrapper.Resource, ICommissionnable).Commissionned
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Sets the value of the column in the management objects
        ''' </summary>
        Public Overrides Sub SetValue(resourceWrapper As ResourceWrapper, value As Object)
            If TypeOf (resourceWrapper.Resource) Is ICommissionnable Then
                ' CBool turns Nothing into False and accepts "True" or "False". Other text throws
                ' InvalidCastException.
                CType(resourceWrapper.Resource, ICommissionnable).Commissionned = CBool(value)
            End If
        End Sub

    End Class

End Namespace
