Namespace Properties

    ''' <summary>
    ''' Marks a field or a property as a network access.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
    Public NotInheritable Class NetworkAccessAttribute
        Inherits Attribute

    End Class

End Namespace
