Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' Represents the contract required to verify that the configuration of an IP2 resource is synced to its device configuration.
    ''' </summary>
    Public Interface IIP2ResourceConfigurationAnalyzer
        ''' <summary>
        ''' Gets a value indicating whether this analyzer is able to analyze resources of the specified type.
        ''' </summary>
        ''' <param name="resourceType">The type of resource for which to verify.</param>
        Function CanAnalyze(resourceType As Type) As Boolean

        ''' <summary>
        ''' Verifies that the project configuration of the resource is synced to its device configuration.
        ''' </summary>
        ''' <param name="resource">The resource for which to verify the configuration.</param>
        ''' <param name="projectConfig">The project configuration section.</param>
        ''' <param name="deviceConfig">The device configuration section.</param>
        ''' <returns>An <see cref="IP2ResourceConfigurationAnalysis"/> containing the synchro state of the resource.</returns>
        Function PerformBriefAnalysis(resource As IIP2Resource, projectConfig As IResourceConfigurationData, deviceConfig As IResourceConfigurationData) As IP2ResourceConfigurationAnalysis

        ''' <summary>
        ''' Verifies that the project configuration of the resource is synced to its device configuration.
        ''' </summary>
        ''' <param name="resource">The resource for which to verify the configuration.</param>
        ''' <param name="projectConfig">The project configuration section.</param>
        ''' <param name="deviceConfig">The device configuration section.</param>
        ''' <returns>An <see cref="IP2ResourceConfigurationDetailedAnalysis"/> containing the synchro state of the resource.</returns>
        Function PerformDetailedAnalysis(resource As IIP2Resource, projectConfig As IResourceConfigurationData, deviceConfig As IResourceConfigurationData) As IP2ResourceConfigurationDetailedAnalysis
    End Interface
End Namespace
