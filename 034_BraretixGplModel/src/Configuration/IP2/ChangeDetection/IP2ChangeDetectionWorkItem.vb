' Compares each IP2 resource's project configuration with the configuration its device reports,
' and adds one ChangeDetectionResult per compared resource to the inherited Results.
' InternalExecute times DetectResourceChanges. That method first collects write requests from the
' project resources, then reads every device configuration once through the device's
' RestGfxService and indexes it by id, and finally pairs the two sets by resource id. Cancellation
' is checked before each phase and before each resource, so a cancel stops the work between
' resources rather than partway through one.
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.Rest
Imports Braretix.Network.Data
Imports NLog

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2ChangeDetectionWorkItem
        Inherits ChangeDetectionWorkItem

#Region " Class Variables "

        Private Shared _Logger As Logger = NLog.LogManager.GetLogger("Model.ChangeDetection.IP2")

#End Region

#Region " Construction "

        Public Sub New(ByVal project As Project)
            MyBase.New(project)
        End Sub

#End Region

#Region " Other Events "

        ''' <summary>
        ''' The elapsed time is only logged at trace level and does not affect the results.
        ''' </summary>
        Protected Overrides Sub InternalExecute()
            Me.CancellationToken.ThrowIfCancellationRequested()

            Dim watch As New Stopwatch()
            watch.Start()

            DetectResourceChanges()

            watch.Stop()
            _Logger.Trace($"Performing change detection took {watch.ElapsedMilliseconds} ms.")
        End Sub

#End Region

#Region " Change detection "

        Private Sub DetectResourceChanges()
            Dim ct = Me.CancellationToken
            ct.ThrowIfCancellationRequested()

            Dim resources = Me.Project.ResourceManager.GetResources(Of IIP2Resource)(True)
            ' Only resources that should configure the device and that yielded a non-empty request
            ' list appear here, so other resources get no result at all.
            Dim projectWriteRequestsByResource As Dictionary(Of IIP2Resource, List(Of IP2ConfigurationRequest)) = Me.GatherProjectConfigurationRequests(resources)

            ' The device configurations are read once, up front, and are not read again for each
            ' resource.
            Dim devicesConfigsById As Dictionary(Of String, IResourceConfigurationData) = Me.GatherDeviceConfigurations(resources)

            Dim watch As New Stopwatch()
            watch.Start()
            For Each projectWriteRequests In projectWriteRequestsByResource
                ct = Me.CancellationToken
                ct.ThrowIfCancellationRequested()

                Dim res = projectWriteRequests.Key
                Dim writeRequests = projectWriteRequests.Value

                '//Get project configuration
                Dim info As ChangeInfo = Nothing
                ' Outcomes per resource: with a matching device configuration that the analysis
                ' says would change, info keeps the analysis text; with a matching configuration
                ' but no change, or an ineligible type, info is Nothing; with no id or no device
                ' entry, info reports "Never sent to device".
                Dim deviceConfig As IResourceConfigurationData = Nothing

                '//Get device configuration
                If Not String.IsNullOrEmpty(res.Id) AndAlso devicesConfigsById.TryGetValue(res.Id, deviceConfig) Then
                    ' OrElse short-circuits, so ineligible types never reach the request analysis.
                    If Not ChangeDetectionManager.IsTypeEligibleToChangeDetection(res.GetType) OrElse
                       Not Me.WouldGenerateConfigurationChanges(res.ConfigurationDataHandler, writeRequests, deviceConfig, info) Then
                        ' Cleared here because the analysis may have filled info through ByRef
                        ' even when it reported no changes.
                        info = Nothing
                    End If
                Else
                    ' The array is a one-element array that holds the enum's default value.
                    info = New ChangeInfo("Never sent to device", New ChangeSynchronizationAction(0) {})
                End If

                '// Add change detection result to results
                Dim ctrlId = ResourceChangeIdentifier.GetIdentifier(CType(res, ResourceUsageInfo))
                Dim cdResult = New ChangeDetectionResult(ctrlId, info)
                ' A result is added even when info is Nothing, which records that the resource was
                ' checked and matched.
                Me.Results.Add(cdResult)

            Next
            watch.Stop()
            _Logger.Trace($"Performing resource change detection took {watch.ElapsedMilliseconds} ms.")
        End Sub

        ''' <summary>
        ''' Builds the map of resource to write requests that DetectResourceChanges iterates. Each
        ''' resource must cast to AdvancedConfigurableResource; that cast sits outside the Try, so a
        ''' failed cast is not caught. A failure inside ProvideWriteRequests is logged and the
        ''' resource is skipped, so one faulty resource does not abort detection for the others.
        ''' Null or empty request lists are dropped.
        ''' </summary>
        Private Function GatherProjectConfigurationRequests(projectResources As List(Of IIP2Resource)) As Dictionary(Of IIP2Resource, List(Of IP2ConfigurationRequest))
            Dim watch As New Stopwatch()
            watch.Start()
            Dim writeRequestsByResource As New Dictionary(Of IIP2Resource, List(Of IP2ConfigurationRequest))
            For Each res In projectResources
                If CType(res, AdvancedConfigurableResource).ShouldConfigureDevice Then
                    Dim writeRequests As List(Of IP2ConfigurationRequest) = Nothing
                    Try
                        writeRequests = res.ProvideWriteRequests
                    Catch ex As System.Exception
                        IP2ChangeDetectionWorkItem._Logger.Error($"Failed gathering {CType(res, AdvancedConfigurableResource).GetDefaultNameToDisplay} ({CType(res, AdvancedConfigurableResource).Name}) configuration.", ex)
                    End Try

                    If writeRequests IsNot Nothing AndAlso writeRequests.Count <> 0 Then
                        writeRequestsByResource(res) = writeRequests
                    End If

                End If
            Next
            watch.Stop()
            _Logger.Trace($"Gathering project configurations took {watch.ElapsedMilliseconds} ms.")

            Return writeRequestsByResource
        End Function

        ''' <summary>
        ''' Makes one service call that returns every configuration on the device, then converts
        ''' each entry into configuration data keyed by its id.
        ''' </summary>
        Private Function GatherDeviceConfigurations(projectResources As List(Of IIP2Resource)) As Dictionary(Of String, IResourceConfigurationData)
            Dim watch As New Stopwatch()
            watch.Start()
            Dim devicesConfigsById As New Dictionary(Of String, IResourceConfigurationData)
            Dim ip2GfxConfigs As List(Of GfxServiceDeviceConfigurationInfo) = CType(Me.Project.DevicePlatform.Device, INetworkObject).GetService(Of RestGfxService).ReadConfigurations()
            Dim ip2ResourcesById As New Dictionary(Of String, IIP2Resource)

            For Each res In projectResources
                If ChangeDetectionManager.IsTypeEligibleToChangeDetection(res.GetType) Then
                    Dim instanceId = res.Id
                    If Not String.IsNullOrEmpty(instanceId) Then
                        ' If two eligible resources share an id, the later one overwrites the
                        ' earlier one in this index.
                        ip2ResourcesById(instanceId) = res
                    End If
                End If
            Next

            For Each cfg In ip2GfxConfigs
                Dim deviceConfig As IResourceConfigurationData = Nothing

                '//Search for device configuration related object
                Dim matchingGfxObject As IIP2Resource = Nothing
                ' A matching project resource parses the device entry with its own handler.
                ' Unmatched entries, and entries the handler turns into Nothing, fall back to the
                ' generic conversion below.
                If ip2ResourcesById.TryGetValue(cfg.Id, matchingGfxObject) Then
                    deviceConfig = matchingGfxObject.ConfigurationDataHandler.ReadConfigurationDataFromDevice(CType(Me.Project.DevicePlatform, IP2Platform), cfg)
                End If

                If deviceConfig Is Nothing Then
                    deviceConfig = IP2ResourceConfigurationDataHandler.CreateConfigurationDataFromGfxConfiguration(cfg)
                End If

                ' Add throws if the device reports the same id twice. Entries with no matching
                ' project resource are still stored, but DetectResourceChanges never looks them up
                ' because it walks project resources only.
                devicesConfigsById.Add(cfg.Id, deviceConfig)
            Next

            watch.Stop()
            _Logger.Trace($"Getting device configurations took {watch.ElapsedMilliseconds} ms.")

            Return devicesConfigsById
        End Function

        ''' <summary>
        ''' The handler fills info through ByRef and returns one flag per request. The resource
        ''' counts as changed if any flag is True. The caller always passes a List, so the cast from
        ''' IList succeeds.
        ''' </summary>
        Private Function WouldGenerateConfigurationChanges(requestAnalysisHandler As IIP2ConfigurationRequestAnalysisHandler, writeRequests As IList(Of IP2ConfigurationRequest), deviceConfiguration As IResourceConfigurationData, ByRef info As ChangeInfo) As Boolean
            Dim requestResults = requestAnalysisHandler.WouldWriteRequestsGenerateConfigurationChanges(CType(writeRequests, List(Of IP2ConfigurationRequest)), deviceConfiguration, info)
            Return requestResults.Any(Function(r) r.Value)
        End Function

#End Region

    End Class
End Namespace
