Imports Braretix.Gpl.Model.Platforms

#Region "NeuronChip"

Namespace Platforms.NeuronChip

  ''' <summary>
  ''' Resource identifiers
  ''' </summary>
  Public Enum ResourceId
    ''' <summary>
    ''' Numbering starts at 1, so a default-initialized ResourceId (0) matches no member.
    ''' </summary>
    NetworkVariableInput = 1
    NetworkVariableOutput = 2
    HardwareInput = 3
    HardwareOutput = 4
    GlobalEnumConstant = 5
    GlobalNumericConstant = 6
    EnumVariable = 7
    NumericVariable = 8
    SmartSensorOutput = 9
    WirelessInput = 10
    PressureSensor = 11
    FlowSensor = 12
    DamperMotor = 13
  End Enum

  ''' <summary>
  ''' Hard-coded type of NEURON CHIP programmed in EEPROM
  ''' </summary>
  Public Enum HardwareType
    ''' <summary>
    ''' Undefined is 0, the value an unset HardwareType field holds; board codes then run from 1 to
    ''' 15 without gaps.
    ''' </summary>
    Undefined = 0
    ''' <summary>
    ''' VAV Board with 10 Port, Legacy
    ''' </summary>
    Vav = 1
    ''' <summary>
    ''' VAV Board with 10 Port New Generation
    ''' </summary>
    VavN = 2
    ''' <summary>
    ''' VAV Board Programmable
    ''' </summary>
    VavProgrammable = 3
    ''' <summary>
    ''' VAV Board Programmable New Generation
    ''' </summary>
    VavNProgrammable = 4
    ''' <summary>
    ''' GeneralIO Board with 8 Analog Out
    ''' </summary>
    GeneralIO8Outputs = 5
    ''' <summary>
    ''' GeneralIO Board with 8 Analog Out &amp; Wireless
    ''' </summary>
    GeneralIO8OutputsWithWireless = 6
    ''' <summary>
    ''' GeneralIO Board with 12 Analog Out
    ''' </summary>
    GeneralIO12Outputs = 7
    ''' <summary>
    ''' GeneralIO Board with 12 Analog Out &amp; Wireless
    ''' </summary>
    GeneralIO12OutputsWithWireless = 8
    ''' <summary>
    ''' GeneralIO Board with 12 Analog Out &amp; HOA
    ''' </summary>
    GeneralIO12OutputsWithHoa = 9
    ''' <summary>
    ''' GeneralIO Board with 12 Analog Out &amp; HOA &amp; Wireless
    ''' </summary>
    GeneralIO12OutputsWithHoaAndWireless = 10
    ''' <summary>
    ''' A new board type takes the next unused number after 15; existing codes must keep their
    ''' values.
    ''' </summary>
    VavSmall = 11
    PoweredFanCoil8Outputs = 12
    PoweredFanCoil8OutputsWithWireless = 13
    PoweredFanCoil10Outputs = 14
    PoweredFanCoil10OutputsWithWireless = 15
  End Enum


End Namespace

#End Region

#Region "Bacnet"

Namespace Platforms.Bacnet

  ''' <summary>
  ''' These private-transfer service codes are not contiguous, so each member is pinned to its own
  ''' number. A name that also exists in ShortStack.PrivateTransferService carries the same number
  ''' there, for example GetFirmwareVersion = 8.
  ''' </summary>
  Public Enum PrivateTransferService
    RebuildObjectList = 1
    DebugCommand = 2
    LearnCommand = 3
    RetreiveModelType = 4
    ResetPersistentValue = 5
    ReadWriteMemoryElement = 6
    GetHardwareID = 7
    GetFirmwareVersion = 8
    SetFileAccess = 9
    InitializeDamper = 10
    ReinitializeObjectValues = 11
    GetExternalPointsValues = 15
    ResetPIDs = 18
    GetExternalDeviceData = 20
    GetExternalDeviceDataByType = 22
    IsBusyProcessingConfiguration = 26
    GetProductRevision = 27
    InitExternalFlash = 28
  End Enum

End Namespace

#End Region

#Region "ShortStack"

