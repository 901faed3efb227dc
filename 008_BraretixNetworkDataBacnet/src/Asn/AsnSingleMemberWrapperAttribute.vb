Namespace Asn
    ''' <summary>
    ''' Marks a class that only boxes its first member: the member is encoded in place of the class.
    ''' </summary>
    <System.AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
    Public NotInheritable Class AsnSingleMemberWrapperAttribute
        Inherits Attribute

    End Class
End Namespace
