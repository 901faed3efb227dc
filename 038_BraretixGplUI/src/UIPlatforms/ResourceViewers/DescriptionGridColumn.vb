Namespace UIPlatforms.ResourceViewers

    ''' <summary>
    ''' An editable text column bound to the resource's Description.
    ''' </summary>
    Public Class DescriptionGridColumn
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

            ' Refreshes when properties change, so outside edits to the description show up.
            MyBase.RefreshOnPropertyChange = True
        End Sub

        ''' <summary>
        ''' gets the value of the column from a resourceWrapper
        ''' </summary>
        Public Overrides Function GetValue(resourceWrapper As ResourceWrapper) As Object
            Return resourceWrapper.Resource.Description
        End Function

        ''' <summary>
        ''' Sets the value of the column in the management objects
        ''' </summary>
        Public Overrides Sub SetValue(resourceWrapper As ResourceWrapper, value As Object)
            ' CStr turns Nothing into Nothing. Values that are not strings are converted by the
            ' usual Visual Basic rules.
            resourceWrapper.Resource.Description = CStr(value)
        End Sub

    End Class

End Namespace
