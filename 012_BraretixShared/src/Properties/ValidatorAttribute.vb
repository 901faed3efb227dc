Namespace Properties

    ''' <summary>
    ''' The validator base class
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=True)> _
    Public MustInherit Class ValidatorAttribute : Inherits Attribute

#Region " Public Methods "

        ''' <summary>
        ''' Validate the value.
        ''' </summary>
        ''' <param name="prop">The ObjectProperty be validated.</param>
        ''' <param name="value">The value to be validated.</param>
        ''' <returns>The (corrected if needed) value.</returns>
        ''' <remarks></remarks>
        Public MustOverride Function Validate(ByVal prop As ObjectProperty, ByVal value As Object) As Object

#End Region 'Public Methods

    End Class 'ValidatorAttribute

End Namespace 'Braretix.Shared.Properties
