' Defines numeric codes for NeuronChip holder resources: version locations, file indexes, and the
' input, output and module types of Fusion smart sensors and wireless modules. The members are
' known by their explicit values, so renaming one is harmless but renumbering one changes its
' meaning.
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports System.ComponentModel
Imports Braretix.Shared.Tools

Namespace Configuration.NeuronChip

  ''' <summary>
  ''' Locations rise strictly in declaration order, from GraphicalCode at &amp;H0 to WirelessInput
  ''' at &amp;H78C (1932).
  ''' </summary>
  Public Enum ResourceVersionLocation As Integer
    GraphicalCode = &H0
    HardwareInput = &HC
    HardwareOutput = &H174
    Timer = &H2DC
    Pid = &H444
    Schedule = &H5AC
    WirelessModule = &H624
    WirelessInput = &H78C
  End Enum


  'This enumeration is not restricted to a resource and contains different files that have different structure.
  Public Enum ResourceFileIndex As Integer

    ''' <summary>
    ''' Indexes run from 3 to 16, with 8 absent.
    ''' </summary>
    HardwareInput = 3
    ComInputs = 4
    SmartSensor = 5
    HardwareOutput = 6
    Schedule = 7
    ManualMode = 9
    Pid = 10
    Timer = 11
    CompiledCode = 12
    CodeBackup = 13
    CodeBackup2 = 14
    FanInAddress = 15
    VavConfiguration = 16
  End Enum

#Region " Fusion module enumerations "

#Region "Smart sensor enums "
  ''' <summary>
  ''' CustomValue1 to CustomValue8 rise in steps of 12 from 44 to 128; for example, CustomValue3 =
  ''' 44 + 2 × 12 = 68.
  ''' </summary>
  Public Enum SmartSensorInputType
    Setpoint = 2
    CustomValue1 = 44
    CustomValue2 = 56
    CustomValue3 = 68
    CustomValue4 = 80
    CustomValue5 = 92
    CustomValue6 = 104
    CustomValue7 = 116
    CustomValue8 = 128
  End Enum

  Public Enum SmartSensorOutputType
    Temp
    Setpoint
    FanSpeed
    HvacMode
    [Override]
  End Enum
#End Region

    Public Enum SmartSensorModuleType
        [EcSmartSensor100]
        [EcSmartSensor200]
        [EcSmartSensorFC]
        [EcSmartSensorFCCF]
        [EcSmartSensorVAV]
    End Enum

    Public Enum WirelessModuleType
        <Browsable(False)>
        Undefined = 0

        ''' <summary>
        ''' Starting at 2 leaves 1 unused, and the implicit run ends with OutdoorLightSensor at 19.
        ''' </summary>
        Temp = 2
        TempSetpoint
        TempSetpointOverride
        TempSetpointSlideSwitch
        TempSetpointOverrideFanSpeed
        TempRH
        TempRHSetpoint
        TempRHSetpointOverride
        TempRHSetpointSlideSwitch
        OutdoorTemp
        CableTemp
        AirDuctTemp
        ContactTemp
        DigitalInputSensor
        WindowContact
        UniversalSwitch
        MotionDetector360
        OutdoorLightSensor
    End Enum

  Public Enum WirelessModuleInputType
    Temp
    Setpoint
    RH
    Digital
    [Override]
    Pulse
    FanSpeed
    Lux
  End Enum

#End Region

End Namespace
