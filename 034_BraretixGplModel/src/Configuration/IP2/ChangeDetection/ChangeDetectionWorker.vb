' Runs change detection work items through the shared generic worker and adds nothing of its own.
Namespace Configuration.IP2.ChangeDetection
    Public Class ChangeDetectionWorker
        Inherits Braretix.Shared.Workers.GenericWorker(Of ChangeDetectionWorkItem)
    End Class
End Namespace
