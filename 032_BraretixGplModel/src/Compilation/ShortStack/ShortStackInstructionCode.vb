' Lists the ShortStack target's instructions in the same form as the Neuron Chip set: each
' member's value is its code, InstructionText gives the mnemonic, and InstructionStackModifier,
' where present, gives the stack figures. Many mnemonics match the Neuron Chip list, but the codes
' and several figures differ, so the two enums cannot be mapped onto each other by value or by
' copying attributes. Values are written partly in decimal and partly in hex, which matters when
' checking a new code against the existing ones.
Namespace Compilation.ShortStack

  Public Enum ShortStackInstructionCode
    ''' <summary>
    ''' Decimal and hex values are mixed. Subtraction 25 is &amp;H19, between SQRT &amp;H18 and XCH
    ''' &amp;H1A. Modulus 48 is &amp;H30, just above SWITCH &amp;H2F. MulDiv 54 is &amp;H36, just
    ''' below POW &amp;H37.
    ''' </summary>
    <StackBased.InstructionText("ADD")> <StackBased.InstructionStackModifier(-1)> Addition = 0
    <StackBased.InstructionText("SUB")> <StackBased.InstructionStackModifier(-1)> Subtraction = 25
    <StackBased.InstructionText("MUL")> <StackBased.InstructionStackModifier(-1)> Multiplication = 13
    <StackBased.InstructionText("MULDIV")> <StackBased.InstructionStackModifier(-2)> MulDiv = 54
    <StackBased.InstructionText("DIV")> <StackBased.InstructionStackModifier(-1)> Division = 5
    <StackBased.InstructionText("MOD")> <StackBased.InstructionStackModifier(-1)> Modulus = 48
    ''' <summary>
    ''' The humidity and air members fill &amp;H1C to &amp;H24 without a gap. DEWPOINT,
    ''' ACTVAPORPRESS and WETBULB carry -1; ENTHALPY through AIRDENSITY carry -2; SATVAPORPRESS
    ''' carries an explicit 0.
    ''' </summary>
    <StackBased.InstructionText("DEWPOINT")> <StackBased.InstructionStackModifier(-1)> DewPoint = &H1C
    <StackBased.InstructionText("ENTHALPY")> <StackBased.InstructionStackModifier(-2)> Enthalpy = &H1D
    <StackBased.InstructionText("RELHUMIDITY")> <StackBased.InstructionStackModifier(-2)> RelativeHumidity = &H1E
    <StackBased.InstructionText("ABSHUMIDITY")> <StackBased.InstructionStackModifier(-2)> AbsoluteHumidity = &H1F
    <StackBased.InstructionText("HUMIDITYRATIO")> <StackBased.InstructionStackModifier(-2)> HumidityRatio = &H20
    <StackBased.InstructionText("AIRDENSITY")> <StackBased.InstructionStackModifier(-2)> AirDensity = &H21
    <StackBased.InstructionText("SATVAPORPRESS")> <StackBased.InstructionStackModifier(0)> SaturationVaporPressure = &H22
    <StackBased.InstructionText("ACTVAPORPRESS")> <StackBased.InstructionStackModifier(-1)> ActualVaporPressure = &H23
    <StackBased.InstructionText("WETBULB")> <StackBased.InstructionStackModifier(-1)> WetBulb = &H24
    ''' <summary>
    ''' HeatIndex is decimal 37, which is &amp;H25. This places it right after WETBULB &amp;H24 and
    ''' before ABS &amp;H26.
    ''' </summary>
    <StackBased.InstructionText("HEATINDEX")> <StackBased.InstructionStackModifier(-1)> HeatIndex = 37
    <StackBased.InstructionText("SQRT")> SquareRoot = &H18
    <StackBased.InstructionText("ABS")> Absolute = &H26
    ''' <summary>
    ''' Minimum and Maximum share the value &amp;H2B, the mnemonic MINMAX and the same modifier.
    ''' This is the only shared value here, so Enum.GetName on &amp;H2B may return either name with
    ''' identical attribute data.
    ''' </summary>
    <StackBased.InstructionText("MINMAX")> <StackBased.InstructionStackModifier(0, 1, 127, True)> Minimum = &H2B
    <StackBased.InstructionText("MINMAX")> <StackBased.InstructionStackModifier(0, 1, 127, True)> Maximum = &H2B
    <StackBased.InstructionText("AVG")> <StackBased.InstructionStackModifier(0, 1, 65535, True)> Average = &H2C
    <StackBased.InstructionText("LIMIT")> <StackBased.InstructionStackModifier(-2)> Limit = &H2D
    <StackBased.InstructionText("LINEAR")> <StackBased.InstructionStackModifier(-4)> Linear = &H2E
    ''' <summary>
    ''' INCREMENT and DECREMENT carry no stack modifier, like SQRT, ABS, MOVE, XCH, NOT, BR,
    ''' BRSTART, NOP and the DEBUG members.
    ''' </summary>
    <StackBased.InstructionText("INCREMENT")> Increment = &H47
    <StackBased.InstructionText("DECREMENT")> Decrement = &H48
    <StackBased.InstructionText("PUSH")> <StackBased.InstructionStackModifier(1)> Push = &H14
    ''' <summary>
    ''' PUSHA carries an explicit 0 here, while the Neuron Chip PUSHA carries +1. POPA is -2 rather
    ''' than -1. POPAP, at -3, has no Neuron Chip counterpart.
    ''' </summary>
    <StackBased.InstructionText("PUSHA")> <StackBased.InstructionStackModifier(0)> PushDevice = &H15
    <StackBased.InstructionText("PUSHR")> <StackBased.InstructionStackModifier(1)> PushReverse = &H17
    <StackBased.InstructionText("PUSHD")> <StackBased.InstructionStackModifier(1)> PushData = &H16
    <StackBased.InstructionText("MOVE")> Move = &H35
    <StackBased.InstructionText("POP")> <StackBased.InstructionStackModifier(-1)> Pop = &H11
    <StackBased.InstructionText("POPA")> <StackBased.InstructionStackModifier(-2)> PopDevice = &H12
    <StackBased.InstructionText("POPAP")> <StackBased.InstructionStackModifier(-3)> PopDeviceWithPriority = &H40
    <StackBased.InstructionText("POPR")> <StackBased.InstructionStackModifier(-1)> PopReverse = &H13
    <StackBased.InstructionText("XCH")> Exchange = &H1A
    <StackBased.InstructionText("DROP")> <StackBased.InstructionStackModifier(-1)> Drop = &H6
    <StackBased.InstructionText("DROPX")> <StackBased.InstructionStackModifier(0, 0, 65535, True)> DropCount = &H7
    ''' <summary>
    ''' PUSHMP and POPMP differ only in the second argument, 1 against -1. RDLMO and WRLMO use the
    ''' same pairing, with 255 in place of 65535.
    ''' </summary>
    <StackBased.InstructionText("PUSHMP")> <StackBased.InstructionStackModifier(1, 1, 65535, True)> PushMultiple = &H4D
    <StackBased.InstructionText("POPMP")> <StackBased.InstructionStackModifier(1, -1, 65535, True)> PopMultiple = &H4C
    <StackBased.InstructionText("BR")> Branch = &H2
    <StackBased.InstructionText("BRZ")> <StackBased.InstructionStackModifier(-1)> BranchZero = &H4
    <StackBased.InstructionText("BRNZ")> <StackBased.InstructionStackModifier(-1)> BranchNotZero = &H3
    ''' <summary>
    ''' BRSTART is &amp;H41 and carries no modifier, like BR.
    ''' </summary>
    <StackBased.InstructionText("BRSTART")> BranchToStart = &H41
    <StackBased.InstructionText("AND")> <StackBased.InstructionStackModifier(-1)> [And] = &H1
    <StackBased.InstructionText("OR")> <StackBased.InstructionStackModifier(-1)> [Or] = &H10
    <StackBased.InstructionText("BWAND")> <StackBased.InstructionStackModifier(-1)> BitwiseAnd = &H31
    <StackBased.InstructionText("BWOR")> <StackBased.InstructionStackModifier(-1)> BitwiseOr = &H32
    <StackBased.InstructionText("SHLEFT")> <StackBased.InstructionStackModifier(-1)> BitShiftLeft = &H33
    <StackBased.InstructionText("SHRIGHT")> <StackBased.InstructionStackModifier(-1)> BitShiftRight = &H34
    ''' <summary>
    ''' NOT is &amp;H46 here, while &amp;HF in this enum is NOTEG.
    ''' </summary>
    <StackBased.InstructionText("NOT")> [Not] = &H46
    <StackBased.InstructionText("XOR")> <StackBased.InstructionStackModifier(-1)> [Xor] = &H1B
    <StackBased.InstructionText("SWITCH")> <StackBased.InstructionStackModifier(0, 0, 65535, True)> [Switch] = &H2F

    ''' <summary>
    ''' The comparisons again take &amp;H8 to &amp;HC, but NOTEG is &amp;HF, and &amp;H10 is OR in
    ''' this enum.
    ''' </summary>
    <StackBased.InstructionText("EGU")> <StackBased.InstructionStackModifier(-1)> Equal = &H8
    <StackBased.InstructionText("GRTHAN")> <StackBased.InstructionStackModifier(-1)> GreaterThan = &H9
    <StackBased.InstructionText("GROEG")> <StackBased.InstructionStackModifier(-1)> GreaterOrEqual = &HA
    <StackBased.InstructionText("LEOEG")> <StackBased.InstructionStackModifier(-1)> LessOrEqual = &HB
    <StackBased.InstructionText("LETHAN")> <StackBased.InstructionStackModifier(-1)> LessThan = &HC
    <StackBased.InstructionText("NOTEG")> <StackBased.InstructionStackModifier(-1)> NotEqual = &HF

    ''' <summary>
    ''' ISNULL, LN, LOG, the six trigonometric members and CONVERT carry an explicit 0, where SQRT
    ''' and ABS carry no attribute. LN through ATAN fill &amp;H38 to &amp;H3F in order.
    ''' </summary>
    <StackBased.InstructionText("ISNULL")> <StackBased.InstructionStackModifier(0)> IsNull = &H4A
    ''' <summary>
    ''' POW carries -1, like the other two-operand arithmetic members.
    ''' </summary>
    <StackBased.InstructionText("POW")> <StackBased.InstructionStackModifier(-1)> Power = &H37
    <StackBased.InstructionText("LN")> <StackBased.InstructionStackModifier(0)> NaturalLog = &H38
    <StackBased.InstructionText("LOG")> <StackBased.InstructionStackModifier(0)> Log = &H39
    <StackBased.InstructionText("SIN")> <StackBased.InstructionStackModifier(0)> Sine = &H3A
    <StackBased.InstructionText("COS")> <StackBased.InstructionStackModifier(0)> Cosine = &H3B
    <StackBased.InstructionText("TAN")> <StackBased.InstructionStackModifier(0)> Tangent = &H3C
    <StackBased.InstructionText("ASIN")> <StackBased.InstructionStackModifier(0)> ArcSine = &H3D
    <StackBased.InstructionText("ACOS")> <StackBased.InstructionStackModifier(0)> ArcCosine = &H3E
    <StackBased.InstructionText("ATAN")> <StackBased.InstructionStackModifier(0)> ArcTangent = &H3F
    <StackBased.InstructionText("CONVERT")> <StackBased.InstructionStackModifier(0)> Conversion = &H4B

    <StackBased.InstructionText("DEBUGSET")> AccumulateDebugValue = &H27
    <StackBased.InstructionText("DEBUGSEND")> SendDebugMessage = &H28
    <StackBased.InstructionText("GETRTC")> <StackBased.InstructionStackModifier(1)> ReadRealTimeClock = &H29
    <StackBased.InstructionText("SCANTIME")> <StackBased.InstructionStackModifier(1)> GetScanTime = &H2A
    ''' <summary>
    ''' SETTIMER carries -3, the same figure as POPAP and the largest single-argument drop after
    ''' LINEAR's -4.
    ''' </summary>
    <StackBased.InstructionText("SETTIMER")> <StackBased.InstructionStackModifier(-3)> SetTimerValue = &H49
    <StackBased.InstructionText("RDPER")> <StackBased.InstructionStackModifier(1)> ReadPersistentData = &H42
    <StackBased.InstructionText("WRPER")> <StackBased.InstructionStackModifier(-1)> WritePersistentData = &H43
    <StackBased.InstructionText("RDPERFLAG")> <StackBased.InstructionStackModifier(1)> ReadResetPersistentValueFlag = &H44

    ''' <summary>
    ''' NoOperation is decimal 14, which is &amp;HE, between MUL &amp;HD and NOTEG &amp;HF.
    ''' </summary>
    <StackBased.InstructionText("NOP")> NoOperation = 14
    ''' <summary>
    ''' LoadDynamicConfig is decimal 78, which is &amp;H4E, between PUSHMP &amp;H4D and RDLMO
    ''' &amp;H4F. Its modifier has first and second arguments of 0, like DROPX and SWITCH, but 255
    ''' as the third.
    ''' </summary>
    <StackBased.InstructionText("LOADCFG")> <StackBased.InstructionStackModifier(0, 0, 255, True)> LoadDynamicConfig = 78
    ''' <summary>
    ''' Reads (or writes) a LonMark object's field; parameter 1 is the count of values pushed
    ''' before it, which the instruction takes off the stack. A read leaves the value read.
    ''' </summary>
    <StackBased.InstructionText("RDLMO")> <StackBased.InstructionStackModifier(1, 1, 255, True)> ReadLonMarkObject = &H4F
    ''' <summary>
    ''' WRLMO, at &amp;H50, is the highest code here. &amp;H45 is the only value from 0 to &amp;H50
    ''' that no member has.
    ''' </summary>
    <StackBased.InstructionText("WRLMO")> <StackBased.InstructionStackModifier(1, -1, 255, True)> WriteLonMarkObject = &H50


  End Enum

End Namespace
