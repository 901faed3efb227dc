Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' Represents the constract required to get change detection results from a source.
    ''' </summary>
    Public Interface IChangeDetectionResultProducer

        ''' <summary>
        ''' Gets the collection of results.
        ''' </summary>
        ReadOnly Property Results As ChangeDetectionResultCollection
    End Interface
End Namespace
