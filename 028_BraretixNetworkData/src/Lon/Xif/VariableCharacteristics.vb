' Describes the parts of a variable's characteristics, numbered 0 to 4. Type links to XifDataType,
' Offset ranges from 0 to 7, Size and ArraySize range from 0 to 31 as Byte, and SignedFlag is a
' boolean with two texts.
Imports Braretix.Common

Namespace Lon.Xif
    ''' <summary>
    ''' Enumeration of variable charactheristic
    ''' </summary>
    Public Enum VariableCharacteristics
        <LinkType(VariableCharacteristics.Type, "Type", GetType(XifDataType))> Type
        <LinkTypeRange(VariableCharacteristics.Offset, "Offset", GetType(Byte), 0, 7)> Offset
        <LinkTypeRange(VariableCharacteristics.Size, "Size", GetType(Byte), 0, 31)> Size
        <BooleanValue(VariableCharacteristics.SignedFlag, "SignedFlag", "Unsigned or non applicable", "Signed")> SignedFlag
        <LinkTypeRange(VariableCharacteristics.ArraySize, "Array Size", GetType(Byte), 0, 31)> ArraySize
    End Enum
End Namespace
