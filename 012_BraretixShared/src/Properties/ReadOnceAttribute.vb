Namespace Properties

    ''' <summary>
    ''' Attribute used to indicate if a property can be read once
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class ReadOnceAttribute : Inherits Attribute

    End Class 'ReadOnceAttribute

End Namespace 'Braretix.Shared.Properties
