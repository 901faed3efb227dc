' Attribute carrying no data that can be placed only on properties.
Namespace Shapes.Blocks
<AttributeUsage(AttributeTargets.Property)>
Public Class CompilationTriggerAttribute
    Inherits Attribute
    Public Sub New()
    End Sub
End Class
End Namespace
