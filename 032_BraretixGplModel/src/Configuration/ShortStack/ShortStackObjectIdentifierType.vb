' Numbers the ShortStack object kinds and gives each valid kind a display text and, through
' MapToShortStackObject, the resource class that represents it. Valid kinds run from NumericValue
' 0 to SetpointConstant 10, while invalid is 255 and carries neither a mapping nor a text. Because
' 0 is NumericValue, an uninitialised variable of this type reads as a numeric value rather than
' as invalid.
Imports System.ComponentModel

Namespace Configuration.ShortStack
    Public Enum ShortStackObjectIdentifierType
        ''' <summary>
        ''' This member is declared first but numbered 255, so declaration order is not value order.
        ''' </summary>
        invalid = 255
        <Description("Numeric Value")>
        <MapToShortStackObject(GetType(ShortStackNumericValueResource))>
        NumericValue = 0
        <Description("Boolean Value")>
        <MapToShortStackObject(GetType(ShortStackBooleanValueResource))>
        BooleanValue = 1
        <Description("Enumeration Value")>
        <MapToShortStackObject(GetType(ShortStackEnumValueResource))>
        EnumerationValue = 2
        <Description("Numeric Constant")>
        <MapToShortStackObject(GetType(ShortStackNumericConstantResource))>
        NumericConstant = 3
        <Description("Boolean Constant")>
        <MapToShortStackObject(GetType(ShortStackBooleanConstantResource))>
        BooleanConstant = 4
        <Description("Enumeration Constant")>
        <MapToShortStackObject(GetType(ShortStackEnumConstantResource))>
        EnumerationConstant = 5
        <Description("Hardware Input")>
        <MapToShortStackObject(GetType(ShortStackHardwareInputResource))>
        HardwareInput = 6
        <Description("Hardware Output")>
        <MapToShortStackObject(GetType(ShortStackHardwareOutputResource))>
        HardwareOutput = 7
        <Description("Network Variable Input")>
        <MapToShortStackObject(GetType(ShortStackNetworkVariableInputResource))>
        NetworkVariableInput = 8
        <Description("Network Variable Output")>
        <MapToShortStackObject(GetType(ShortStackNetworkVariableOutputResource))>
        NetworkVariableOutput = 9
        ''' <summary>
        ''' This is the last valid kind; a new kind needs a value outside 0 to 10 and 255, plus its
        ''' own mapping attribute.
        ''' </summary>
        <Description("Setpoint Constant")>
        <MapToShortStackObject(GetType(ShortStackSetpointConstantResource))>
        SetpointConstant = 10
    End Enum
End Namespace
