Namespace Configuration.Common.BLE
	''' <summary>
	''' Defines the possibles access rights for a BLE GATT characteristic
	''' </summary>
	<Flags>
	Public Enum BLECharacteristicPropertyFlags
		''' <summary>
		''' Each value is a single bit, so rights combine with Or, e.g. Read Or Notify = &amp;H12.
		''' </summary>
		None = &H0
		Read = &H2
		WriteWithoutResponse = &H4
		Write = &H8
		Notify = &H10
	End Enum
End Namespace
