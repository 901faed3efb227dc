Namespace Asn
    ''' <summary>
    ''' Marks a class encoded as an ASN.1 SEQUENCE of its members.
    ''' </summary>
    <System.AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
    Public NotInheritable Class AsnSequenceAttribute
        Inherits Attribute

    End Class
End Namespace
