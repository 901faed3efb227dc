Namespace Lon.Drf
''' <summary>
''' Serves as a container for global changes to DRF options. Multiple DRF modules can simultaneously use the same
''' set of options.
''' </summary>
Public Class DrfOptions

    ''' <summary>
    ''' Field separator for multiple field output. The default separator is a pipe ("|").
    ''' </summary>
    Public Property FieldSeparator As String = "|"

    ''' <summary>
    ''' Indicates whether the raw value of a property should be validated for type and range. Default enabled.
    ''' </summary>
    Public Property RawValueValidationEnabled As Boolean = True

End Class
End Namespace
