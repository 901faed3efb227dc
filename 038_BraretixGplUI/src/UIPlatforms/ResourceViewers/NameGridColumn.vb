Namespace UIPlatforms.ResourceViewers

    ''' <summary>
    ''' An editable column showing the wrapper's Name.
    ''' </summary>
    Public Class NameGridColumn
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

            MyBase.RefreshOnPropertyChange = True
        End Sub

        ''' <summary>
        ''' gets the value of the column from a resourceWrapper
        ''' </summary>
        Public Overrides Function GetValue(resourceWrapper As ResourceWrapper) As Object
            Return resourceWrapper.Name
        End Function

        ''' <summary>
        ''' Sets the value of the column in the management objects
        ''' </summary>
        Public Overrides Sub SetValue(resourceWrapper As ResourceWrapper, value As Object)
            ' Null and empty are stored as an empty string. Other text is trimmed, so "  Pump A "
            ' becomes "Pump A".
            If String.IsNullOrEmpty(CStr(value)) Then
                value = String.Empty
            Else
                value = CStr(value).Trim
            End If

            resourceWrapper.Name = CStr(value)
        End Sub

    End Class

End Namespace
