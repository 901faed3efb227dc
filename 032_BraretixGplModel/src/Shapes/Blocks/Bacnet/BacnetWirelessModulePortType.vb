' Kinds of port a BACnet wireless module block can expose, numbered from zero.
Namespace Shapes.Blocks.Bacnet
  Public Enum BacnetWirelessModulePortType
    Standard
    OutOfService
    Fault
    Reliability
    AlarmValue
    AlarmSetpoint
    InAlarm
    Update
    RSSI
  End Enum
End Namespace
