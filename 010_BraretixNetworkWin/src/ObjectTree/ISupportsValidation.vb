Namespace ObjectTree

    ''' <summary>
    ''' Defines an object that supports logic state validation.
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ISupportsValidation

        ''' <summary>
        ''' Indicates that the object of a property wrapper has changed.
        ''' </summary>
        ''' <remarks></remarks>
        Sub Validate()

    End Interface

End Namespace
