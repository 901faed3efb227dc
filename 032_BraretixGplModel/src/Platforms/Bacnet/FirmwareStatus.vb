' Firmware check results; ValidFirmware is 0 and the values 1 to 7 each name a failure.
Namespace Platforms.Bacnet
  Public Enum FirmwareStatus
    ValidFirmware = 0
    InvalidSize = 1
    InvalidCreationDate = 2
    InvalidModelType = 3
    InvalidVersion = 4
    InvalidCrc = 5
    InvalidFile = 6
    UnknownProblem = 7
  End Enum
End Namespace
