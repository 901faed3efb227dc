Namespace Asn
    ''' <summary>
    ''' Marks a list member encoded as an ASN.1 SEQUENCE OF its elements.
    ''' </summary>
    <System.AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
    Public NotInheritable Class AsnSequenceOfAttribute
        Inherits AsnMemberAttribute

    End Class
End Namespace
