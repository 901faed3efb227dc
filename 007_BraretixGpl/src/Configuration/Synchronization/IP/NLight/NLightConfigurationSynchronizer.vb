' Re-imports the project's nLight device, profile and channel resources by identifier and marks as
' NotInSync each resource that no imported object matches. Each resource kind has a chain of
' overloads that fill in default options and a false force flag. A middle overload narrows the
' project's resources to the Unconfirmed ones unless forced. A worker then optionally rewrites
' identifiers, builds info objects from non-empty identifiers, runs an import request and, in a
' Finally block, flags every unmatched resource. This code only ever sets NotInSync and never sets
' any other status itself.
Imports NLog

Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Gpl.Model.Configuration.IP.NLight.Import
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Network.Data.NLight

Namespace Configuration.Synchronization.IP.NLight
Public Class NLightConfigurationSynchronizer
#Region "Non-public attributes"

   Dim m_Platform As IPPlatform
   Dim m_Project As Project
   ''' <summary>
   ''' The logger name is the shared synchronization name plus ".IP.NLight", so the Trace output of
   ''' this class can be routed or filtered under that name.
   ''' </summary>
   Dim m_Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization & ".IP.NLight")

#End Region

#Region "Properties"

   ''' <summary>
   '''   Gets the target platform.
   ''' </summary>
   Public ReadOnly Property Platform As IPPlatform
      Get
         Return m_Platform
      End Get
   End Property

   ''' <summary>
   '''   Gets the active project.
   ''' </summary>
   Public ReadOnly Property Project As Project
      Get
         Return m_Project
      End Get
   End Property

#End Region

#Region "Public methods"

   ''' <summary>
   '''   Creates a new instance of the <see cref="NLightConfigurationSynchronizer"/> class.
   ''' </summary>
   Public Sub New(platform As IPPlatform, project As Project)
      ' Both values are kept as given, with no null check; the project is read on every
      ' synchronization to reach its resource manager and to build import requests.
      m_Platform = platform
      m_Project = project
   End Sub

   ''' <summary>
   '''   Synchronizes the configurations if needed.
   ''' </summary>
   Public Sub SynchronizeConfiguration()
      SynchronizeConfiguration(False)
   End Sub

   ''' <summary>
   '''   Synchronizes the configurations if needed
   ''' </summary>
   ''' <param name="forceResynchronization">Flag indicating if the configuration must be resynchronized even if the project option indicates that the configuration is in sync.</param>
   Public Sub SynchronizeConfiguration(forceResynchronization As Boolean)
      ' A new options object has UpdateIdentifiers False, the Boolean default, so callers that
      ' pass no options never rewrite global device or channel mappings.
      SynchronizeConfiguration(New NLightConfigurationSynchronizerOptions, forceResynchronization)
   End Sub


   ''' <summary>
   '''   Synchronizes the configurations if needed
   ''' </summary>
   Public Sub SynchronizeConfiguration(options As NLightConfigurationSynchronizerOptions)
      SynchronizeConfiguration(options, False)
   End Sub


   ''' <summary>
   '''   Synchronizes the configurations if needed
   ''' </summary>
   Public Sub SynchronizeConfiguration(options As NLightConfigurationSynchronizerOptions, forceResynchronization As Boolean)
      ' The three kinds run in sequence: devices, then profiles, then channels. The worker Finally
      ' blocks do not catch exceptions, so an exception in one kind propagates and the later kinds
      ' are skipped.
      SynchronizeNLightDeviceResourceConfigurations(options, forceResynchronization)
      SynchronizeNLightProfileResourceConfigurations(options, forceResynchronization)
      SynchronizeNLightChannelResourceConfigurations(options, forceResynchronization)
   End Sub

#End Region

