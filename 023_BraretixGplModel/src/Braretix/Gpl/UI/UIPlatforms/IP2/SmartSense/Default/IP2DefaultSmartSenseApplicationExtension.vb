Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP2.SmartSense.Default
''' <summary>
''' Hooks the IP2 default SmartSense extensions into the application. Only extension types are registered here,
''' never instances; their constructors take the platform they extend.
''' </summary>
Public Class IP2DefaultSmartSenseApplicationExtension
	Implements IApplicationExtension

	Private WithEvents m_Application As GplApplication

	Public Sub New(ByVal application As GplApplication)
		m_Application = application
	End Sub

	Public ReadOnly Property Application() As GplApplication
		Get
			Return m_Application
		End Get
	End Property

	Private Sub Register() Implements IApplicationExtension.Register
    Platform.RegisterPlatformExtension(GetType(Global.Braretix.Gpl.Model.Platforms.IP2.IP2Platform), GetType(Global.Braretix.Gpl.Model.Platforms.SmartSense.Default.IP2.IP2DefaultSmartSensePlatformExtension))
    UIPlatform.RegisterPlatformExtension(GetType(Global.Braretix.Gpl.UI.UIPlatforms.IP2.IP2UIPlatform), GetType(Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense.Default.DefaultSmartSenseUIPlatformExtension))
	End Sub

	Private Sub Unregister() Implements IApplicationExtension.Unregister

	End Sub

End Class
End Namespace
