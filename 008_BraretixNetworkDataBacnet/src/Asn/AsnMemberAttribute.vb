Namespace Asn
    ''' <summary>
    ''' Marks a field or property that AsnTypeInfo collects for encoding and decoding. The other
    ''' member attributes (tag number, order, sequence of, array) derive from it, so they mark the
    ''' member too.
    ''' </summary>
    <System.AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
    Public Class AsnMemberAttribute
        Inherits Attribute

    End Class
End Namespace
