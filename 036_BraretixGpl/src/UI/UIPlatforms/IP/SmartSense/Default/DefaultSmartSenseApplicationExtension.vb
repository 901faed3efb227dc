' Registers the default SmartSense extensions with the application by type: a platform extension
' for IPPlatform, a UI platform extension for IPUIPlatform and a configuration compiler extension.
' Register and Unregister are private, so they can be called only through IApplicationExtension.
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP

Namespace UI.UIPlatforms.IP.SmartSense.Default
''' <summary>
''' Hooks the default SmartSense extensions into the application. Only extension types are registered here,
''' never instances; their constructors take the platform they extend.
''' </summary>
Public Class DefaultSmartSenseApplicationExtension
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

	''' <summary>
	''' Types, not instances, are handed over, so each registry creates the extension objects itself
	''' when it needs them.
	''' </summary>
	Private Sub Register() Implements IApplicationExtension.Register
    Platform.RegisterPlatformExtension(GetType(IPPlatform), GetType(Global.Braretix.Gpl.Model.Platforms.IP.SmartSense.Default.DefaultSmartSensePlatformExtension))
    UIPlatform.RegisterPlatformExtension(GetType(IPUIPlatform), GetType(DefaultSmartSenseUIPlatformExtension))
    Global.Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation.SmartSenseConfigurationCompiler.RegisterExtension(GetType(Global.Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation.Default.DefaultSmartSenseConfigurationCompilerExtension))
	End Sub

	Private Sub Unregister() Implements IApplicationExtension.Unregister

	End Sub

End Class
End Namespace
