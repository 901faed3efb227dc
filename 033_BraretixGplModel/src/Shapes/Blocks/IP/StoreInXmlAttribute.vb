Namespace Shapes.Blocks.IP

    ''' <summary>
    ''' Marks a block property that is kept in the block's XML.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
    Public NotInheritable Class StoreInXmlAttribute
        Inherits Attribute
    End Class

End Namespace
