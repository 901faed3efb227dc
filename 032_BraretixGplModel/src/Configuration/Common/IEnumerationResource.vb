Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Properties

Namespace Configuration.Common
    ''' <summary>
    ''' Enumeration is read-write, while its ResourceProperty and the default value property are
    ''' read-only; IsEnumActive reports whether the Enumeration is active.
    ''' </summary>
    Public Interface IEnumerationResource

        ''' <summary>
        ''' Gets or sets the Enumeration value.
        ''' </summary>
        ''' <returns></returns>
        Property Enumeration As Enumeration

        ''' <summary>
        ''' Gets whether or not the Enumeration object is active.
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property IsEnumActive As Boolean

        ''' <summary>
        ''' Gets the Enumeration Resource Property object
        ''' </summary>
        ReadOnly Property EnumerationProperty As ResourceProperty

        ''' <summary>
        ''' Gets the default value object
        ''' </summary>
        ReadOnly Property DefaultValueProperty As ResourceProperty
    End Interface
End Namespace
