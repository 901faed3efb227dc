' Exposes the outcome of an import request as imported, not-imported and remaining objects. The
' exception is the only settable member.
Namespace Model.Configuration.IP.NLight.Import

    Public Interface INLightImportResult
        ReadOnly Property Request() As INLightImportRequest
        ReadOnly Property RemainingObjectsToImport() As IEnumerable(Of Object)
        ReadOnly Property ImportedObjects As IEnumerable(Of Object)
        ReadOnly Property NotImportedObjects As IEnumerable(Of Object)
        Property Exception() As Exception
    End Interface
End Namespace
