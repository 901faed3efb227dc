' Says whether an import worker is idle, the zero default, or working.
Namespace Model.Configuration.IP.NLight.Import
    Public Enum NLightImportWorkerState
        Idle = 0
        Working
    End Enum
End Namespace
