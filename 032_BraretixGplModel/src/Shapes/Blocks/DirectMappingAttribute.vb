Namespace Shapes.Blocks
''' <summary>
''' Names the block property a block member maps to directly. It holds no data and applies only
''' to properties.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class DirectMappingAttribute
    Inherits Attribute
    Public Sub New(ByVal propertyName As String)
    End Sub
End Class
End Namespace
