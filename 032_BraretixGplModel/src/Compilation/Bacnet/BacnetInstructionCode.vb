' Maps each BACnet instruction to its numeric token offset, and tags each member with its mnemonic
' and, usually, with the change it makes to the evaluation stack. Members are grouped by purpose
' rather than by value, so the values are scattered; because every value is set explicitly,
' reordering members changes nothing, while changing a value changes the emitted offset. Members
' without an InstructionStackModifier leave the stack effect to whatever default the code reading
' these attributes applies.
Imports Braretix.Gpl.Model.Compilation.StackBased

Namespace Compilation.Bacnet

	''' <summary>
	'''   Allows to determine to which instruction an opcode belongs.
	''' </summary>
	''' <remarks>The value of the members represents the BACnet token offset.</remarks>
	Public Enum BacnetInstructionCode

#Region "Math"

		''' <summary>
		''' The two-operand operations carry -1, for example two values in and one result out. The
		''' mnemonic can differ from the member name, as in EGU for Equal further down.
		''' </summary>
		<InstructionText("ADD")>
		<InstructionStackModifier(-1)>
		Addition = 0
		<InstructionText("SUB")>
		<InstructionStackModifier(-1)>
		Subtraction = 25
		<InstructionText("MUL")>
		<InstructionStackModifier(-1)>
		Multiplication = 13
		''' <summary>
		''' This carries -2, one lower than the two-operand operations, so MULDIV takes one more
		''' value off the stack than ADD or MUL.
		''' </summary>
		<InstructionText("MULDIV")>
		<InstructionStackModifier(-2)>
		MulDiv = 54
		<InstructionText("DIV")>
		<InstructionStackModifier(-1)>
		Division = 5
		<InstructionText("MOD")>
		<InstructionStackModifier(-1)>
		Modulus = 48
		<InstructionText("DEWPOINT")>
		<InstructionStackModifier(-1)>
		DewPoint = 28
		<InstructionText("ENTHALPY")>
		<InstructionStackModifier(-2)>
		Enthalpy = 29
		<InstructionText("RELHUMIDITY")>
		<InstructionStackModifier(-2)>
		RelativeHumidity = 30
		<InstructionText("ABSHUMIDITY")>
		<InstructionStackModifier(-2)>
		AbsoluteHumidity = 31
		<InstructionText("HUMIDITYRATIO")>
		<InstructionStackModifier(-2)>
		HumidityRatio = 32
		<InstructionText("AIRDENSITY")>
		<InstructionStackModifier(-2)>
		AirDensity = 33
		''' <summary>
		''' This is the only psychrometric entry here with 0, so it leaves the stack depth
		''' unchanged, unlike its neighbours at -1 and -2.
		''' </summary>
		<InstructionText("SATVAPORPRESS")>
		<InstructionStackModifier(0)>
		SaturationVaporPressure = 34
		<InstructionText("ACTVAPORPRESS")>
		<InstructionStackModifier(-1)>
		ActualVaporPressure = 35
		<InstructionText("WETBULB")>
		<InstructionStackModifier(-1)>
		WetBulb = 36
		<InstructionText("HEATINDEX")>
		<InstructionStackModifier(-1)>
		HeatIndex = 37
		''' <summary>
		''' No stack modifier is declared, so its stack effect comes from the default of the
		''' attribute reader.
		''' </summary>
		<InstructionText("SQRT")>
		SquareRoot = 24
		<InstructionText("ABS")>
		Absolute = 38
		''' <summary>
		''' Minimum and Maximum share the value 43 and the text MINMAX, so code that maps 43 back to
		''' a member cannot tell them apart. Only the source-level name differs.
		''' </summary>
		<InstructionText("MINMAX")>
		<InstructionStackModifier(0, 1, 127, True)>
		Minimum = 43
		<InstructionText("MINMAX")>
		<InstructionStackModifier(0, 1, 127, True)>
		Maximum = 43
		''' <summary>
		''' This uses the same four-argument form as MINMAX, but its third argument is 65535 instead
		''' of 127.
		''' </summary>
		<InstructionText("AVG")>
		<InstructionStackModifier(0, 1, 65535, True)>
		Average = 44
		<InstructionText("LIMIT")>
		<InstructionStackModifier(-2)>
		Limit = 45
		''' <summary>
		''' At -4 this nets the largest removal in the enum, three more values than a two-operand
		''' operation.
		''' </summary>
		<InstructionText("LINEAR")>
		<InstructionStackModifier(-4)>
		Linear = 46
		<InstructionText("INCREMENT")>
		Increment = 71
		<InstructionText("DECREMENT")>
		Decrement = 72


#End Region

#Region "Data Access"

		<InstructionText("PUSH")>
		<InstructionStackModifier(1)>
		Push = 20
		''' <summary>
		''' PUSHA carries 0, while PUSH, PUSHR and PUSHD each carry +1.
		''' </summary>
		<InstructionText("PUSHA")>
		<InstructionStackModifier(0)>
		PushDevice = 21
		<InstructionText("PUSHR")>
		<InstructionStackModifier(1)>
		PushReverse = 23
		<InstructionText("PUSHD")>
		<InstructionStackModifier(1)>
		PushData = 22
		<InstructionText("MOVE")>
		Move = 53
		<InstructionText("POP")>
		<InstructionStackModifier(-1)>
		Pop = 17
		<InstructionText("POPA")>
		<InstructionStackModifier(-2)>
		PopDevice = 18
		''' <summary>
		''' POPAP carries -3, one more than POPA's -2, to match its extra priority operand.
		''' </summary>
		<InstructionText("POPAP")>
		<InstructionStackModifier(-3)>
		PopDeviceWithPriority = 64
		<InstructionText("POPR")>
		<InstructionStackModifier(-1)>
		PopReverse = 19
		<InstructionText("XCH")>
		Exchange = 26

