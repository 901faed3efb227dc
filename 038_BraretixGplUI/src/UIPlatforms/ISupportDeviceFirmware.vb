' Marks a UI platform that can upgrade a device's firmware.
Namespace UIPlatforms

    Public Interface ISupportDeviceFirmware
        Sub UpgradeDeviceFirmware()
	End Interface
End Namespace
