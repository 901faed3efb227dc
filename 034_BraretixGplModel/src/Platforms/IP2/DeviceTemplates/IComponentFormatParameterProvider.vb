Namespace Platforms.IP2.DeviceTemplates
    ''' <summary>
    ''' Represents the contract required to access an object's component's format's parameters. 
    ''' </summary>
    Public Interface IComponentFormatParameterProvider
        ''' <summary>
        ''' Gets the format parameters.
        ''' </summary>
        ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter)
    End Interface
End Namespace
