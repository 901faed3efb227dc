' Fields of a variable's type line: a Snvt index from 0 to 255, and a three-character element
' count with default "  0" and separator " * ".
Imports Braretix.Common

Namespace Lon.Xif
    ''' <summary>
    ''' Enumeration of variable type info
    ''' </summary>
    Public Enum VariableTypeInfo
        <LinkTypeRange(VariableTypeInfo.SnvtIndex, "Snvt Index", GetType(Byte), 0, 255)> SnvtIndex

        <StringValue(VariableTypeInfo.ElementCount, "Element Count", 3, "  0")> <FieldSeparator(" * ")> ElementCount
    End Enum
End Namespace
