Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.EnOcean
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.IP2

Namespace UI.UIPlatforms.IP2.EnOcean
''' <summary>
''' Hooks the IP2 EnOcean extensions into the application, as the other plug-ins do: only extension
''' types are registered here; the platforms create them.
''' </summary>
Public Class IP2EnOceanApplicationExtension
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
		Platform.RegisterPlatformExtension(GetType(IP2Platform), GetType(IP2EnOceanPlatformExtension))
		UIPlatform.RegisterPlatformExtension(GetType(IP2UIPlatform), GetType(Global.Braretix.Gpl.IP2EnOceanUIPlatformExtension))
	End Sub

	Private Sub Unregister() Implements IApplicationExtension.Unregister

	End Sub

End Class
End Namespace
