Namespace Asn
    ''' <summary>
    ''' Marks a member that may be absent from the encoding. A null optional member is left out, and a missing tag is no error when decoding.
    ''' </summary>
    <System.AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
    Public NotInheritable Class AsnOptionalAttribute
        Inherits Attribute

    End Class
End Namespace
