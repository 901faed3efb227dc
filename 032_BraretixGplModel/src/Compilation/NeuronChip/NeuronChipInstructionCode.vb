' Lists the Neuron Chip target's GPL instructions. Each member's value is its opcode, and each
' carries attributes from the StackBased namespace: InstructionText gives the assembly mnemonic,
' and InstructionStackModifier, where present, gives that instruction's stack figures. Three
' further enums give named numbers: a bit set of object status flags, the real-time clock
' components and the schedule components. None of these types runs code or holds state; the
' attributes are metadata that is read elsewhere.
Namespace Compilation.NeuronChip

  ''' <summary>
  ''' NOTE THAT THE ENUMERATION VALUES MATCH THE GPL ASSEMBLY CODES.
  ''' THEY ARE NOT NECESSARILY UNIQUE IF THEY DO NOT REQUIRE PARAMETER VALUES.
  ''' </summary>
  Public Enum NeuronChipInstructionCode
    ''' <summary>
    ''' Opcodes here are written in hex and run from 0 to &amp;H4A, the value of MulDiv. &amp;H21 is
    ''' the only value in that range that no member has, so a new member should be checked against
    ''' every value below. For example, NoOperation is &amp;HE, between Multiplication &amp;HD and
    ''' Not &amp;HF.
    ''' </summary>
    <StackBased.InstructionText("NOP")> NoOperation = &HE
    ''' <summary>
    ''' Every two-operand arithmetic, logic and comparison member carries a single-argument modifier
    ''' of -1, so a new member of that kind should carry the same figure.
    ''' </summary>
    <StackBased.InstructionText("ADD")> <StackBased.InstructionStackModifier(-1)> Addition = &H0
    <StackBased.InstructionText("SUB")> <StackBased.InstructionStackModifier(-1)> Subtraction = &H1A
    <StackBased.InstructionText("MUL")> <StackBased.InstructionStackModifier(-1)> Multiplication = &HD
    ''' <summary>
    ''' MULDIV and LIMIT carry -2, and LINEAR carries -4. These are the largest single-argument
    ''' figures in the enum.
    ''' </summary>
    <StackBased.InstructionText("MULDIV")> <StackBased.InstructionStackModifier(-2)> MulDiv = &H4A
    <StackBased.InstructionText("DIV")> <StackBased.InstructionStackModifier(-1)> Division = &H5
    <StackBased.InstructionText("MOD")> <StackBased.InstructionStackModifier(-1)> Modulus = &H38
    <StackBased.InstructionText("DEWP")> <StackBased.InstructionStackModifier(-1)> DewPoint = &H39
    <StackBased.InstructionText("WETB")> <StackBased.InstructionStackModifier(-1)> WetBulb = &H2B
    ''' <summary>
    ''' SQRT and ABS carry no stack modifier, like MOVE, XCH, BR, NOT, NOP and the two DEBUG
    ''' members.
    ''' </summary>
    <StackBased.InstructionText("SQRT")> SquareRoot = &H19
    <StackBased.InstructionText("ABS")> Absolute = &H27
    ''' <summary>
    ''' Minimum and Maximum share the value &amp;H33, the mnemonic MINMAX and the same four-argument
    ''' modifier, so they cannot be told apart once converted to a number. Enum.GetName or ToString
    ''' on &amp;H33 may return either name, but both lead to identical attribute data. This is the
    ''' only shared value in the enum.
    ''' </summary>
    <StackBased.InstructionText("MINMAX")> <StackBased.InstructionStackModifier(0, 1, 127, True)> Minimum = &H33
    <StackBased.InstructionText("MINMAX")> <StackBased.InstructionStackModifier(0, 1, 127, True)> Maximum = &H33
    ''' <summary>
    ''' The four-argument form appears only on MINMAX, AVG, DROPX and SWITCH. MINMAX and AVG have 1
    ''' as the second argument, while DROPX and SWITCH have 0. MINMAX alone has 127 as the third
    ''' argument; the others have 65535.
    ''' </summary>
    <StackBased.InstructionText("AVG")> <StackBased.InstructionStackModifier(0, 1, 65535, True)> Average = &H34
    <StackBased.InstructionText("LIMIT")> <StackBased.InstructionStackModifier(-2)> Limit = &H35
    <StackBased.InstructionText("LINEAR")> <StackBased.InstructionStackModifier(-4)> Linear = &H36
    <StackBased.InstructionText("RESETRSR")> <StackBased.InstructionStackModifier(-1)> ResetResource = &H24
    ''' <summary>
    ''' Listing order does not follow value here: PUSHR is &amp;H18 and PUSHD is &amp;H17.
    ''' </summary>
    <StackBased.InstructionText("PUSH")> <StackBased.InstructionStackModifier(1)> Push = &H15
    <StackBased.InstructionText("PUSHA")> <StackBased.InstructionStackModifier(1)> PushDevice = &H16
    <StackBased.InstructionText("PUSHR")> <StackBased.InstructionStackModifier(1)> PushReverse = &H18
    <StackBased.InstructionText("PUSHD")> <StackBased.InstructionStackModifier(1)> PushData = &H17
    <StackBased.InstructionText("MOVE")> Move = &H3F
    <StackBased.InstructionText("POP")> <StackBased.InstructionStackModifier(-1)> Pop = &H12
    <StackBased.InstructionText("POPA")> <StackBased.InstructionStackModifier(-1)> PopDevice = &H13
    <StackBased.InstructionText("POPR")> <StackBased.InstructionStackModifier(-1)> PopReverse = &H14
    <StackBased.InstructionText("XCH")> Exchange = &H1B
    <StackBased.InstructionText("DROP")> <StackBased.InstructionStackModifier(-1)> Drop = &H6
    <StackBased.InstructionText("DROPX")> <StackBased.InstructionStackModifier(0, 0, 65535, True)> DropCount = &H7
    <StackBased.InstructionText("BR")> Branch = &H2
    ''' <summary>
    ''' BRZ (&amp;H4) and BRNZ (&amp;H3) each carry -1, while BR (&amp;H2) carries no modifier.
    ''' </summary>
    <StackBased.InstructionText("BRZ")> <StackBased.InstructionStackModifier(-1)> BranchZero = &H4
    <StackBased.InstructionText("BRNZ")> <StackBased.InstructionStackModifier(-1)> BranchNotZero = &H3
    <StackBased.InstructionText("AND")> <StackBased.InstructionStackModifier(-1)> [And] = &H1
    <StackBased.InstructionText("OR")> <StackBased.InstructionStackModifier(-1)> [Or] = &H11
    <StackBased.InstructionText("BWAND")> <StackBased.InstructionStackModifier(-1)> BitwiseAnd = &H3B
    <StackBased.InstructionText("BWOR")> <StackBased.InstructionStackModifier(-1)> BitwiseOr = &H3C
    <StackBased.InstructionText("SHLEFT")> <StackBased.InstructionStackModifier(-1)> BitShiftLeft = &H3D
    <StackBased.InstructionText("SHRIGHT")> <StackBased.InstructionStackModifier(-1)> BitShiftRight = &H3E
    <StackBased.InstructionText("NOT")> [Not] = &HF
    <StackBased.InstructionText("XOR")> <StackBased.InstructionStackModifier(-1)> [Xor] = &H1C
    <StackBased.InstructionText("SWITCH")> <StackBased.InstructionStackModifier(0, 0, 65535, True)> [Switch] = &H37

    ''' <summary>
    ''' The six comparisons take &amp;H8 to &amp;HC, plus &amp;H10 for NOTEG, and each carries -1.
    ''' The value &amp;HF between them belongs to NOT.
    ''' </summary>
    <StackBased.InstructionText("EGU")> <StackBased.InstructionStackModifier(-1)> Equal = &H8
    <StackBased.InstructionText("GRTHAN")> <StackBased.InstructionStackModifier(-1)> GreaterThan = &H9
    <StackBased.InstructionText("GROEG")> <StackBased.InstructionStackModifier(-1)> GreaterOrEqual = &HA
    <StackBased.InstructionText("LEOEG")> <StackBased.InstructionStackModifier(-1)> LessOrEqual = &HB
    <StackBased.InstructionText("LETHAN")> <StackBased.InstructionStackModifier(-1)> LessThan = &HC
    <StackBased.InstructionText("NOTEG")> <StackBased.InstructionStackModifier(-1)> NotEqual = &H10

    <StackBased.InstructionText("DEBUGSET")> AccumulateDebugValue = &H28
    <StackBased.InstructionText("DEBUGSEND")> SendDebugMessage = &H29
    ''' <summary>
    ''' From here on, mnemonics starting with GET, RD or NVI, plus SCANTIME, carry +1. Those
    ''' starting with SET or WR, plus ZEROCALIB and DRVLEDOUT, carry -1.
    ''' </summary>
    <StackBased.InstructionText("GETRTC")> <StackBased.InstructionStackModifier(1)> ReadRealTimeClock = &H2D
    <StackBased.InstructionText("GETHOA")> <StackBased.InstructionStackModifier(1)> GetHardwareOverride = &H1F
    <StackBased.InstructionText("GETOBJSTATUS")> <StackBased.InstructionStackModifier(1)> GetObjectStatus = &H22
    <StackBased.InstructionText("NVICOMFL")> <StackBased.InstructionStackModifier(1)> GetNivComFailure = &H2C
    <StackBased.InstructionText("NVINVUPD")> <StackBased.InstructionStackModifier(1)> GetNivUpdate = &H3A
    <StackBased.InstructionText("SCANTIME")> <StackBased.InstructionStackModifier(1)> GetScanTime = &H30
    <StackBased.InstructionText("GETSUMAVG")> <StackBased.InstructionStackModifier(1)> GetNviSumAverage = &H1D
    <StackBased.InstructionText("GETHISEL")> <StackBased.InstructionStackModifier(1)> GetNviHiSel = &H1E
    <StackBased.InstructionText("GETLOWSEL")> <StackBased.InstructionStackModifier(1)> GetNviLowSel = &H20
    <StackBased.InstructionText("RDPER")> <StackBased.InstructionStackModifier(1)> ReadPersistentData = &H32
    <StackBased.InstructionText("WRPER")> <StackBased.InstructionStackModifier(-1)> WritePersistentData = &H31
    <StackBased.InstructionText("GETSCH")> <StackBased.InstructionStackModifier(1)> ReadScheduler = &H23
    <StackBased.InstructionText("SETFLOW")> <StackBased.InstructionStackModifier(-1)> SetFlow = &H40
    <StackBased.InstructionText("SETFLOWSP")> <StackBased.InstructionStackModifier(-1)> SetFlowSP = &H41
    <StackBased.InstructionText("SETDMPPOS")> <StackBased.InstructionStackModifier(-1)> SetDamperPos = &H42
    ''' <summary>
    ''' SETDMPOVR is &amp;H47 but is listed among &amp;H42 to &amp;H46. The damper, flow and
    ''' pressure codes fill &amp;H40 to &amp;H49.
    ''' </summary>
    <StackBased.InstructionText("SETDMPOVR")> <StackBased.InstructionStackModifier(-1)> SetDamperCtrlMode = &H47
    <StackBased.InstructionText("GETDMPPOS")> <StackBased.InstructionStackModifier(1)> GetDamperPos = &H43
    <StackBased.InstructionText("GETDMPCMD")> <StackBased.InstructionStackModifier(1)> GetDamperCmd = &H44
    <StackBased.InstructionText("GETFLOW")> <StackBased.InstructionStackModifier(1)> ReadFlow = &H45
    <StackBased.InstructionText("GETPRESS")> <StackBased.InstructionStackModifier(1)> ReadPressure = &H46
    <StackBased.InstructionText("ZEROCALIB")> <StackBased.InstructionStackModifier(-1)> ZeroCalib = &H48
    <StackBased.InstructionText("DRVLEDOUT")> <StackBased.InstructionStackModifier(-1)> DriveLedOutput = &H49
    <StackBased.InstructionText("SETFLPOS")> <StackBased.InstructionStackModifier(-1)> SetFloatPos = &H2E
    <StackBased.InstructionText("GETFLPOS")> <StackBased.InstructionStackModifier(1)> GetFloatPos = &H25
    <StackBased.InstructionText("GETFLSTATE")> <StackBased.InstructionStackModifier(1)> GetFloatState = &H26
    <StackBased.InstructionText("SETSMRTVAL")> <StackBased.InstructionStackModifier(-1)> SetSmrtValue = &H2A
    <StackBased.InstructionText("RDPERFLAG")> <StackBased.InstructionStackModifier(1)> ReadResetPersistentValueFlag = &H2F

  End Enum

  ''' <summary>
  ''' Each member is a single bit from &amp;H1 to &amp;H80, so any combination fits in one byte and
  ''' is a valid value. For example, LockOut Or InAlarm is &amp;H81. A single flag is tested with
  ''' (value And flag) &lt;&gt; 0.
  ''' </summary>
  <Flags()>
  Public Enum ObjectStatusFlags
    LockOut = &H1
    ProgramMode = &H2
    CommunicationFault = &H4
    ElectricalFault = &H8
    ManualControl = &H10
    OutOfLimits = &H20
    OutOfService = &H40
    InAlarm = &H80
  End Enum

  ''' <summary>
  ''' No member has the value 1, since Year is 0 and Month is 2, so casting 1 to this enum gives a
  ''' value with no name. The values are explicit, so reordering the members changes nothing but
  ''' renumbering them changes every consumer's number.
  ''' </summary>
  Public Enum RealTimeClockComponent
    Year = 0
    Month = 2
    Day = 3
    Hour = 4
    Minute = 5
    Second = 6
    DayOfWeek = 7
  End Enum

  ''' <summary>
  ''' The values run from 0 to 2 with no gap, so an integer read into this enum can be range-checked
  ''' with 0 &lt;= v &lt;= 2.
  ''' </summary>
  Public Enum ScheduleComponent
    CurrentState = 0
    NextState = 1
    TimeToNextState = 2
  End Enum

End Namespace
