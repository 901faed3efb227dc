Namespace Configuration.NeuronChip

  ''' <summary>
  ''' Signal type of a hardware output, as held in its SignalType property.
  ''' </summary>
  Public Enum OutputSignalType
    ''' <summary>
    ''' The output is one of a floating output pair (NeuronChipFloatingOutput sets 5).
    ''' </summary>
    TriStatePreferred = 5
  End Enum

  ''' <summary>
  ''' Node indexes of the fields of a UCPTcomInputCfg (see NeuronChipWirelessInputResource.NodeIndex).
  ''' </summary>
  Public Enum ComInputConfiguration
    SetpointNumberOfReferences = 0
    SetpointOriginRelative = 1
    SetpointType = 5
    MeasurementSystem = 7
  End Enum

  ''' <summary>
  ''' Node indexes of the fields of the UCPTcomInputCfg of the setpoint output.
  ''' </summary>
  Public Enum ComSetpointConfiguration
    SnvtId = 0
    IndexOfConfigProperty = 1
    MinSetpointCps = 2
    MaxSetpointCps = 3
    SelfDocEnabled = 8
  End Enum

  ''' <summary>
  ''' Bit indexes (node indexes of a SNVT_state) of the flags of the smart sensor configuration file.
  ''' </summary>
  Public Enum ConfigurationFileBitCodes
    ' Home page flag
    EcSmartSensor100SupportedIcon = 7
    EcSmartSensor200SupportedIcon = 6
    ECSmartSensorFCSupportedIcon = 5
    AutomaticCoolingHeatingChangeoverSensorSupportedIcon = 4
    EcSmartSensorVAVSupportedIcon = 2
    HomepageSmartSensorSupported = 6
    DisplayHvacModeIcon = 3
    ' Display flag
    DisplaySmartSensorSupported = 0
    DisplayPage1 = 1
    ' Fan speed flag
    FanSpeedOnOffConnectedOnly = 2
    FanSpeedVariableConnectedOnly = 3
    EnableSpeedButton = 7
    ' HVAC mode flag 1
    EnableHvacModeButton = 0
    BlockFlag14 = 14
    BlockFlag15 = 15
  End Enum

End Namespace
