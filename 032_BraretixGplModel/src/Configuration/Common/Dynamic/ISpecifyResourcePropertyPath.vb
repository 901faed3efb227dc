Imports Braretix.Shared.Properties

Namespace Configuration.Common.Dynamic
    ''' <summary>
    ''' Tag Interface to specify which Resource Property is supported by the inheriting class
    ''' </summary>
    Public Interface ISpecifyResourcePropertyPath
        ''' <summary>
        ''' Get the propertyPath Property of the dynamic config
        ''' </summary>
        ReadOnly Property PropertyPathProperty As ObjectProperty

        ''' <summary>
        ''' Returns true if the property is supported by the module
        ''' </summary>
        Function IsPropertySupported(prop As ObjectProperty) As Boolean


    End Interface

End Namespace
