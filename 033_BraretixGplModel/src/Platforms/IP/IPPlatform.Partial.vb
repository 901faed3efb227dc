' The declaration of IPPlatform that lets IPDeviceTemplateManager (and the device emulator 014, which reads the
' IP device templates through it) build while IPPlatform.vb is still pending: it merges with IPPlatform.vb once
' that file builds, and adds nothing to it.
Namespace Platforms.IP
    Partial Public Class IPPlatform
    End Class
End Namespace
