Namespace Asn
    ''' <summary>
    ''' Marks a class encoded as an ASN.1 CHOICE: only the member that is set is encoded.
    ''' </summary>
    <System.AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
    Public NotInheritable Class AsnChoiceAttribute
        Inherits Attribute

    End Class
End Namespace
