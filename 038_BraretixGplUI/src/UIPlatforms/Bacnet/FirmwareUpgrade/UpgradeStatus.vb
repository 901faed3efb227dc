Namespace UIPlatforms.Bacnet.FirmwareUpgrade
''' <summary>
''' Status of the upgrade
''' </summary>
<Flags>
Public Enum UpgradeStatus
	''' <summary>
	''' Values are implicit, 0 to 3 in declaration order, so reordering changes them.
	''' </summary>
	Successful
	Warning
	Failed
	AlreadyUpToDate
End Enum
End Namespace
