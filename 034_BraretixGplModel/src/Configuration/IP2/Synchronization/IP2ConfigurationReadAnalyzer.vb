' Builds, for each IP2 resource in a project, the configuration data currently on the device,
' keyed by the read request that fetches it. The parameterless AnalyzeConfiguration fetches the
' project's resources and the device's GFX configuration list, then calls the list-based overload.
' That overload clears earlier results and matches each resource's GFX read request to a device
' configuration by GFX object Id. It then sends each of the resource's own read requests to the
' device over REST. ConfigurationReadRequests and DeviceGfxConfigurations hold the outcome of the
' last run.
Imports Braretix.Gpl.Model.Configuration.Common.Synchronization
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.Rest
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports NLog
Imports RestSharp
Namespace Configuration.IP2.Synchronization
''' <summary>
''' Resolves a set of <see cref="IResourceConfigurationData" /> from the device configurations for an <see cref="IIP2GfxConfigurableResource" />.
''' </summary>
Public Class IP2ConfigurationReadAnalyzer
    Implements IRequestBasedConfigurationReadAnalyzer

    Private ReadOnly m_Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization & ".IP2")

    Private ReadOnly m_Platform As IP2Platform
    Private ReadOnly m_Project As Project

    ''' <summary>
    ''' Maps each read request to the configuration data built for it. A value comes either from the
    ''' GFX configuration list or from the device's REST response. The dictionary is rebuilt from
    ''' empty on each analysis.
    ''' </summary>
    Private ReadOnly m_ConfigurationReadRequests As New Dictionary(Of IP2ConfigurationRequest, Object)

    ''' <summary>
    ''' This is Nothing until an analysis has run. Afterwards it is the list instance the caller
    ''' passed in.
    ''' </summary>
    Private m_DeviceGfxConfigurations As List(Of GfxServiceDeviceConfigurationInfo)

    ''' <summary>
    ''' Returns the same IP2Platform as Platform, exposed under the general platform type of
    ''' IConfigurationAnalyzer.
    ''' </summary>
    Private ReadOnly Property IConfigurationAnalyzer_Platform As Platforms.Platform Implements IConfigurationAnalyzer.Platform
        Get
            Return Platform
        End Get
    End Property

    ReadOnly Property Platform As IP2Platform Implements IRequestBasedConfigurationReadAnalyzer.Platform
        Get
            Return m_Platform
        End Get
    End Property

    Public ReadOnly Property Project As Project Implements IConfigurationAnalyzer.Project
        Get
            Return m_Project
        End Get
    End Property

    ReadOnly Property ConfigurationReadRequests As Dictionary(Of IP2ConfigurationRequest, Object)
        Get
            Return m_ConfigurationReadRequests
        End Get
    End Property

    ReadOnly Property DeviceGfxConfigurations As List(Of GfxServiceDeviceConfigurationInfo)
        Get
            Return m_DeviceGfxConfigurations
        End Get
    End Property

    Public Sub New(platform As IP2Platform, project As Project)
        m_Platform = platform
        m_Project = project
    End Sub

    Public Sub AnalyzeConfiguration() Implements IConfigurationReadAnalyzer.AnalyzeConfiguration
        Dim conResources As List(Of IIP2Resource) = Project.ResourceManager.GetResources(Of IIP2Resource)(True)
        Dim iGfxService As RestGfxService = Platform.Device.GetService(Of RestGfxService)()
        ' The GFX configurations are read once, so every resource is matched against the same
        ' list.
        Dim gfxConfigurations As List(Of GfxServiceDeviceConfigurationInfo) = iGfxService.ReadConfigurations()

        AnalyzeConfiguration(conResources, gfxConfigurations)
    End Sub

    Public Sub AnalyzeConfiguration(projectResources As List(Of IIP2Resource), deviceGfxConfigurations As List(Of GfxServiceDeviceConfigurationInfo))
        ' Both lists are required. Empty lists are allowed and leave the results empty.
        If (projectResources Is Nothing) Then
            Throw New ArgumentNullException("projectResources")
        ElseIf (deviceGfxConfigurations Is Nothing) Then
            Throw New ArgumentNullException("deviceGfxConfigurations")
        End If

        ' Clearing first means a resource skipped in this run keeps no entries from an earlier
        ' run.
        m_ConfigurationReadRequests.Clear()
        m_DeviceGfxConfigurations = deviceGfxConfigurations

        For Each projectResource As IIP2Resource In projectResources
            'Find DFC (API 2) read request (configuration data) for the project resource
            Dim allReadRequests As List(Of IP2ConfigurationRequest) = projectResource.ProvideReadRequests()
            ' Only the first request the handler accepts as a GFX read request is used. A resource
            ' without one gets no entries at all.
            Dim dfcReadRequest As IP2ConfigurationRequest = allReadRequests.FirstOrDefault(Function(r) projectResource.ConfigurationDataHandler.IsGfxReadRequest(r))
            If (dfcReadRequest Is Nothing) Then
                Continue For
            End If
            'Find GFX (API 1) read request (configuration data) for the project resource

            Dim gfxDeviceConfiguration As GfxServiceDeviceConfigurationInfo = TryFindRequestDeviceGfxConfiguration(dfcReadRequest, Me.DeviceGfxConfigurations)
            ' If the device has no configuration for the resource's GFX object, the resource's
            ' other read requests are skipped too, so no REST calls are made for it.
            If (gfxDeviceConfiguration Is Nothing) Then
                Continue For
            End If 'No configurations found
            m_ConfigurationReadRequests(dfcReadRequest) = IP2ResourceConfigurationDataHandler.CreateConfigurationDataFromGfxConfiguration(gfxDeviceConfiguration)

            'Create the GFX configuration data based on GFX request
            Dim allGfxReadRequests As List(Of IP2ConfigurationRequest) = (From r In allReadRequests Where (TypeOf r.Context Is IP2ResourceConfigurationContext) AndAlso (DirectCast(r.Context, IP2ResourceConfigurationContext).Resource Is projectResource)).ToList()
            ' Only requests whose context names this exact resource instance, compared by
            ' reference, are sent. If a request stored just above also passes this filter, its
            ' entry is replaced by the response-based data.
            For Each readReq As IP2ConfigurationRequest In allGfxReadRequests
                'Send request to device
                Dim gfxReadRequestResponse As IRestResponse = Platform.Device.GetService(Of IRestCommunicationService)().SendRequest(GenericRequestFactory.CreateRequest(readReq.Data))
                'Create configuration data
                Dim gfxConfigurationData As IResourceConfigurationData = projectResource.ConfigurationDataHandler.CreateConfigurationDataFromReadRequestResponse(readReq, gfxReadRequestResponse)
                ' Requests are sent one after another, each waiting for its response. The indexer
                ' is used, so a repeated request replaces its earlier entry instead of throwing.
                m_ConfigurationReadRequests(readReq) = gfxConfigurationData
            Next
        Next
    End Sub

    Private Function TryFindRequestDeviceGfxConfiguration(request As IP2ConfigurationRequest, deviceConfigurations As List(Of GfxServiceDeviceConfigurationInfo)) As GfxServiceDeviceConfigurationInfo
        ' Only requests with a GFX configuration context can be matched; any other request gives
        ' Nothing.
        Dim context As IP2GfxConfigurationContext = TryCast(request.Context, IP2GfxConfigurationContext)
        If (context Is Nothing) Then
            Return Nothing
        End If
        ' String.Equals compares Ids ordinally and case-sensitively, and the first match wins. If
        ' the context has no GfxObject, the lookup compares against Nothing, which matches only a
        ' configuration whose Id is also Nothing.
        Return deviceConfigurations.FirstOrDefault(Function(r) String.Equals(r.Id, context.GfxObject?.Id))
    End Function

End Class
End Namespace
