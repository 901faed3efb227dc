' Lists the fields of a variable's dimension line, numbered 0 to 4: a Name of length 16 with the
' separator "VAR ", an Index from 0 to 4095, two rates capped at 250, and an array size of up to
' 255.
Imports Braretix.Common

Namespace Lon.Xif
    ''' <summary>
    ''' Enumeration of variable dimension
    ''' </summary>
    Public Enum VariableDimension
        <StringValue(VariableDimension.Name, "Name", 16)> <FieldSeparator("VAR ")> Name
        <LinkTypeRange(VariableDimension.Index, "Index", GetType(Integer), 0, 4095)> Index
        <LinkTypeRange(VariableDimension.AverageRate, "Average Rate", GetType(Byte), 0, 250, 0)> AverageRate
        <LinkTypeRange(VariableDimension.MaxRate, "Max Rate", GetType(Byte), 0, 250, 0)> MaxRate
        <LinkTypeRange(VariableDimension.ArraySize, "Array Size", GetType(Byte), 0, 255, 0)> ArraySize
    End Enum
End Namespace
