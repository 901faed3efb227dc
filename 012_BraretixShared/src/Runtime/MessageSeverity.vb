' Message severity levels; Info is an alias with the same value as Information.
Namespace Runtime

	Public Enum MessageSeverity

		Information
		Important
		Critical
		Warning
		[Error]
		Exception
		Medium
		Info = Information

	End Enum
End Namespace
