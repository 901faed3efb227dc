Imports Braretix.Shared.Workers
Imports Braretix.Shared.Collections

Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' A typed <see cref="Worker"/>.
    ''' </summary>
    Public Class ChangeSynchronizationWorker
        Inherits GenericWorker(Of ChangeSynchronizationWorkItem)
    End Class
End Namespace
