Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP.MBus
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.IP

Namespace UI.UIPlatforms.IP.MBus
''' <summary>
''' Hooks the M-Bus extensions into the application, as the other plug-ins do: only extension
''' types are registered here; their constructors take the IPPlatform or IPUIPlatform they extend.
''' </summary>
Public Class MBusApplicationExtension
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
		Platform.RegisterPlatformExtension(GetType(IPPlatform), GetType(MbusPlatformExtension))
		UIPlatform.RegisterPlatformExtension(GetType(IPUIPlatform), GetType(MBusUIPlatformExtension))
	End Sub

	Private Sub Unregister() Implements IApplicationExtension.Unregister

	End Sub

End Class
End Namespace
