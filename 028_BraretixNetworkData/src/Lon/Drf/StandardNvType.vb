Namespace Lon.Drf

''' <summary>
''' Enumeration of all the Standard Network Variables Types.
''' </summary>
''' <remarks>Values are hardcoded in the DLL and may be specified in the network variable section of the resource file. SNVT specifies the network variable type as defined by LonMark International.</remarks>
Public Enum StandardNvType

#Region "Standard types"
    ''' <summary>
    ''' Codes start at 1, so 0 has no member and a zero field names no type.
    ''' </summary>
    Amp = 1
    AmpMil = 2
    Angle = 3
    AngleVel = 4
    BtuKilo = 5
    BtuMega = 6
    CharAscii = 7
    Count = 8
    CountInc = 9
    DateCal = 10
    DateDay = 11
    DateTime = 12
    ElecKwh = 13
    ElecWhr = 14
    Flow = 15
    FlowMil = 16
    Length = 17
    LengthKilo = 18
    LengthMicr = 19
    LengthMil = 20
    LevCont = 21
    LevDisc = 22
    Mass = 23
    MassKilo = 24
    MassMega = 25
    MassMil = 26
    Power = 27
    PowerKilo = 28
    Ppm = 29
    Press = 30
    Res = 31
    ResKilo = 32
    SoundDb = 33
    Speed = 34
    SpeedMil = 35
    StrAsc = 36
    StrInt = 37
    Telcom = 38
    Temp = 39
    TimePassed = 40
    Vol = 41
    VolKilo = 42
    VolMil = 43
    Volt = 44
    VoltDbmv = 45
    VoltKilo = 46
    VoltMil = 47
#End Region

#Region "Floating type"
    ''' <summary>
    ''' 48
    ''' </summary>
    ''' <remarks></remarks>
    AmpF = 48
    ''' <summary>
    ''' AngleF = 49
    ''' </summary>
    ''' <remarks></remarks>
    AngleF
    ''' <summary>
    ''' Implicit values run on from AngleF, so AngleVelF is 50 and ElecWhrF is 68.
    ''' </summary>
    AngleVelF
    CountF
    CountIncF
    FlowF
    LengthF
    LevContF
    MassF
    PowerF
    PpmF
    PressF
    ResF
    SoundDbF
    SpeedF
    TempF
    TimeF
    VolF
    VoltF
    BtuF
    ElecWhrF
#End Region


    ''' <summary>
    ''' Numbering continues implicitly from ElecWhrF, so ConfigSrc is 69. The names Dummy140 to
    ''' Dummy142 land exactly on 140 to 142.
    ''' </summary>
    ConfigSrc
    Color
    Grammage
    GrammageF
    FileReq
    FileStatus
    FreqF
    FreqHz
    FreqKilohz
    FreqMilhz
    Lux
    ISO7811
    LevPercent
    Multiplier
    State
    TimeStamp
    Zerospan
    Magcard
    ElapsedTm
    Alarm
    Currency
    FilePos
    Muldiv
    ObjRequest
    ObjStatus
    Preset
    Switch
    TransTable
    Override
    PwrFact
    PwrFactF
    Density
    DensityF
    Rpm
    HvacEmerg
    AngleDeg
    TempP
    TempSetpt
    TimeSec
    HvacMode
    Occupancy
    Area
    HvacOverid
    HvacStatus
    PressP
    Address
    Scene
    SceneCfg
    Setting
    EvapState
    ThermMode
    DefrMode
    DefrTerm
    DefrState
    TimeMin
    TimeHour
    Ph
    PhF
    ChlrStatus
    TodEvent
    SmoObscur
    FireTest
    TempRor
    FireInit
    FireIndcte
    TimeZone
    EarthPos
    RegVal
    RegValTs
    VoltAc
    AmpAc
    Dummy140
    Dummy141 '#Also for this one but starts "null"
    Dummy142 '#Also for this one
    Turbidity
    TurbidityF
    HvacType
    ElecKwhL
    TempDiffP
    CtrlReq
    CtrlResp
    Ptz
    Privacyzone
    PosCtrl
    Enthalpy
    GfciStatus
    MotorState
    PumpsetMn
    ExControl
    PumpsetSn
    PumpSensor
    AbsHumid
    FlowP
    DevCMode
    ValveMode
    ''' <summary>
    ''' ValveMode falls on 163 implicitly and State64 is pinned to 165, so 164 has no member.
    ''' Inserting a member above shifts ValveMode but not State64.
    ''' </summary>
    State64 = 165
    NvType = 166
End Enum
End Namespace
