' Network value broadcast scopes, 0 to 3; [Global] escapes a keyword.
Namespace Configuration.IP
	Public Enum BacnetIPNetworkValueBroadcastMode
		None = 0
		Local = 1
		[Global] = 2
		Network = 3
	End Enum
End Namespace
