' Compares an IP2 project's resources against the configurations read from the device and builds
' request lists: writes for resources whose data would change the device, deletes for device
' configurations that no project resource claims or whose resource was renumbered, and program
' writes from compiled code. AnalyzeConfiguration first lets AnalyzeRenumberedResourceDeletion
' remove renumbered entries from the device list, then matches each resource's requests to device
' entries by Id through TryFindRequestDeviceGfxConfiguration. Entries left unmatched are queued
' for deletion. AnalyzeProgramCode is independent of it, but it caches the compilation output it
' produces so later calls reuse it.
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.IP2
Imports  Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Packaging
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.Context
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.Rest
Imports Braretix.Gpl.Model.Resources
Imports Braretix.Gpl.Model.Resources.IP2
Imports NLog

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Analyzes differences between readable parameters of each resource of the project and current 
    ''' configuration in device. When writable parameters value in device are different from 
    ''' those of the project, a <see cref="IP2ConfigurationRequest"/> is created to modify
    ''' the value in device.
    ''' </summary>
    Public Class IP2ConfigurationWriteAnalyzer
        Implements IRequestBasedConfigurationWriteAnalyzer

        ''' <summary>
        ''' The logger name extends the shared synchronization logger name with ".IP2", so these
        ''' messages can be filtered apart from other platforms.
        ''' </summary>
        Private ReadOnly m_Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization & ".IP2")

        Private ReadOnly m_Platform As IP2Platform
        ReadOnly Property Platform As IP2Platform
            Get
                Return m_Platform
            End Get
        End Property

        Private ReadOnly m_Project As Project

        ''' <summary>
        ''' The request lists are exposed directly and are filled in place. Each Analyze method
        ''' clears only its own lists, so program requests survive a configuration analysis and the
        ''' reverse.
        ''' </summary>
        Private ReadOnly m_ConfigurationWriteRequests As New List(Of IP2ConfigurationRequest)
        ReadOnly Property ConfigurationWriteRequests As List(Of IP2ConfigurationRequest)
            Get
                Return m_ConfigurationWriteRequests
            End Get
        End Property
        Private ReadOnly m_ProgramWriteRequests As New List(Of IP2ConfigurationRequest)
        ReadOnly Property ProgramWriteRequests As List(Of IP2ConfigurationRequest)
            Get
                Return m_ProgramWriteRequests
            End Get
        End Property
        Private ReadOnly m_ConfigurationDeleteRequests As New List(Of IP2ConfigurationRequest)
        ReadOnly Property ConfigurationDeleteRequests As List(Of IP2ConfigurationRequest)
            Get
                Return m_ConfigurationDeleteRequests
            End Get
        End Property

        ''' <summary>
        ''' When this stays Nothing, AnalyzeProgramCode compiles the project on demand and stores
        ''' the result here. Later calls then reuse that output instead of compiling again.
        ''' </summary>
        Private m_CompilationOutput As IP2Output
        Public ReadOnly Property CompilationOutput As IP2Output
            Get
                Return Me.m_CompilationOutput
            End Get
        End Property

        ''' <summary>
        ''' Explicit interface implementation that hands out the same IP2Output through the
        ''' platform-neutral base type.
        ''' </summary>
        Private ReadOnly Property CompilationOutput_ As CompilationOutput Implements IConfigurationWriteAnalyzer.CompilationOutput
            Get
                Return Me.CompilationOutput
            End Get
        End Property

        ''' <summary>
        ''' Defaults to True. When False, AnalyzeProgramCode neither compiles nor adds program
        ''' requests.
        ''' </summary>
        Private m_IncludeCompilationOutput As Boolean = True
        Public Property IncludeCompilationOutput As Boolean
            Get
                Return Me.m_IncludeCompilationOutput
            End Get
            Set
                Me.m_IncludeCompilationOutput = Value
            End Set
        End Property

        ''' <summary>
        ''' When set, every resource skips change detection and sends all of its write requests.
        ''' </summary>
        Private m_ForceOverwrite As Boolean
        Public Property ForceOverwrite As Boolean
            Get
                Return Me.m_ForceOverwrite
            End Get
            Set
                Me.m_ForceOverwrite = Value
            End Set
        End Property

        ''' <summary>
        ''' Types are matched exactly with List.Contains, so adding a base type does not force
        ''' overwriting of its subclasses.
        ''' </summary>
        Private ReadOnly m_ForceResourceTypesOverwrite As New List(Of Type)

        Public ReadOnly Property ForceResourceTypesOverwrite As List(Of Type)
            Get
                Return m_ForceResourceTypesOverwrite
            End Get
        End Property

        Private ReadOnly Property Platform_ As Platform Implements IConfigurationAnalyzer.Platform
            Get
                Return Me.Platform
            End Get
        End Property

        Public ReadOnly Property Project As Project Implements IConfigurationAnalyzer.Project
            Get
                Return Me.m_Project
            End Get
        End Property

        ''' <summary>
        ''' Instantiates a new <see cref="IP2ConfigurationWriteAnalyzer"/>.
        ''' </summary>
        ''' <param name="platform">The <see cref="IP2Platform"/> to analyze.</param>
        ''' <param name="project">The <see cref="Project"/> to analyze.</param>
        Public Sub New(platform As IP2Platform, project As Project)
            ' Passing Nothing as output defers compilation to the first AnalyzeProgramCode call.
            Me.New(platform, project,Nothing)
        End Sub

        ''' <summary>
        ''' Instantiates a new <see cref="IP2ConfigurationWriteAnalyzer"/>.
        ''' </summary>
        ''' <param name="platform">The <see cref="IP2Platform"/> to analyze.</param>
        ''' <param name="project">The <see cref="Project"/> to analyze.</param>
        ''' <param name="compilationOutput">A pre-compiled output.</param>
        Public Sub New(platform As IP2Platform, project As Project, compilationOutput As IP2Output)
            Me.m_Platform = platform
            Me.m_Project = project
            Me.m_CompilationOutput = compilationOutput
        End Sub

        ''' <summary>
        ''' Analyzes configuration differences for all resources.
        ''' </summary>
        Public Sub AnalyzeConfiguration() Implements IConfigurationWriteAnalyzer.AnalyzeConfiguration

            ' Wall-clock start time, used only for the duration logged at the end.
            Dim start = DateTime.Now

            Me.ConfigurationWriteRequests.Clear()
            Me.ConfigurationDeleteRequests.Clear()

            ' Resources are read once here and then shared by both the renumbering pass and the
            ' per-resource loop.
            Dim resources = Project.ResourceManager.GetResources(Of IIP2Resource)(True)
            Dim deviceConfigs As List(Of GfxServiceDeviceConfigurationInfo) = Platform.Device.GetService(Of RestGfxService).ReadConfigurations()

            m_Logger.Info($"Comparing {resources.Count} project configuration(s) with {deviceConfigs.Count} from device...")

            ' Must run before the copy below. It removes the device entries it deletes from
            ' deviceConfigs, so they are not queued for deletion a second time as unmatched
            ' entries.
            AnalyzeRenumberedResourceDeletion(resources, deviceConfigs)

            ' Starts as every remaining device entry. Each entry claimed by a resource is removed,
            ' and whatever is left at the end is deleted from the device.
            Dim ignoredDevices As New List(Of GfxServiceDeviceConfigurationInfo)(deviceConfigs)

            For Each resource As IIP2Resource In resources
                ' Write configurations
                Dim writeRequests = resource.ProvideWriteRequests()
                ' A resource with no write requests claims no device entry, so a device
                ' configuration with its Id stays in ignoredDevices and is deleted.
                If writeRequests.Count = 0 Then Continue For

                ' Only the first request the handler recognises as a gfx write is used to locate
                ' the device entry. Without one, deviceConfiguration stays Nothing and no change
                ' detection happens.
                Dim resourceConfigurationRequest = writeRequests.FirstOrDefault(Function(r) resource.ConfigurationDataHandler.IsGfxWriteRequest(r))
                ' Link requests are the other requests whose context points back to this same
                ' resource. Requests with any other context are never compared, so they are always
                ' written.
                Dim linkRequests = writeRequests.Where(Function(r) r IsNot resourceConfigurationRequest AndAlso TryCast(r.Context, IP2ResourceConfigurationContext)?.Resource Is resource).ToList()

                Dim deviceConfiguration As GfxServiceDeviceConfigurationInfo = If(resourceConfigurationRequest Is Nothing, Nothing, TryFindRequestDeviceGfxConfiguration(resourceConfigurationRequest, ignoredDevices))
                ' The entry is claimed before ShouldConfigureDevice is checked. A matched
                ' configuration is therefore kept on the device even when the resource is not
                ' configured or is skipped below.
                If deviceConfiguration IsNot Nothing Then ignoredDevices.Remove(deviceConfiguration)

                If DirectCast(resource, AdvancedConfigurableResource).ShouldConfigureDevice() Then

                    ' Works on a copy, so removing unchanged requests leaves writeRequests intact.
                    Dim filteredConfigurationsToWrite = New List(Of IP2ConfigurationRequest)(writeRequests)

                    ' Change detection needs both a non-forced resource and a device entry. A
                    ' resource with no entry on the device has all its requests written.
                    If Not ShouldForceOverwrite(resource) AndAlso deviceConfiguration IsNot Nothing Then
                        Dim changeDetectionAttribute = DirectCast(resource.GetType().GetCustomAttributes(GetType(ChangeDetectionEligibleAttribute), True).FirstOrDefault(), ChangeDetectionEligibleAttribute)
                        ' A resource type marked as not eligible for change detection sends
                        ' nothing at all, not even unchanged requests. A resource without the
                        ' attribute is treated as eligible.
                        If changeDetectionAttribute IsNot Nothing AndAlso Not changeDetectionAttribute.IsEligible Then
                            m_Logger.Warn(String.Format("{0} ({1}) will not been sent to device.", DirectCast(resource, ResourceUsageInfo).GetDefaultNameToDisplay(), DirectCast(resource, ResourceUsageInfo).Name))
                            Continue For
                        End If

                        Dim deviceData As IResourceConfigurationData = resource.ConfigurationDataHandler.ReadConfigurationDataFromDevice(Platform, deviceConfiguration)

                        ' resourceConfigurationRequest is known to be non-null here, because a
                        ' device entry can only be found through it.
                        Dim allWriteRequests = New List(Of IP2ConfigurationRequest) From {resourceConfigurationRequest}
                        allWriteRequests.AddRange(linkRequests)

                        ' Requests mapped to False are dropped, while requests missing from the
                        ' result are kept. For example, for writeRequests [gfx, link1, link2,
                        ' other] and a result {gfx: False, link1: True, link2: False}, only link1
                        ' and other are written.
                        Dim dataIsDifferent = resource.ConfigurationDataHandler.WouldWriteRequestsGenerateConfigurationChanges(allWriteRequests, deviceData)

                        For Each dataIsDifferentKvP In dataIsDifferent
                            Dim request = dataIsDifferentKvP.Key
                            Dim overwrite = dataIsDifferentKvP.Value
                            If Not overwrite Then filteredConfigurationsToWrite.Remove(request)
                        Next
                    End If

                    For Each request In filteredConfigurationsToWrite
                        OnWriteConfiguration(request)
                    Next
                End If

            Next

            ' Everything not claimed by a resource's gfx request is removed from the device.
            For Each config As GfxServiceDeviceConfigurationInfo In ignoredDevices
                OnDeleteConfiguration(config)
            Next

            Dim [end] = DateTime.Now

            m_Logger.Info("Identified {0} configuration(s) to be updated in device.", m_ConfigurationWriteRequests.Count)
            m_Logger.Info("Identified {0} configuration(s) to be deleted from device.", m_ConfigurationDeleteRequests.Count)
            m_Logger.Info("Comparison took {0} sec.", [end].Subtract(start).TotalSeconds)

        End Sub

        ''' <summary>
        ''' Takes the Id from the gfx object or from the resource, depending on the context type,
        ''' and returns the first device entry with exactly that Id, compared with case-sensitive
        ''' ordinal String.Equals. Other context types, or a null or empty Id, yield Nothing.
        ''' </summary>
        Private Function TryFindRequestDeviceGfxConfiguration(request As IP2ConfigurationRequest, deviceConfigurations As List(Of GfxServiceDeviceConfigurationInfo)) As GfxServiceDeviceConfigurationInfo
            Dim forId As String = Nothing
            Select Case True
                Case TypeOf request.Context Is IP2GfxConfigurationContext
                    Dim context = DirectCast(request.Context, IP2GfxConfigurationContext)
                    forId = context.GfxObject?.Id
                Case TypeOf request.Context Is IP2ResourceConfigurationContext
                    Dim context = DirectCast(request.Context, IP2ResourceConfigurationContext)
                    forId = TryCast(context.Resource, IIP2Resource)?.Id
            End Select
            If String.IsNullOrEmpty(forId) Then
                Return Nothing
            End If
            Return deviceConfigurations.FirstOrDefault(Function(r) String.Equals(r.Id, forId))
        End Function

        Private Sub OnWriteConfiguration(writeRequest As IP2ConfigurationRequest)
            ConfigurationWriteRequests.Add(writeRequest)
        End Sub

        Private Sub OnDeleteConfiguration(deviceConfiguration As GfxServiceDeviceConfigurationInfo)
            ' A new packager is built for each deletion. If it returns no request, the device
            ' entry is silently left in place.
            Dim packager As New IP2GfxConfigurationRequestPackager(Me.Platform)

            Dim deleteRequest As IP2ConfigurationRequest = packager.PackageDeleteRequest(deviceConfiguration.Id)
            If deleteRequest IsNot Nothing Then ConfigurationDeleteRequests.Add(deleteRequest)
        End Sub

        Private Sub AnalyzeRenumberedResourceDeletion(projectResources As List(Of IIP2Resource), deviceResourceList As List(Of GfxServiceDeviceConfigurationInfo))
            ' Maps each resource type to the indexes that renumbering moved resources onto. An
            ' empty map means nothing was renumbered, so the pass ends here.
            Dim deletedTypesAndIndexes As Dictionary(Of Type, List(Of Integer)) = Project.ResourceManager.ResourceRenumberMonitor.GetRenumebringDestinationResourceTypesAndIndexes()
            If deletedTypesAndIndexes.Count = 0 Then
                Return
            End If

            For Each projectResource In projectResources
                ' A resource matches only when its exact runtime type is a key and its Index is
                ' listed for that type. For example, with {T: [3, 5]}, a resource of type T with
                ' index 5 matches, but index 4 does not.
                If deletedTypesAndIndexes.Any(Function(pair) pair.Key Is DirectCast(projectResource, AdvancedConfigurableResource).GetType() AndAlso pair.Value.Contains(DirectCast(projectResource, AdvancedConfigurableResource).Index)) Then
                    Dim requestProvider = TryCast(projectResource, IIP2ConfigurationRequestProvider)
                    If requestProvider IsNot Nothing Then
                        Dim deleteRequests As List(Of IP2ConfigurationRequest) = requestProvider.ProvideDeleteRequests()
                        For Each request In deleteRequests
                            Dim deviceConfiguration As GfxServiceDeviceConfigurationInfo = TryFindRequestDeviceGfxConfiguration(request, deviceResourceList)
                            If deviceConfiguration IsNot Nothing Then
                                ' Removing the entry from the caller's list stops
                                ' AnalyzeConfiguration from matching it again or queuing a second
                                ' deletion for it.
                                deviceResourceList.Remove(deviceConfiguration)
                                OnDeleteConfiguration(deviceConfiguration)
                            End If
                        Next
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Analyzes the code of the project.
        ''' </summary>
        Public Sub AnalyzeProgramCode() Implements IConfigurationWriteAnalyzer.AnalyzeProgramCode
            Me.ProgramWriteRequests.Clear()

            ' Compiles only when output is wanted and none was supplied or produced earlier.
            If Me.IncludeCompilationOutput AndAlso Me.CompilationOutput Is Nothing Then
                m_Logger.Trace("Performing compilation of the project...")
                Dim compiler As IP2ProjectCodeCompiler = Me.CreateCompiler()

                compiler.CompileProject(Project)
                Me.m_CompilationOutput = DirectCast(compiler.Output, IP2Output)
            End If


            ' A successful output is wrapped as a program whose write requests are queued.
            If Me.IncludeCompilationOutput AndAlso Me.CompilationOutput.CompilationSucceeded Then
                m_Logger.Trace($"Including compiled code of {Me.CompilationOutput.TotalCodeSize} bytes to the list of configuration to send.")

                Dim program As New IP2Program(1, Me.Platform, Me.Project, Me.CompilationOutput)
                Me.ProgramWriteRequests.AddRange(program.ProvideWriteRequests())

            ElseIf Me.IncludeCompilationOutput AndAlso Me.CompilationOutput IsNot Nothing Then
                ' Reached when output is wanted but compilation failed. The failed output travels
                ' with the exception so callers can inspect the errors.
                Throw New CompilationException("Some errors occurred during compilation.", Me.CompilationOutput)
            End If
        End Sub

        Private Function CreateCompiler() As IP2ProjectCodeCompiler
            Dim compiler As IP2ProjectCodeCompiler = Me.Platform.CreateCompiler()

            ' Each IP platform extension gets the new compiler, along with this analyzer, before
            ' CompileProject runs, so it can adjust the compiler first.
            For Each ext In Me.Platform.GetPlatformExtensions().OfType(Of IPPlatformExtension)()
                ext.OnConfigurationAnalyserCompilerCreated(Me, compiler)
            Next

            Return compiler
        End Function

        Private Function ShouldForceOverwrite(resource As IIP2Resource) As Boolean
            ' The global flag wins. Otherwise the resource's exact runtime type must be listed in
            ' ForceResourceTypesOverwrite.
            Return Me.ForceOverwrite OrElse
                Me.ForceResourceTypesOverwrite.Contains(resource.GetType())
        End Function

    End Class
End Namespace
