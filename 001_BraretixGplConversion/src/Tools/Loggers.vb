' Provides one shared NLog logger named "ErrorManager:Project.Conversion". The name field is
' declared above Logger because shared initializers run in source order and Logger's initializer
' reads it.
Imports NLog

Namespace Tools
Public NotInheritable Class Loggers

    Private Shared _AsemblyLogginName As Object = "ErrorManager:Project"

    Public Shared Property Logger() As Logger = NLog.LogManager.GetLogger(Conversion)

    Private Shared ReadOnly Property Conversion() As String
        Get
            Return _AsemblyLogginName & ".Conversion"
        End Get
    End Property

End Class
End Namespace
