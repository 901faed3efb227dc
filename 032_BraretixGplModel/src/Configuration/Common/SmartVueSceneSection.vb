' Lists the SmartVue scene sections; 5 and 8 are unused, and the ShortStack names sit at 500 and
' 501.
Namespace Configuration.Common
	Public Enum SmartVueSceneSection
		MainRollingScenes = 0
		QuickEdit = 1
		MenuScenes = 2
		AdvancedMenuScenes = 3
		' ShortStack configurator names
		Alarms = 500
		Scenes = 501
	    ' Bacnet configurator names
	    Advanced = 4
	    Application = 6
	    Custom = 7
	    Submenu = 9
	    Undefined = 10
	End Enum
End Namespace