#Region "Device resources"

   ''' <summary>
   '''   Synchronizes the unconfirmed configurations.
   ''' </summary>
   Public Sub SynchronizeNLightDeviceResourceConfigurations()
      SynchronizeNLightDeviceResourceConfigurations(False)
   End Sub

   ''' <summary>
   '''   Synchronizes the configurations.
   ''' </summary>
   Public Sub SynchronizeNLightDeviceResourceConfigurations(forceResynchronization As Boolean)
      SynchronizeNLightDeviceResourceConfigurations(New NLightConfigurationSynchronizerOptions, forceResynchronization)
   End Sub


   ''' <summary>
   '''   Synchronizes the unconfirmed configurations.
   ''' </summary>
   Public Sub SynchronizeNLightDeviceResourceConfigurations(options As NLightConfigurationSynchronizerOptions)
      SynchronizeNLightDeviceResourceConfigurations(options, False)
   End Sub

   ''' <summary>
   '''   Synchronizes the configurations.
   ''' </summary>
   Public Sub SynchronizeNLightDeviceResourceConfigurations(options As NLightConfigurationSynchronizerOptions, forceResynchronization As Boolean)
      Dim deviceResources As List(Of NLightDeviceResource) = Me.Project.ResourceManager.GetResources(Of NLightDeviceResource)(True)
      If Not forceResynchronization Then
         ' Without forcing, resources already NotInSync or in any other non-Unconfirmed state are
         ' skipped. If none are Unconfirmed, the list is empty and the worker returns at once.
         deviceResources = deviceResources.Where(Function(r) r.InSyncStatusProperty.Value = NLightConfigurationInSyncStatus.Unconfirmed).ToList()
      End If
      m_Logger.Trace("Synchronizing project's unconfirmed nLight device configurations")
      SynchronizeNLightDeviceResourceConfigurations(deviceResources, options)
   End Sub

   ''' <summary>
   '''   Synchronizes the specified device resources.
   ''' </summary>
   Public Sub SynchronizeNLightDeviceResourceConfigurations(deviceResources As List(Of NLightDeviceResource))
      SynchronizeNLightDeviceResourceConfigurations(deviceResources, New NLightConfigurationSynchronizerOptions())
   End Sub

   ''' <summary>
   '''   Synchronizes the specified device resources.
   ''' </summary>
   Public Sub SynchronizeNLightDeviceResourceConfigurations(deviceResources As List(Of NLightDeviceResource), options As NLightConfigurationSynchronizerOptions)
      ' Returning before the Try means the Finally does not run, so an empty input changes no
      ' status.
      If deviceResources.Count = 0 Then Return
      ' This list is declared outside the Try so that the Finally can read it. If anything throws
      ' before AddRange, it stays empty, every resource is flagged NotInSync, and the exception
      ' still propagates.
      Dim importDevices As New List(Of NLightDeviceInfo)

      Try

         ' re-write the device global mapping information
         If options.UpdateIdentifiers Then
            ' Runs only when options.UpdateIdentifiers is True, so the identifiers read below may
            ' still be the ones already stored on the resources.
            NLightResourceHelper.ApplyNLightDevicesGlobalMapping(deviceResources)
         End If

         ' Contains list of non-empty unique identifiers.
         Dim uniqueDevices As List(Of NLightDeviceInfo) = (From r In deviceResources Where Not String.IsNullOrEmpty(r.UniqueIdentifier.Value) Select New NLightDeviceInfo() With {.Identifier = r.UniqueIdentifier.Value}).ToList()

         ' A Return inside the Try still runs the Finally with an empty import list. For example,
         ' three resources that all have empty identifiers are all set to NotInSync without any
         ' request being sent.
         If uniqueDevices.Count = 0 Then Return

         ' A default CancellationToken can never be canceled, so the import runs to completion or
         ' fails.
         Dim ct As New Threading.CancellationToken
         Dim importDeviceRequest As New NLightDeviceImportRequest(Me.Project, uniqueDevices, Nothing)
         importDeviceRequest.Execute(ct)
         ' Only the Result's ImportedObjects are used; they decide which resources escape the
         ' NotInSync flag below.
         importDevices.AddRange(importDeviceRequest.Result.ImportedObjects)
      Finally

         For Each deviceResource In deviceResources
            ' Matching uses String.Equals(String, String), which is ordinal and case-sensitive.
            ' For example, with resources "1", "2" and "" and an import returning only "1", the
            ' "2" and "" resources become NotInSync and "1" keeps its status.
            If Not importDevices.Exists(Function(d As NLightDeviceInfo) As Boolean
                                           Return String.Equals(d.Identifier, deviceResource.UniqueIdentifier.Value)
                                        End Function) Then
               deviceResource.SetInSyncStatus(NLightConfigurationInSyncStatus.NotInSync)
            End If
         Next
      End Try
   End Sub

