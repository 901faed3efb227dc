Namespace Configuration.ShortStack
    ''' <summary>
    ''' Holds a default value whose format gives the units of the resource.
    ''' </summary>
    Public Interface IUnitHolder

        ''' <summary>
        ''' Gets the default value.
        ''' </summary>
        ReadOnly Property DefaultValue As ScalarProperty

    End Interface
End Namespace