#End Region

#Region "Stack"

		<InstructionText("DROP")>
		<InstructionStackModifier(-1)>
		Drop = 6
		''' <summary>
		''' &amp;HFFFF without a suffix is an Integer in Visual Basic, so this third argument is
		''' 65535, not -1.
		''' </summary>
		<InstructionText("DROPX")>
		<InstructionStackModifier(0, 0, &HFFFF, True)>
		DropCount = 7

#End Region

#Region "Selection"

		''' <summary>
		''' BR has no modifier, while BRZ and BRNZ each carry -1.
		''' </summary>
		<InstructionText("BR")>
		Branch = 2
		<InstructionText("BRZ")>
		<InstructionStackModifier(-1)>
		BranchZero = 4
		<InstructionText("BRNZ")>
		<InstructionStackModifier(-1)>
		BranchNotZero = 3
		<InstructionText("BRSTART")>
		BranchToStart = 65

#End Region

#Region "Logic and Bit Operations"

		<InstructionText("AND")>
		<InstructionStackModifier(-1)>
		[And] = 1

		<InstructionText("OR")>
		<InstructionStackModifier(-1)>
		[Or] = 16
		<InstructionText("BWAND")>
		<InstructionStackModifier(-1)>
		BitwiseAnd = 49
		<InstructionText("BWOR")>
		<InstructionStackModifier(-1)>
		BitwiseOr = 50
		<InstructionText("SHLEFT")>
		<InstructionStackModifier(-1)>
		BitShiftLeft = 51
		<InstructionText("SHRIGHT")>
		<InstructionStackModifier(-1)>
		BitShiftRight = 52
		<InstructionText("NOT")>
		[Not] = 70
		<InstructionText("XOR")>
		<InstructionStackModifier(-1)>
		[Xor] = 27

#End Region

#Region "Comparison and Equality"

		''' <summary>
		''' SWITCH has the same four-argument values as DROPX: 0, 0, 65535 and True.
		''' </summary>
		<InstructionText("SWITCH")>
		<InstructionStackModifier(0, 0, &HFFFF, True)>
		Switch = 47

		<InstructionText("EGU")>
		<InstructionStackModifier(-1)>
		Equal = 8
		<InstructionText("GRTHAN")>
		<InstructionStackModifier(-1)>
		GreaterThan = 9
		<InstructionText("GROEG")>
		<InstructionStackModifier(-1)>
		GreaterOrEqual = 10
		<InstructionText("LEOEG")>
		<InstructionStackModifier(-1)>
		LessOrEqual = 11
		<InstructionText("LETHAN")>
		<InstructionStackModifier(-1)>
		LessThan = 12
		<InstructionText("NOTEG")>
		<InstructionStackModifier(-1)>
		NotEqual = 15
		<InstructionText("ISNULL")>
		<InstructionStackModifier(0)>
		IsNull = 74

#End Region

#Region "Power Functions and Conversions"

		<InstructionText("POW")>
		<InstructionStackModifier(-1)>
		Power = 55
		<InstructionText("LN")>
		<InstructionStackModifier(0)>
		NaturalLog = 56
		<InstructionText("LOG")>
		<InstructionStackModifier(0)>
		Log = 57
		<InstructionText("SIN")>
		<InstructionStackModifier(0)>
		Sine = 58
		<InstructionText("COS")>
		<InstructionStackModifier(0)>
		Cosine = 59
		<InstructionText("TAN")>
		<InstructionStackModifier(0)>
		Tangent = 60
		<InstructionText("ASIN")>
		<InstructionStackModifier(0)>
		ArcSine = 61
		<InstructionText("ACOS")>
		<InstructionStackModifier(0)>
		ArcCosine = 62
		<InstructionText("ATAN")>
		<InstructionStackModifier(0)>
		ArcTangent = 63
		<InstructionText("CONVERT")>
		<InstructionStackModifier(0)>
		Conversion = 75

#End Region

#Region "Tracing and System"

		<InstructionText("DEBUGSET")>
		AccumulateDebugValue = 39
		<InstructionText("DEBUGSEND")>
		SendDebugMessage = 40
		<InstructionText("GETRTC")>
		<InstructionStackModifier(1)>
		ReadRealTimeClock = 41
		<InstructionText("SCANTIME")>
		<InstructionStackModifier(1)>
		GetScanTime = 42
		<InstructionText("SETTIMER")>
		<InstructionStackModifier(-3)>
		SetTimerValue = 73

#End Region

#Region "Data Storage"

		<InstructionText("RDPER")>
		<InstructionStackModifier(1)>
		ReadPersistentData = 66
		<InstructionText("WRPER")>
		<InstructionStackModifier(-1)>
		WritePersistentData = 67
		<InstructionText("RDPERFLAG")>
		<InstructionStackModifier(1)>
		ReadResetPersistentValueFlag = 68

#End Region

#Region "No Operation"

		<InstructionText("NOP")>
		NoOperation = 14

#End Region

#Region "Device-Specific Extensions"

		''' <summary>
		''' The S suffix makes &amp;HFFS a Short with the value 255, which is smaller than the 65535
		''' used by DROPX and SWITCH.
		''' </summary>
		<InstructionText("LOADCFG")>
		<InstructionStackModifier(0, 0, &HFFS, True)>
		LoadDynamicConfig = 78
		''' <summary>
		''' WEATHER carries 0, so the stack depth is the same before and after it.
		''' </summary>
		<InstructionText("WEATHER")>
		<InstructionStackModifier(0)>
		Weather = 79

#End Region

	End Enum
End Namespace
