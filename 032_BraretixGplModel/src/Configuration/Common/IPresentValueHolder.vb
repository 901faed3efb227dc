Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Configuration.Common
    ''' <summary>
    ''' Used to provide present value data from point resource.
    ''' </summary>
    Public Interface IPresentValueHolder
        ''''<summary>
        ''' Gets actual value which needs to be present
        ''' </summary>
        ''' <returns></returns>
        Function [GetValue]() As Object

        ''''<summary>
        ''' Gets value formatted (for ex. from binary format to string representing this value) which needs to be present
        ''' </summary>
        ''' <returns></returns>
        Function [GetFormattedValue]() As String

        ''' <summary>
        ''' Gets value <see cref="PortFormat"/> which needs to be present.
        ''' </summary>
        ''' <returns></returns>
        Function [GetFormat]() As PortFormat
    End Interface
End Namespace
