' The two categories tagged onto SmartVueSceneFunction members: Display = 0 and Edit = 1.
Namespace Configuration.Common
	Public Enum SmartVueSceneFunctionType
		Display = 0
		Edit = 1
	End Enum
End Namespace
