Namespace Lon.Lns

    ''' <summary>
    ''' Marks the entities backed by an LNS object.
    ''' </summary>
    Public Interface ILnsEntity
    End Interface

    ''' <summary>
    ''' An entity the LNS object server monitors, registered under its key.
    ''' </summary>
    Public Interface ILnsMonitorable

        Property MonitoringKey() As String

    End Interface

End Namespace
