Imports Braretix.Network.Data.Lon

Namespace Configuration.ShortStack
    ''' <summary>
    ''' Interface to regroup the common properties/methods for the objects that represents network variables with their status 
    ''' 
    ''' For instance:
    ''' NviNvoResource and ComSensorOutputResource share those common methods
    ''' ModifiableConfigurableResource
    ''' </summary>
    Friend Interface INetworkVariableStatusResource

        ''' <summary>
        ''' Number of value NVN by Network variable
        ''' </summary>
        ReadOnly Property NumberOfValuesPerNV As Integer

        ''' <summary>
        ''' Get the Cov Period property
        ''' </summary>
        ReadOnly Property CovPeriod As DrfConfigurationProperty

        'min send time configuration
        ReadOnly Property CovMinSendTime As DrfConfigurationProperty

        ''' <summary>
        ''' Get the variable name of new CMDRecord
        ''' </summary>
        Function GetCommonVariableName() As String

        ''' <summary>
        '''Get the symbolic format of the nv to use in the code
        ''' </summary>
        ''' <returns>symbolic format</returns>
        Function GetCommonVariableFormat() As String

    End Interface
End Namespace
