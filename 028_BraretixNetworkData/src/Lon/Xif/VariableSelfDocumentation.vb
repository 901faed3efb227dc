' Lists the parts of a variable's self-documentation, numbered 0 to 5, each with a FieldSeparator.
' The object number takes "@", brackets surround the array size, and ";" precedes the free text.
' The manufacturer marker, the member number and the changeable marker take an empty separator.
Imports Braretix.Common

Namespace Lon.Xif
    ''' <summary>
    ''' Enumeration of varaible self documentation elements
    ''' </summary>
    Public Enum VariableSelfDocumentation
        <FieldSeparator("@")> <LinkTypeRange(VariableSelfDocumentation.LonMarkObjectNumber, "LonMarkObject Index", GetType(UInt16), 0, 65535)> LonMarkObjectNumber

        ''' <summary>
        ''' ManufacturerAssigned maps its two states to the texts | and #.
        ''' </summary>
        <FieldSeparator("")> <BooleanValue(VariableSelfDocumentation.ManufacturerAssigned, "Manufacturer Assigned", "|", "#", True, True)> ManufacturerAssigned

        <FieldSeparator("")> <LinkTypeRange(VariableSelfDocumentation.LonMarkObjectMemberNumber, "LonMarkObject Member Number", GetType(UInt16), 0, 65535)> LonMarkObjectMemberNumber

        <FieldSeparator("[", "]")> <LinkTypeRange(VariableSelfDocumentation.LonMarkObjectArraySize, "LonMarkObject Array Size", GetType(Byte), 1, 255, 1)> LonMarkObjectArraySize

        <BooleanValue(VariableSelfDocumentation.VariableTypeChangeable, "Variable Type Changeable", "", "?", False, True)>
        <FieldSeparator("")> VariableTypeChangeable

        <FieldSeparator(";")> <StringValue(VariableSelfDocumentation.SelfDocumentation, "Self Documentation")> SelfDocumentation
    End Enum
End Namespace
