' Gives each instruction of a stack-based program its numeric code, and through attributes a text
' mnemonic and a signed stack figure. The codes are set explicitly and do not follow declaration
' order, so members are grouped by kind while the numbers stay fixed. These groups are arithmetic,
' psychrometric, stack moves, branches, logic, comparisons, math, clock, persistence and
' resources. Moving or regrouping members changes no value, but renumbering one changes what every
' user of the enum sees for that instruction. For ENTHALPY, listed as 3 params and 1 result, the
' single-number figure is -2; for LINEAR, 5 params and 1 result, it is -4.
Imports Braretix.Gpl.Model.Compilation.StackBased

Namespace Compilation.IP
    ''' <summary>
    ''' Instruction code classification
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum IPInstructionCode

        ''' <summary>
        ''' The binary arithmetic codes each carry -1, the figure for two operands and one result.
        ''' Because ADD is 0, a default-initialised IPInstructionCode reads as Addition, not as
        ''' NoOperation (14).
        ''' </summary>
        <InstructionTextAttribute("ADD"), InstructionStackModifierAttribute(-1)> Addition = 0
        <InstructionTextAttribute("SUB"), InstructionStackModifierAttribute(-1)> Subtraction = 25
        <InstructionTextAttribute("MUL"), InstructionStackModifierAttribute(-1)> Multiplication = 13
        ''' <summary>
        ''' MulDiv's -2 is the same figure the three-parameter, one-result entries such as ENTHALPY
        ''' carry, twice the -1 of the other arithmetic codes.
        ''' </summary>
        <InstructionTextAttribute("MULDIV"), InstructionStackModifierAttribute(-2)> MulDiv = 54
        <InstructionTextAttribute("DIV"), InstructionStackModifierAttribute(-1)> Division = 5
        <InstructionTextAttribute("MOD"), InstructionStackModifierAttribute(-1)> Modulus = 48

        <InstructionTextAttribute("DEWPOINT"), InstructionStackModifierAttribute(-1)> DewPoint = 28 ' 2 params - 1 result
        <InstructionTextAttribute("ENTHALPY"), InstructionStackModifierAttribute(-2)> Enthalpy = 29 ' 3 params - 1 result
        <InstructionTextAttribute("RELHUMIDITY"), InstructionStackModifierAttribute(-2)> RelativeHumidity = 30 ' 3 params - 1 result
        <InstructionTextAttribute("ABSHUMIDITY"), InstructionStackModifierAttribute(-2)> AbsoluteHumidity = 31 ' 3 params - 1 result
        <InstructionTextAttribute("HUMIDITYRATIO"), InstructionStackModifierAttribute(-2)> HumidityRatio = 32 ' 3 params - 1 result
        <InstructionTextAttribute("AIRDENSITY"), InstructionStackModifierAttribute(-2)> AirDensity = 33 ' 3 params - 1 result
        ''' <summary>
        ''' Here 0 is the one-parameter, one-result figure (1 - 1 = 0). ISNULL, LN, LOG and the
        ''' trigonometric codes carry the same value.
        ''' </summary>
        <InstructionTextAttribute("SATVAPORPRESS"), InstructionStackModifierAttribute(0)> SaturationVaporPressure = 34 ' 1 params - 1 result
        <InstructionTextAttribute("ACTVAPORPRESS"), InstructionStackModifierAttribute(-1)> ActualVaporPressure = 35 ' 2 params - 1 result
        <InstructionTextAttribute("WETBULB"), InstructionStackModifierAttribute(-1)> WetBulb = 36 ' 2 params - 1 result
        <InstructionTextAttribute("HEATINDEX"), InstructionStackModifierAttribute(-1)> HeatIndex = 37 ' 2 params - 1 result

        <InstructionTextAttribute("SQRT")> SquareRoot = 24 ' 1 param - 1 result
        <InstructionTextAttribute("ABS")> Absolute = 38 ' 1 param - 1 result

        ''' <summary>
        ''' Minimum and Maximum share code 43 and the text MINMAX, so the value alone cannot tell
        ''' them apart. A Select Case enters whichever of the two Case branches comes first, and
        ''' converting 43 to a name yields only one of the two names.
        ''' </summary>
        <InstructionTextAttribute("MINMAX"), InstructionStackModifierAttribute(0, 1, 127, True)> Minimum = 43
        <InstructionTextAttribute("MINMAX"), InstructionStackModifierAttribute(0, 1, 127, True)> Maximum = 43
        ''' <summary>
        ''' This entry uses the four-argument form of the stack attribute. Minimum, Maximum,
        ''' Average, DropCount, PopMultiple, Switch and LoadDynamicConfig use it, all with True last
        ''' and with 127, 255 or 65535 as the third argument.
        ''' </summary>
        <InstructionTextAttribute("AVG"), InstructionStackModifierAttribute(0, 1, 65535, True)> Average = 44

        <InstructionTextAttribute("LIMIT"), InstructionStackModifierAttribute(-2)> Limit = 45 ' 3 params - 1 result
        <InstructionTextAttribute("LINEAR"), InstructionStackModifierAttribute(-4)> Linear = 46 ' 5 params - 1 result
        <InstructionTextAttribute("INCREMENT")> Increment = 71 ' no param - 1 result
        <InstructionTextAttribute("DECREMENT")> Decrement = 72 ' no param - 1 result
        <InstructionTextAttribute("FLOOR")> Floor = 80
        <InstructionTextAttribute("CEILING")> Ceiling = 81
        <InstructionTextAttribute("ROUND"), InstructionStackModifierAttribute(-1)> Round = 82

        ''' <summary>
        ''' PUSH, PUSHR and PUSHD add one entry (+1), while PUSHA is 0. The pops mirror this: POP is
        ''' -1, POPA -2 and POPAP -3, one below POPA.
        ''' </summary>
        <InstructionTextAttribute("PUSH"), InstructionStackModifierAttribute(1)> Push = 20
        <InstructionTextAttribute("PUSHA"), InstructionStackModifierAttribute(0)> PushDevice = 21
        <InstructionTextAttribute("PUSHR"), InstructionStackModifierAttribute(1)> PushReverse = 23
        <InstructionTextAttribute("PUSHD"), InstructionStackModifierAttribute(1)> PushData = 22

        <InstructionTextAttribute("MOVE")> Move = 53

        <InstructionTextAttribute("POP"), InstructionStackModifierAttribute(-1)> Pop = 17
        <InstructionTextAttribute("POPA"), InstructionStackModifierAttribute(-2)> PopDevice = 18
        <InstructionTextAttribute("POPAP"), InstructionStackModifierAttribute(-3)> PopDeviceWithPriority = 64
        <InstructionTextAttribute("POPR"), InstructionStackModifierAttribute(-1)> PopReverse = 19

        <InstructionTextAttribute("XCH")> Exchange = 26 ' Swap 2 values on stack
        <InstructionTextAttribute("DROP"), InstructionStackModifierAttribute(-1)> Drop = 6

        <InstructionTextAttribute("DROPX"), InstructionStackModifierAttribute(0, 0, 65535, True)> DropCount = 7

        ''' <summary>
        ''' PopMultiple is the only four-argument entry with a negative second argument (-1), and
        ''' its first argument is 1 where the others have 0.
        ''' </summary>
        <InstructionTextAttribute("POPMP"), InstructionStackModifierAttribute(1, -1, 65535, True)> PopMultiple = 76

        ''' <summary>
        ''' Among the branches, only BRZ and BRNZ take a value off the stack (-1: one parameter, no
        ''' result). BR and BRSTART carry no stack attribute. BRNZ is 3 and BRZ is 4, the reverse of
        ''' their declaration order.
        ''' </summary>
        <InstructionTextAttribute("BR")> Branch = 2
        <InstructionTextAttribute("BRZ"), InstructionStackModifierAttribute(-1)> BranchZero = 4 ' 1 param - no result
        <InstructionTextAttribute("BRNZ"), InstructionStackModifierAttribute(-1)> BranchNotZero = 3 ' 1 param - no result
        <InstructionTextAttribute("BRSTART")> BranchToStart = 65

        ''' <summary>
        ''' Logical AND and OR (1, 16) and bitwise BWAND and BWOR (49, 50) are separate codes with
        ''' distinct mnemonics, each at -1.
        ''' </summary>
        <InstructionTextAttribute("AND"), InstructionStackModifierAttribute(-1)> [And] = 1
        <InstructionTextAttribute("OR"), InstructionStackModifierAttribute(-1)> [Or] = 16
        <InstructionTextAttribute("BWAND"), InstructionStackModifierAttribute(-1)> BitwiseAnd = 49
        <InstructionTextAttribute("BWOR"), InstructionStackModifierAttribute(-1)> BitwiseOr = 50
        <InstructionTextAttribute("SHLEFT"), InstructionStackModifierAttribute(-1)> BitShiftLeft = 51 ' 2 params - 1 result
        <InstructionTextAttribute("SHRIGHT"), InstructionStackModifierAttribute(-1)> BitShiftRight = 52 ' 2 params - 1 result
        <InstructionTextAttribute("NOT")> [Not] = 70
        <InstructionTextAttribute("XOR"), InstructionStackModifierAttribute(-1)> [Xor] = 27 ' 2 params - 1 result

        <InstructionTextAttribute("SWITCH"), InstructionStackModifierAttribute(0, 0, 65535, True)> Switch = 47 ' x params - 1 result

        ''' <summary>
        ''' The six comparisons take codes 8 to 12 and 15, skipping 13 and 14, which belong to MUL
        ''' and NOP. Each carries -1: two operands, one result.
        ''' </summary>
        <InstructionTextAttribute("EGU"), InstructionStackModifierAttribute(-1)> Equal = 8
        <InstructionTextAttribute("GRTHAN"), InstructionStackModifierAttribute(-1)> GreaterThan = 9
        <InstructionTextAttribute("GROEG"), InstructionStackModifierAttribute(-1)> GreaterOrEqual = 10
        <InstructionTextAttribute("LEOEG"), InstructionStackModifierAttribute(-1)> LessOrEqual = 11
        <InstructionTextAttribute("LETHAN"), InstructionStackModifierAttribute(-1)> LessThan = 12
        <InstructionTextAttribute("NOTEG"), InstructionStackModifierAttribute(-1)> NotEqual = 15

        ' Tells if the value on top of the stack is null or not
        <InstructionTextAttribute("ISNULL"), InstructionStackModifierAttribute(0)> IsNull = 74

        <InstructionTextAttribute("POW"), InstructionStackModifierAttribute(-1)> Power = 55 ' A ^ B
        <InstructionTextAttribute("LN"), InstructionStackModifierAttribute(0)> NaturalLog = 56 ' Natural log of A
        <InstructionTextAttribute("LOG"), InstructionStackModifierAttribute(0)> Log = 57 ' base 10 log of A
        <InstructionTextAttribute("SIN"), InstructionStackModifierAttribute(0)> Sine = 58
        <InstructionTextAttribute("COS"), InstructionStackModifierAttribute(0)> Cosine = 59
        <InstructionTextAttribute("TAN"), InstructionStackModifierAttribute(0)> Tangent = 60
        <InstructionTextAttribute("ASIN"), InstructionStackModifierAttribute(0)> ArcSine = 61
        <InstructionTextAttribute("ACOS"), InstructionStackModifierAttribute(0)> ArcCosine = 62
        <InstructionTextAttribute("ATAN"), InstructionStackModifierAttribute(0)> ArcTangent = 63

        <InstructionTextAttribute("CONVERT"), InstructionStackModifierAttribute(0)> Conversion = 75 ' 2 params - 1 result


        <InstructionTextAttribute("DEBUGSET")> AccumulateDebugValue = 39 ' 1 parameter - no result
        <InstructionTextAttribute("DEBUGSEND")> SendDebugMessage = 40 ' no parameter - no result

        <InstructionTextAttribute("GETRTC"), InstructionStackModifierAttribute(1)> ReadRealTimeClock = 41 ' 1 parameter - 1 result
        <InstructionTextAttribute("SCANTIME"), InstructionStackModifierAttribute(1)> GetScanTime = 42 ' No parameter - 1 result

        ''' <summary>
        ''' The -3 here matches the three parameters and no result listed beside it.
        ''' </summary>
        <InstructionTextAttribute("SETTIMER"), InstructionStackModifierAttribute(-3)> SetTimerValue = 73 ' 3 params - no result

        <InstructionTextAttribute("RDPER"), InstructionStackModifierAttribute(1)> ReadPersistentData = 66 ' 1 parameter - 1 result
        <InstructionTextAttribute("WRPER"), InstructionStackModifierAttribute(-1)> WritePersistentData = 67 ' 3 params - no result
        <InstructionTextAttribute("RDPERFLAG"), InstructionStackModifierAttribute(1)> ReadResetPersistentValueFlag = 68 ' No parameter - 1 result

        <InstructionTextAttribute("NOP")> NoOperation = 14

        <InstructionTextAttribute("LOADCFG"), InstructionStackModifierAttribute(0, 0, 255, True)> LoadDynamicConfig = 78

        <InstructionTextAttribute("WEATHER"), InstructionStackModifierAttribute(0)> Weather = 79 ' 1 param - 1 result

        <InstructionTextAttribute("RDRESPROP"), InstructionStackModifierAttribute(0)> ReadResourceProperty = 83 ' 1 param (resource index) - 1 result
        ''' <summary>
        ''' The -2 here matches two parameters, value and resource index, with no result. RDRESPROP
        ''' above sits at 0: one index in, one value out.
        ''' </summary>
        <InstructionTextAttribute("WRRESPROP"), InstructionStackModifierAttribute(-2)> WriteResourceProperty = 84 ' 2 params (value, resource index) - no result
    End Enum
End Namespace
