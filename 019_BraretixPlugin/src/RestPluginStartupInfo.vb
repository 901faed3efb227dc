''' <summary>
''' What a REST application is started with beyond its connection; applications add their own
''' properties.
''' </summary>
Public Class RestPluginStartupInfo
End Class
