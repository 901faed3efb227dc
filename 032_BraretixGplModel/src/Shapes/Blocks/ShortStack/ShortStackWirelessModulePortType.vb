' Kinds of port a ShortStack wireless module block can expose, numbered from zero.
Namespace Shapes.Blocks.ShortStack
	Public Enum ShortStackWirelessModulePortType
		Standard
		OutOfService
		Fault
		Reliability
		Update
    RSSI
  End Enum

End Namespace
