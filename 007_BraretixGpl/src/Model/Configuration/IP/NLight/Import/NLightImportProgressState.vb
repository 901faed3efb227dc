' Stages of import progress reporting, numbered from zero.
Namespace Model.Configuration.IP.NLight.Import
    Public Enum NLightImportProgressState
        Initial = 0
        Progress
        Final
    End Enum
End Namespace
