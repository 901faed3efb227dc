Imports Braretix.Network.Data

Namespace Configuration.Common
    ''' <summary>
    ''' Provides information about the kind of processing required for a given <see cref="IDevice"/>'s configuration.
    ''' </summary>
    ''' <remarks>
    ''' This interface should not be confused with <see cref="Generators.IDeviceGplGeneratorProvider"/>, 
    ''' which supports providing an <see cref="Generators.IDeviceGplGenerator"/> for given <see cref="IDevice"/>
    ''' instance's type information. <see cref="IDeviceConfigurationProcessingTypeChecker"/> and 
    ''' <see cref="Generators.IDeviceGplGeneratorProvider"/> CAN be implemented by the same class, but have 
    ''' different affinities and different method signatures.
    ''' </remarks>
    Public Interface IDeviceConfigurationProcessingTypeChecker
        ''' <summary>
        ''' Gets the <see cref="DeviceConfigurationProcessingType"/> for provided 
        ''' <see cref="IDevice"/>.
        ''' </summary>
        Function GetDeviceConfigurationProcessingType(device As IDevice) As DeviceConfigurationProcessingType
    End Interface

End Namespace