#End Region

#Region "Profile resources"

   ''' <summary>
   '''   Synchronizes the unconfirmed configurations.
   ''' </summary>
   Public Sub SynchronizeNLightProfileResourceConfigurations()
      SynchronizeNLightProfileResourceConfigurations(False)
   End Sub

   ''' <summary>
   '''   Synchronizes the configurations.
   ''' </summary>
   Public Sub SynchronizeNLightProfileResourceConfigurations(forceResynchronization As Boolean)
      SynchronizeNLightProfileResourceConfigurations(New NLightConfigurationSynchronizerOptions, forceResynchronization)
   End Sub


   ''' <summary>
   '''   Synchronizes the unconfirmed configurations.
   ''' </summary>
   Public Sub SynchronizeNLightProfileResourceConfigurations(options As NLightConfigurationSynchronizerOptions)
      SynchronizeNLightProfileResourceConfigurations(options, False)
   End Sub

   ''' <summary>
   '''   Synchronizes the configurations.
   ''' </summary>
   Public Sub SynchronizeNLightProfileResourceConfigurations(options As NLightConfigurationSynchronizerOptions, forceResynchronization As Boolean)
      Dim profileResources As List(Of NLightProfileResource) = Me.Project.ResourceManager.GetResources(Of NLightProfileResource)(True)
      If Not forceResynchronization Then
         ' The same Unconfirmed filter as for devices; forcing passes every profile resource from
         ' the resource manager to the worker.
         profileResources = profileResources.Where(Function(r) r.InSyncStatusProperty.Value = NLightConfigurationInSyncStatus.Unconfirmed).ToList()
      End If
      m_Logger.Trace("Synchronizing project's unconfirmed nLight profile configurations")
      SynchronizeNLightProfileResourceConfigurations(profileResources, options)
   End Sub

   ''' <summary>
   '''   Synchronizes the specified profile resources.
   ''' </summary>
   Public Sub SynchronizeNLightProfileResourceConfigurations(profileResources As List(Of NLightProfileResource))
      SynchronizeNLightProfileResourceConfigurations(profileResources, New NLightConfigurationSynchronizerOptions())
   End Sub


   ''' <summary>
   '''   Synchronizes the specified profile resources.
   ''' </summary>
   Public Sub SynchronizeNLightProfileResourceConfigurations(profileResources As List(Of NLightProfileResource), options As NLightConfigurationSynchronizerOptions)
      ' An empty input returns before the Try, so no profile status is touched.
      If profileResources.Count = 0 Then Return
      Dim importProfiles As New List(Of NLightProfileInfo)

      ' Unlike devices and channels, the profile identifiers are updated on every call, whatever
      ' the options say, before the identifiers are read.
      Try

         ' Update the profile identifiers
         NLightResourceHelper.UpdateProfileIdentifiers(profileResources)

         ' Contains list of non-empty unique identifiers.
         Dim profiles As List(Of NLightProfileInfo) = (From r In profileResources
                                                       Where Not String.IsNullOrEmpty(r.UniqueIdentifier.Value)
                                                       Select New NLightProfileInfo() With {.Name = r.ProfileName.Value, .Identifier = r.UniqueIdentifier.Value}
                                                       ).ToList()


         ' Returning here still runs the Finally, so profiles with no identifier after the update
         ' are all marked NotInSync.
         If profiles.Count = 0 Then Return

         Dim ct As New Threading.CancellationToken
         Dim importProfileRequest As New NLightProfileImportRequest(Me.Project, profiles, Nothing)
         importProfileRequest.Execute(ct)
         ' The request receives both name and identifier for each profile, but only the
         ' identifiers of the imported objects are used for matching below.
         importProfiles.AddRange(importProfileRequest.Result.ImportedObjects)

      Finally

         For Each profileResource In profileResources
            ' Profiles are matched on identifier alone, not on name. A profile whose name differs
            ' from the imported one but whose identifier is equal keeps its status.
            If Not importProfiles.Exists(Function(d As NLightProfileInfo) As Boolean
                                            Return String.Equals(d.Identifier, profileResource.UniqueIdentifier.Value)
                                         End Function) Then
               profileResource.SetInSyncStatus(NLightConfigurationInSyncStatus.NotInSync)
            End If
         Next
      End Try
   End Sub

