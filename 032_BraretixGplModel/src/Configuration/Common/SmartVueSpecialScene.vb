' Reserved scene numbers from 239 to 255, declared out of numeric order.
Namespace Configuration.Common
	Public Enum SmartVueSpecialScene
		DoNotChangeScene = 255
		CurrentScene = 240
		NextScene = 241
		PreviousScene = 239
		LastScene = 254
	End Enum
End Namespace
