' Resource configuration modes numbered 0 to 3, with Manual as the zero default.
Namespace Model.Configuration.IP.NLight
    Public Enum NLightResourceConfigurationMode
        Manual = 0
        Auto
        Simplified
        Full
    End Enum
End Namespace