#End Region

#Region "Channel resources"


   ''' <summary>
   '''   Synchronizes the configurations.
   ''' </summary>
   Public Sub SynchronizeNLightChannelResourceConfigurations(forceResynchronization As Boolean)
      SynchronizeNLightChannelResourceConfigurations(New NLightConfigurationSynchronizerOptions, forceResynchronization)
   End Sub

   ''' <summary>
   '''   Synchronizes the configurations.
   ''' </summary>
   Public Sub SynchronizeNLightChannelResourceConfigurations(options As NLightConfigurationSynchronizerOptions, forceResynchronization As Boolean)
      Dim channelResources As List(Of NLightChannelResource) = Me.Project.ResourceManager.GetResources(Of NLightChannelResource)(True)
      If Not forceResynchronization Then
         ' The Unconfirmed filter mirrors the device and profile paths; with forcing, every
         ' channel resource is included.
         channelResources = channelResources.Where(Function(r) r.InSyncStatusProperty.Value = NLightConfigurationInSyncStatus.Unconfirmed).ToList()
      End If
      m_Logger.Trace("Synchronizing project's unconfirmed nLight channel configurations")
      SynchronizeNLightChannelResourceConfigurations(channelResources, options)
   End Sub

   ''' <summary>
   '''   Synchronizes the specified channel resources.
   ''' </summary>
   Public Sub SynchronizeNLightChannelResourceConfigurations(resources As List(Of NLightChannelResource))
      SynchronizeNLightChannelResourceConfigurations(resources, New NLightConfigurationSynchronizerOptions())
   End Sub


   ''' <summary>
   '''   Synchronizes the specified channel resources.
   ''' </summary>
   Public Sub SynchronizeNLightChannelResourceConfigurations(resources As List(Of NLightChannelResource), options As NLightConfigurationSynchronizerOptions)
      ' An empty input returns before the Try, so the Finally does not run and no status is
      ' touched.
      If resources.Count = 0 Then Return
      Dim import As New List(Of NLightChannelInfo)

      ' Channel identifiers are prepared in two steps: the global mapping is applied only when
      ' UpdateIdentifiers is True, and the global channel identifiers are updated on every call
      ' after that.
      Try
         ' Write the channel global mapping information
         If options.UpdateIdentifiers Then
            NLightResourceHelper.ApplyNLightChannelsGlobalMapping(resources)
         End If

         ' Once the global mapping has been built or applied, the global channel identifier is updated or generated.
         NLightResourceHelper.UpdateGlobalChannelsIdentifiers(resources)

         ' Retrieve the channel, the unique identifier must not be empty
         Dim channels As List(Of NLightChannelInfo) = (From r In resources
                                                       Where Not String.IsNullOrEmpty(r.UniqueId.Value)
                                                       Select New NLightChannelInfo() With {.UniqueId = r.UniqueId.Value}
                                                       ).ToList()

         ' This Return still runs the Finally. With an empty import list, every channel whose
         ' UniqueId is empty, and every other channel in the list, is set to NotInSync.
         If channels.Count = 0 Then Return

         ' This token is also never canceled.
         Dim ct As New Threading.CancellationToken
         Dim request As New NLightChannelImportRequest(Me.Project, channels, Nothing)
         request.Execute(ct)
         import.AddRange(request.Result.ImportedObjects)

      Finally

         For Each resource In resources
            ' Channels are matched on UniqueId, not UniqueIdentifier as devices and profiles are.
            ' The comparison is again ordinal and case-sensitive, so "C1" and "c1" do not match.
            If Not import.Exists(Function(d As NLightChannelInfo) As Boolean
                                    Return String.Equals(d.UniqueId, resource.UniqueId.Value)
                                 End Function) Then
               resource.SetInSyncStatus(NLightConfigurationInSyncStatus.NotInSync)
            End If
         Next
      End Try
   End Sub

#End Region

End Class
End Namespace
