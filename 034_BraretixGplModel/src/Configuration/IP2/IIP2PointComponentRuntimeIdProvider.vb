Imports Braretix.Gpl.Model.Configuration.IP

Namespace Configuration.IP2

    ''' <summary>
    ''' Interface implemented by object capable of converting their point runtime ids from a config point id
    ''' </summary>
    Public Interface IIP2PointComponentRuntimeIdProvider

        ''' <summary>
        ''' Gets the runtime id from a point
        ''' </summary>
        Function GetPointRuntimeId([point] As IIPPointComponent) As Integer

        ''' <summary>
        ''' Gets the config point id from a runtime id
        ''' </summary>
        Function GetPointIdFromRuntimeId(runtimeId As Integer) As Integer
    End Interface

End Namespace
