Namespace Properties

    ''' <summary>
    ''' Defines an assertion attribute attached to a property
    ''' </summary>
    Public Interface IBooleanAttribute

        ''' <summary>
        ''' IsTrue is the only value the attribute exposes.
        ''' </summary>
        ReadOnly Property IsTrue() As Boolean

    End Interface
End Namespace
