Namespace Tools
    Public Interface IParameterInfo

        ReadOnly Property Value As String
        ReadOnly Property Quoted As Boolean

    End Interface

    Public Interface INamedParameterInfo
        Inherits IParameterInfo

        ReadOnly Property Name As String

    End Interface

    ''' <summary>
    ''' Turns objects into the text an <see cref="IStringFormattable"/> is written with.
    ''' </summary>
    Public Interface IStringFormatter

        Function FormatObjectString(ByVal obj As Object) As String

    End Interface

    Public Interface IStringFormattable

        Function GetFormattedString(ByVal formatter As IStringFormatter) As String

    End Interface
End Namespace
