' Describes an import job against a project. Callers can subscribe to its executing, progress,
' error and executed events, then call Execute with a cancellation token. They read the outcome
' from Result, which points back to this request.
Imports System.Threading

Namespace Model.Configuration.IP.NLight.Import
    Public Interface INLightImportRequest
        ReadOnly Property Project As Project
        ReadOnly Property Result As INLightImportResult
        ReadOnly Property ObjectsToImport As IEnumerable(Of Object)

        Event Executing(ByVal sender As Object, ByVal e As NLightImportRequestEventArgs)
        Event ProgressChanged(ByVal sender As Object, ByVal e As NLightImportRequestProgressChangedEventArgs)
        Event [Error](ByVal sender As Object, ByVal e As NLightImportRequestEventArgs)
        Event Executed(ByVal sender As Object, ByVal e As NLightImportRequestEventArgs)

        ''' <summary>
        ''' The token lets the caller ask for the running import to stop.
        ''' </summary>
        Sub Execute(ByVal cancellationToken As CancellationToken)
    End Interface
End Namespace