Namespace Platforms.ShortStack

  ''' <summary>
  ''' InvalidValue is -1 and the rest are implicit: NoProgram = 0, Idle = 1, Loading = 2, Running =
  ''' 3, Halted = 4, Unloading = 5. Inserting a member shifts every later value.
  ''' </summary>
  Public Enum ShortStackProgramState
    ''' <summary>
    ''' Indicates that no valid state was received.
    ''' </summary>
    InvalidValue = -1
    ''' <summary>
    ''' No program is loaded.
    ''' </summary>
    NoProgram
    ''' <summary>
    ''' Loaded program is idle.
    ''' </summary>
    Idle
    ''' <summary>
    ''' Loader is currently loading new program.
    ''' </summary>
    Loading
    ''' <summary>
    ''' Loaded program is currently running.
    ''' </summary>
    Running
    ''' <summary>
    ''' Loaded program is halted.
    ''' </summary>
    Halted
    ''' <summary>
    ''' Unloading current queued program.
    ''' </summary>
    Unloading
  End Enum

  ''' <summary>
  ''' Codes 1 to 11, 15, 18, 20 and 22 are shared with Bacnet.PrivateTransferService. SetOemInfo
  ''' (14) and ReadWritePidData (23) exist only here, and 26 to 28 exist only there.
  ''' </summary>
  Public Enum PrivateTransferService
    RebuildObjectList = 1
    DebugCommand = 2
    LearnCommand = 3
    RetreiveModelType = 4
    ResetPersistentValue = 5
    ReadWriteMemoryElement = 6
    GetHardwareID = 7
    GetFirmwareVersion = 8
    SetFileAccess = 9
    InitializeDamper = 10
    ReinitializeObjectValues = 11
    SetOemInfo = 14
    GetExternalPointsValues = 15
    ResetPIDs = 18
    GetExternalDeviceData = 20
    GetExternalDeviceDataByType = 22
    ReadWritePidData = 23
  End Enum

  ''' <summary>
  ''' All values are implicit from 0, so ValidFirmware = 0 and UnknownProblem = 7; an unset
  ''' FirmwareStatus therefore reads as valid.
  ''' </summary>
  Public Enum FirmwareStatus
    ''' <summary>
    ''' No error found in firmware.
    ''' </summary>
    ValidFirmware
    ''' <summary>
    ''' Firmware size is invalid.
    ''' </summary>
    InvalidSize
    ''' <summary>
    ''' Firmware date is invalid.
    ''' </summary>
    InvalidCreationDate
    ''' <summary>
    ''' Firmware model type is invalid.
    ''' </summary>
    InvalidModelType
    ''' <summary>
    ''' Firmware version is invalid.
    ''' </summary>
    InvalidVersion
    ''' <summary>
    ''' Firmware crc is invalid.
    ''' </summary>
    InvalidCrc
    ''' <summary>
    ''' Firmware file if null or represents an error.
    ''' </summary>
    InvalidFile
    ''' <summary>
    ''' Unknown error in firmware.
    ''' </summary>
    UnknownProblem
  End Enum

  ''' <summary>
  ''' In decimal these are 44, 45 and 46, three consecutive codes.
  ''' </summary>
  Public Enum ShortStackExplicitMessageCode
    StartDebugging = &H2C
    GetCodeVersion = &H2D
    PrivateTransferServiceCommand = &H2E
  End Enum


End Namespace

#End Region

#Region "GlobalNamespace"

Namespace Platforms.Common

  ''' <summary>
  ''' No member has value 2, and ComSensor = 0 is also the value of an unset field.
  ''' </summary>
  Public Enum DeviceExtensionType
    ComSensor = 0
    RemoteIO = 1
    MultiSensor = 3
    LightAndSunblind = 4
    DisplayX50 = 5
    GenericExtension = 6
  End Enum

  ''' <summary>
  ''' 0 is not a member, so an unset target matches neither BootLoader nor Host.
  ''' </summary>
  Public Enum PrivateTransferTarget
    BootLoader = 1
    Host = 2
  End Enum

End Namespace

#End Region

#Region "GlobalInterfaces"

Namespace Platforms.Common.DeviceTemplates

  ''' <summary>
  ''' Extension is implicitly 1.
  ''' </summary>
  Public Enum DeviceTemplateType
    Device = 0
    Extension
    None = Device
    Bacnet = 3
  End Enum

  Public Enum DeviceFileComponentFormatParameter
    Index = 1
    ResourceNumber = 2
    InstanceId = 3
    ObjectInstance = 4
    ProgramInstance = 5
    RootId = 6
  End Enum

  Public Interface ISupportsDeviceTemplate

    ReadOnly Property DeviceTemplate() As DeviceTemplates.DeviceTemplate

  End Interface


#Region "IOModule"

  Public Interface IIOModuleComponent


    ''' <summary>
    '''   Whether the IOModule can be only integrated with an internal module
    ''' </summary>
    ReadOnly Property InternalOnly As Boolean

    ''' <summary>
    '''   The id of the internal module
    ''' </summary>
    ReadOnly Property InternalModuleId As Integer

    ''' <summary>
    '''   Whether an internal module exists
    ''' </summary>
    ReadOnly Property HasInternalModule As Boolean

  End Interface

#End Region

#Region "HardwareIO"

  ''' <summary>
  ''' Defines the list of hardware input features for device template where we define all the possible type of inputs from thermistor to ten voltage
  ''' </summary>
  <Flags()>
  Public Enum HardwareInputFeatures
    ''' <summary>
    ''' Each feature is one bit, so a template can combine several; for example, Digital Or
    ''' Thermistor = 33.
    ''' </summary>
    None = 0
    Digital = 1
    Pulse = 2
    TransTable = 4
    MultiLevel = 8
    Linear = 16
    Thermistor = 32
    SetpointOffset = 64
    FastPulse = 128
    Voltage0To5Volts = 256
    Voltage0To10Volts = 512
    ''' <summary>
    ''' 4 * 256 = 1024, the next bit after Voltage0To10Volts (512).
    ''' </summary>
    Current0To20Milliamps = 4 * 256
    ''' <summary>
    ''' This is the sum of all eleven bits, 2047; a new feature bit has to be added here as well.
    ''' </summary>
    All = (1 + 2 + 4 + 8 + 16 + 32 + 64 + 128 + 256 + 512 + 1024)
  End Enum

  ''' <summary>
  ''' Defines the list of hardware output features for device template where we define all the possible type of outputs 
  ''' </summary>
  <Flags()>
  Public Enum HardwareOutputFeatures
    ''' <summary>
    ''' Outputs use the same bit scheme; for example, Analog_0_10_V Or Digital = 5.
    ''' </summary>
    None = 0
    Analog_0_10_V = 1
    Analog_0_20_mA = 2
    Digital = 4
    PulseWidthModulation = 8
    Floating = 16
    Pulse = 32
    ''' <summary>
    ''' This is the sum of all six bits, 63.
    ''' </summary>
    All = (1 + 2 + 4 + 8 + 16 + 32)
  End Enum

#End Region

End Namespace

#End Region
