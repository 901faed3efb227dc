Imports Braretix.Network.Data.Lon

Namespace Configuration.NeuronChip
    ''' <summary>
    ''' This interface shares its name with the ShortStack interface but has different members. This
    ''' one has NvType and SetResourceFormat; the ShortStack one has Type and SetType.
    ''' </summary>
    Public Interface INetworkVariableChangeableType

        ''' <summary>
        ''' Represents the represented format of the device
        ''' </summary>
        Property Format As TypeFormatInfo

        ''' <summary>
        ''' Represent the type of the NV.
        ''' </summary>
        ''' <remarks>
        ''' NV always uses simple type. This property obly represents the format (unscaled, scaled, character string, etc...)
        ''' </remarks>
        Property NvType As TypeFormatInfo

        ''' <summary>
        ''' Set the format of the Configuration's Nv based on the resource format
        ''' </summary>
        Sub SetResourceFormat()

    End Interface
End Namespace
