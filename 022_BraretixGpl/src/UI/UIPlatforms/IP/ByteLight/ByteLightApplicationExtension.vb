' Hooks the ByteLight add-on into the application. Constructed with the application, it keeps a
' reference to it. When registered, it pairs the model extension with the IP platform and the UI
' extension with the IP UI platform, passing types rather than instances.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Platforms.IP.ByteLight
Imports Braretix.Gpl.Model.Compilation.IP.ByteLight
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.ByteLight
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.UI.UIPlatforms.IP.ByteLight
Imports Braretix.Gpl.UI.Documents
Namespace UI.UIPlatforms.IP.ByteLight
Public Class ByteLightApplicationExtension
	Implements IApplicationExtension

	Private WithEvents m_Application As GplApplication
	Private m_PlatformExtension As ByteLightPlatformExtension

	Public Sub New(ByVal application As GplApplication)
		m_Application = application
	End Sub

	Public ReadOnly Property Application() As GplApplication
		Get
			Return m_Application
		End Get
	End Property

	Private Sub Register() Implements IApplicationExtension.Register
    ' Both registrations are needed: the model side brings the toolbox, compilation and resource
    ' mapping, and the UI side brings the Configure action and the resource tree group.
    Platform.RegisterPlatformExtension(GetType(IPPlatform), GetType(ByteLightPlatformExtension))
    UIPlatform.RegisterPlatformExtension(GetType(IPUIPlatform), GetType(ByteLightUIPlatformExtension))
	End Sub

	Private Sub Unregister() Implements IApplicationExtension.Unregister

	End Sub

End Class
End Namespace
