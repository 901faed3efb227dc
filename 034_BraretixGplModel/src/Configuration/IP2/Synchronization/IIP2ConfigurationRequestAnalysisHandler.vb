Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Interface implemented by objects able to determine if a change in device's configuration would result in some change in the project's configuration.
    ''' </summary>
    Public Interface IIP2ConfigurationRequestAnalysisHandler

        ''' <summary>
        ''' Determines for each write request of the collection whether it would cause a change in the specified device configuration.
        ''' </summary>
        ''' <param name="writeRequests">The collection of configuration write requests upon which to perform the analysis.</param>
        ''' <param name="deviceData">The device configuration upon which the write requests would be written to.</param>
        ''' <returns>A dictionary containing for each key request, true if the change would change the project config, otherwise false</returns>
        Function WouldWriteRequestsGenerateConfigurationChanges(writeRequests As List(Of IP2ConfigurationRequest), deviceData As IResourceConfigurationData) As Dictionary(Of IP2ConfigurationRequest, Boolean)

        ''' <summary>
        ''' Determines for each write request of the collection whether it would cause a change in the specified device configuration.
        ''' </summary>
        ''' <param name="writeRequests">The collection of configuration write requests upon which to perform the analysis.</param>
        ''' <param name="deviceData">The device configuration upon which the write requests would be written to.</param>
        ''' <param name="info">The currently populated change informations</param>
        ''' <returns>A dictionary containing for each key request, true if the change would change the project config, otherwise false</returns>
        Function WouldWriteRequestsGenerateConfigurationChanges(writeRequests As List(Of IP2ConfigurationRequest), deviceData As IResourceConfigurationData, ByRef info As ChangeInfo) As Dictionary(Of IP2ConfigurationRequest, Boolean)
    End Interface
End Namespace
