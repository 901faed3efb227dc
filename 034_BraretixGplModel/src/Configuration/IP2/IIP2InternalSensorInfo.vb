Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Configuration.IP2
    ''' <summary>
    ''' Represents the contract required to share information regarding internal sensors.
    ''' </summary>
    Public Interface IIP2InternalSensorInfo
        ''' <summary>
        ''' Gets the port associated with the internal sensor.
        ''' </summary>
        ''' <param name="project">The project containing the connected blocks.</param>
        ''' <returns>The associated port.</returns>
        Function GetPortFormat(project As Project) As PortFormat

    End Interface
End Namespace
