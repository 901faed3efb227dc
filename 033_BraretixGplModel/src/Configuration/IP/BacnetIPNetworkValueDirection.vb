Namespace Configuration.IP
	''' <summary>
	''' Describes how data is exchange between the network values and the gpl elements
	''' </summary>
	<Flags()>
	Public Enum BacnetIPNetworkValueDirection
		Read = 1
		Write = 2
		''' <summary>
		''' Both is 1 Or 2 = 3. No member is 0, so an unset value has no direction name.
		''' </summary>
		Both = Read Or Write
	End Enum
End Namespace
