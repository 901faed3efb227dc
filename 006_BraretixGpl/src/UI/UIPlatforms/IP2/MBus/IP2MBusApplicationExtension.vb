' Plugs IP2 M-Bus support into the application. When registered, it binds the model-side M-Bus
' platform extension to the IP2 platform and the UI-side extension to the IP2 UI platform.
' Unregister does nothing, and the application reference is only stored and exposed.
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.UI.UIPlatforms.IP2
Imports Braretix.Gpl.UI.UIPlatforms.IP2.MBus

Imports Braretix.Shared.Disposables


Namespace UI.UIPlatforms.IP2.MBus
Public Class IP2MBusApplicationExtension
  Implements IApplicationExtension

#Region "Construction"
  Public Sub New(application As GplApplication)
    Me.m_Application = application
  End Sub

#End Region

#Region "Public Interface"
  Public ReadOnly Property Application As GplApplication
    Get
      Return m_Application
    End Get
  End Property

  Private Sub Register() Implements IApplicationExtension.Register
    ' Model and UI registrations are made in pairs by platform type, so each extension is bound to
    ' its matching IP2 platform.
    Platform.RegisterPlatformExtension(GetType(Model.Platforms.IP2.IP2Platform), GetType(Model.Platforms.IP2.MBus.IP2MBusPlatformExtension))
    UIPlatform.RegisterPlatformExtension(GetType(IP2UIPlatform), GetType(IP2MBusUIPlatformExtension))
  End Sub

  Private Sub Unregister() Implements IApplicationExtension.Unregister
  End Sub

#End Region

#Region "Private Interface"
  Private WithEvents m_Application As GplApplication

#End Region

End Class

End Namespace
