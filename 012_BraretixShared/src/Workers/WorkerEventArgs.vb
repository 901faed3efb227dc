' Carries the Worker that raised an event; the constructor sets the reference once, and afterwards
' it is only read.
Namespace Workers
Public Class WorkerEventArgs
    Inherits EventArgs

    Private _Worker As Worker
    Public ReadOnly Property Worker As Worker
        Get
            Return _Worker
        End Get
    End Property

    Public Sub New(worker As Worker)
        _Worker = worker
    End Sub

End Class
End Namespace
