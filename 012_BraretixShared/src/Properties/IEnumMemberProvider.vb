Namespace Properties

    ''' <summary>
    ''' Exposes the member prvider for enumeration properties 
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IEnumMemberProvider


        ''' <summary>
        ''' NumericValue is a Double, so integer values beyond 2^53 lose precision.
        ''' </summary>
        Property NumericValue() As Double
        ''' <summary>
        ''' Returns the list of possible values
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetMembers() As List(Of PropertyEnumMember)
    End Interface
End Namespace
