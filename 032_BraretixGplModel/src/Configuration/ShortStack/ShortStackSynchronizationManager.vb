' Synchronizes a project with a ShortStack device over LON, in either direction. The constructor
' registers the named parameters, and InitializeTasks turns the direction and the parameter values
' into an ordered list of task delegates. These run between OnSynchronizationStarted, which halts
' the program object, and OnSynchronizationFinished, which restarts, enables or reboots it. On
' download, PrepareDataToDownload walks the memory map and packs compiled code, program properties
' and resource binary data into DataChunkInfo blocks, recording the configuration property
' bindings it meets; later tasks write those chunks with WriteFtpFile and then the bindings'
' configuration properties. On upload, configuration properties, network variables and FTP file
' contents are read back into the project's resources, and GetCompleteConfigurationBinaryData
' reuses the preparation pass in Full mode to produce a whole image.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.ShortStack
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports System.IO
Imports NLog
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Logging

Namespace Configuration.ShortStack

	Public Class ShortStackSynchronizationManager
		Inherits SynchronizationManager

		''' <summary>
		''' Finished chunks in the order they were opened. PrepareDataToDownload clears and refills
		''' this list, OnDownloadDataChunksToDevice sends the chunks in this order, and
		''' GetCompleteConfigurationBinaryData returns the first one.
		''' </summary>
		Private m_DataChunks As New List(Of DataChunkInfo)
		''' <summary>
		''' Chunk still being appended to. Nothing means the next WriteDataToChunk call opens a new
		''' chunk at the entry's computed offset. Each chunk is disposed before this field is
		''' replaced, so every chunk in m_DataChunks has its Data array set by the time preparation
		''' ends.
		''' </summary>
		Private m_CurrentDataChunk As DataChunkInfo

		''' <summary>
		''' Filled with the bindings of every resource whose data was collected, then consumed by
		''' OnWriteConfigurationPropertiesToDevice. PrepareDataToDownload and
		''' OnSendSchedulesAndCalendars each clear it before refilling, so it only holds the
		''' bindings of the latest of those passes.
		''' </summary>
		Private m_ConfigurationPropertyBindings As New List(Of ConfigurationPropertyBindingInfo)

		' The list of configuration property bindings handled by the last synchronization
		Public ReadOnly Property ConfigurationPropertyBindings As List(Of ConfigurationPropertyBindingInfo)
			Get
				Return m_ConfigurationPropertyBindings
			End Get
		End Property

		' indicates if a normal partial code download (performed at runtime) or a full code download (performed during the
		' project export), must be performed
		Private m_SyncMode As SynchronizationMode = SynchronizationMode.Normal

        Private m_Log As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization)
        ''' <summary>
        ''' Separate logger for per-resource byte counts and byte dumps; its own name lets its trace
        ''' level be set apart from the main synchronization log.
        ''' </summary>
        Private m_DataBytesLog As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization & ".Data")


        ''' <summary>
        ''' Passes the platform and resource manager to the base class and registers the twelve
        ''' parameters. InitializeTasks and OnSynchronizationFinished look them up by these exact
        ''' names, so a renamed parameter must be renamed there too.
        ''' </summary>
        Public Sub New(platform As ShortStackPlatform, resourceManager As ResourceManager)
			MyBase.New(platform, resourceManager)

			Me.AddParameter(New SynchronizationParameter("Configuration", "Project's Configuration", True, SynchronizationParameterOption.RequiresNetworkAccess Or SynchronizationParameterOption.RequiresSavingProject))
			Me.AddParameter(New SynchronizationParameter("ConfigurationProperties", "Configuration properties", True, SynchronizationParameterOption.RequiresNetworkAccess))
			Me.AddParameter(New SynchronizationParameter("DownloadGeneralValues", "Reinitialize non-controller specific values and constants", True, SynchronizationParameterOption.RequiresNetworkAccess Or SynchronizationParameterOption.RequiresSavingProject))
			Me.AddParameter(New SynchronizationParameter("DownloadControllerSpecificValues", "Reinitialize controller specific values and constants", False, SynchronizationParameterOption.RequiresNetworkAccess Or SynchronizationParameterOption.RequiresSavingProject))
			Me.AddParameter(New SynchronizationParameter("UploadGeneralValues", "Update non-controller specific values and constants", True, SynchronizationParameterOption.RequiresNetworkAccess))
			Me.AddParameter(New SynchronizationParameter("UploadControllerSpecificValues", "Update controller specific values and constants", True, SynchronizationParameterOption.RequiresNetworkAccess))
			Me.AddParameter(New SynchronizationParameter("ResetPersistency", "Reinitialize persistency", False, SynchronizationParameterOption.RequiresNetworkAccess))
			Me.AddParameter(New SynchronizationParameter("ResetObjectValues", "Clear object's values and overrides", False, SynchronizationParameterOption.RequiresNetworkAccess))
			Me.AddParameter(New SynchronizationParameter("SendSchedules", "Send schedule's configuration", False, SynchronizationParameterOption.RequiresNetworkAccess Or SynchronizationParameterOption.RequiresSavingProject))
			Me.AddParameter(New SynchronizationParameter("ResetPIDs", "Reset PIDs", False, SynchronizationParameterOption.RequiresNetworkAccess))
			Me.AddParameter(New SynchronizationParameter("ResetController", "Reboot controller", False, SynchronizationParameterOption.RequiresNetworkAccess))
			Me.AddParameter(New SynchronizationParameter("BackupCode", "Backup code to device", False, SynchronizationParameterOption.RequiresNetworkAccess Or SynchronizationParameterOption.RequiresSavingProject))

			' The Direction set on each parameter is not consulted by this class: InitializeTasks
			' picks parameters by name inside the branch for the manager's own Direction.
			' ResetController is marked for download but is read in OnSynchronizationFinished
			' whatever the direction.
			Me.Parameters("Configuration").Direction = SynchronizationDirection.DownloadToDevice
			Me.Parameters("ConfigurationProperties").Direction = SynchronizationDirection.UploadFromDevice
			Me.Parameters("ResetPersistency").Direction = SynchronizationDirection.DownloadToDevice
			Me.Parameters("ResetObjectValues").Direction = SynchronizationDirection.DownloadToDevice
			Me.Parameters("ResetPIDs").Direction = SynchronizationDirection.DownloadToDevice
			Me.Parameters("SendSchedules").Direction = SynchronizationDirection.DownloadToDevice
			Me.Parameters("ResetController").Direction = SynchronizationDirection.DownloadToDevice
			Me.Parameters("BackupCode").Direction = SynchronizationDirection.DownloadToDevice
			Me.Parameters("DownloadGeneralValues").Direction = SynchronizationDirection.DownloadToDevice
			Me.Parameters("DownloadControllerSpecificValues").Direction = SynchronizationDirection.DownloadToDevice
			Me.Parameters("UploadGeneralValues").Direction = SynchronizationDirection.UploadFromDevice
			Me.Parameters("UploadControllerSpecificValues").Direction = SynchronizationDirection.UploadFromDevice
		End Sub

		''' <summary>
		''' Each call clears and rebuilds Tasks, so a change of Direction or parameter values takes
		''' effect on the next call. Apart from the state check, every task is added only when the
		''' device is online at the time of this call.
		''' </summary>
		Public Overrides Sub InitializeTasks()
			Me.Tasks.Clear()

			If Me.IsParameterOptionSupported(SynchronizationParameterOption.RequiresNetworkAccess) Then
				Me.AddDeviceStateVerificationTask()
			End If

			Select Case Me.Direction
				Case SynchronizationDirection.DownloadToDevice
					' Schedules and calendars come first. Their handler clears the binding list
					' and writes their CPs itself, and the configuration preparation clears the
					' list again afterwards, so the two sets of bindings never mix.
					If CBool(Me.Parameters("SendSchedules").Value) AndAlso Me.Platform.DeviceIsOnline Then
						Me.Tasks.Add(New SynchronizationTaskInfo("Sending controller's schedules", AddressOf Me.OnSendSchedulesAndCalendars))
					End If

					' These five tasks depend on each other. Preparation fills m_DataChunks and
					' m_ConfigurationPropertyBindings, and the download sends the chunks. NV types
					' are then reconciled with the code now on the device and the NV names are
					' written. Only after that are the collected bindings written as configuration
					' properties.
					If CBool(Me.Parameters("Configuration").Value) AndAlso Me.Platform.DeviceIsOnline Then
						Me.Tasks.Add(New SynchronizationTaskInfo("Preparing data to download", AddressOf Me.PrepareDataToDownload))
						Me.Tasks.Add(New SynchronizationTaskInfo("Downloading data to device", AddressOf Me.OnDownloadDataChunksToDevice))
						Me.Tasks.Add(New SynchronizationTaskInfo("Synchronizing network variables types with device", AddressOf Me.OnSyncTypesWithDevice))
						Me.Tasks.Add(New SynchronizationTaskInfo("Writing network variables names", AddressOf Me.OnWriteNetworkVariableNames))
						Me.Tasks.Add(New SynchronizationTaskInfo("Writing configuration properties to device", AddressOf Me.OnWriteConfigurationPropertiesToDevice))
					End If

					If CBool(Me.Parameters("ResetPersistency").Value) AndAlso Me.Platform.DeviceIsOnline Then
						Me.Tasks.Add(New SynchronizationTaskInfo("Reinitializing persistency data", AddressOf Me.OnResetPersistency))
					End If

					If CBool(Me.Parameters("ResetObjectValues").Value) AndAlso Me.Platform.DeviceIsOnline Then
						Me.Tasks.Add(New SynchronizationTaskInfo("Clearing object's values and overrides", AddressOf Me.OnResetObjectValues))
					End If

					If CBool(Me.Parameters("DownloadGeneralValues").Value) AndAlso Me.Platform.DeviceIsOnline Then
						Me.Tasks.Add(New SynchronizationTaskInfo("Downloading non-controller specific values and constants", AddressOf Me.OnDownloadGeneralValues))
					End If

					If CBool(Me.Parameters("DownloadControllerSpecificValues").Value) AndAlso Me.Platform.DeviceIsOnline Then
						Me.Tasks.Add(New SynchronizationTaskInfo("Downloading controller specific variable values and constants", AddressOf Me.OnDownloadControllerSpecificValues))
					End If

					If CBool(Me.Parameters("BackupCode").Value) AndAlso Me.Platform.DeviceIsOnline Then
						Me.Tasks.Add(New SynchronizationTaskInfo("Backing-up code to device", AddressOf Me.OnBackupCode))
					End If

					If CBool(Me.Parameters("ResetPIDs").Value) AndAlso Me.Platform.DeviceIsOnline Then
						Me.Tasks.Add(New SynchronizationTaskInfo("Resetting controller PIDs", AddressOf Me.OnResetPIDs))
					End If

				Case SynchronizationDirection.UploadFromDevice
					If CBool(Me.Parameters("ConfigurationProperties").Value) AndAlso Me.Platform.DeviceIsOnline Then
						Me.Tasks.Add(New SynchronizationTaskInfo("Reading configuration properties from device", AddressOf Me.OnReadConfigurationPropertiesFromDevice))
					End If

					If CBool(Me.Parameters("UploadGeneralValues").Value) AndAlso Me.Platform.DeviceIsOnline Then
						Me.Tasks.Add(New SynchronizationTaskInfo("Uploading non-controller specific variable values and constants", AddressOf Me.OnUploadGeneralValues))
					End If

					If CBool(Me.Parameters("UploadControllerSpecificValues").Value) AndAlso Me.Platform.DeviceIsOnline Then
						Me.Tasks.Add(New SynchronizationTaskInfo("Uploading controller specific variable values and constants", AddressOf Me.OnUploadControllerSpecificValues))
					End If

			End Select
		End Sub

		''' <summary>
		''' Produces the whole configuration image for export without queuing any task. Setting
		''' m_SyncMode to Full makes the preparation pass choose entries by
		''' IncludeInFullSynchronization and fill pre-offset gaps with 0xFF. Only the Data of the
		''' first chunk is returned, or Nothing when no entry was written.
		''' </summary>
		Public Function GetCompleteConfigurationBinaryData() As Byte()
			' switch in full mode
			m_SyncMode = SynchronizationMode.Full

			' prepare the data to download
			PrepareDataToDownload(Me, Nothing)

			If m_DataChunks.Count >= 1 Then
				Return m_DataChunks(0).Data
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Builds m_DataChunks from the memory map entries in their stored order. Consecutive
		''' written entries share one chunk while they follow each other in the same file. A skipped
		''' entry, a change of file, or a partly filled element closes the chunk, so the next write
		''' opens a new one at its own file offset. syncTask is not used, which lets
		''' GetCompleteConfigurationBinaryData pass Nothing.
		''' </summary>
		Private Sub PrepareDataToDownload(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            ' read the version of the code executing on the device
            ' this is required to determine if all features in the project are supported or not
            m_Log.Trace("Reading device version...")
            ' The version must be read first because the loop compares DeviceVersion with each
            ' entry's MinimumVersion.
            manager.Platform.RefreshDeviceVersion()
            m_Log.Trace("Device version read successfully. Result={0}", manager.Platform.DeviceVersion.ToString())

			' Both lists are rebuilt from scratch, so chunks or bindings from an earlier run never
			' carry into this one.
			m_DataChunks.Clear()
			m_ConfigurationPropertyBindings.Clear()

			m_Log.Trace("Building data chunks from the memory map...")

			Dim memoryMap = DirectCast(DirectCast(Platform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)

			' Reset here because the last chunk of an earlier pass is disposed but left in this
			' field.
			m_CurrentDataChunk = Nothing

			Dim closeCurrent As Boolean
			Dim writeEntry As Boolean

			' Worked example in Normal mode: entries A and C in file 1 are included and B between
			' them is not. A opens a chunk at its offset. B closes that chunk without writing. C
			' opens a second chunk at C's own offset, so no bytes are sent for B's range.
			For Each entry In memoryMap.Entries.Values
				' Outside debug builds of the platform, an entry that needs a newer device version
				' is skipped and ends the current chunk, since the bytes after it would no longer
				' be contiguous with the chunk.
				If Not Braretix.Gpl.Model.Platforms.Platform.IsDebugVersion AndAlso manager.Platform.DeviceVersion < entry.MinimumVersion Then
					closeCurrent = (m_CurrentDataChunk IsNot Nothing)
					writeEntry = False
				ElseIf Not manager.Platform.SupportsRequirements(entry.Requirements) Then
					closeCurrent = (m_CurrentDataChunk IsNot Nothing)
					writeEntry = False
				Else
					' Normal mode uses IncludeInSynchronization and any other mode uses
					' IncludeInFullSynchronization. closeCurrent is only true for an entry that is
					' not written, so an entry never both closes a chunk and writes.
					Select Case m_SyncMode
						Case SynchronizationMode.Normal
							closeCurrent = (Not entry.IncludeInSynchronization AndAlso m_CurrentDataChunk IsNot Nothing)
							writeEntry = entry.IncludeInSynchronization

						Case Else
							closeCurrent = (Not entry.IncludeInFullSynchronization AndAlso m_CurrentDataChunk IsNot Nothing)
							writeEntry = entry.IncludeInFullSynchronization
					End Select
				End If

				If closeCurrent Then
					m_Log.Trace("Closing current data chunk. Entry='{0}', file={1}, Offset={2}, Length={3}.", entry.Name, m_CurrentDataChunk.FileId, m_CurrentDataChunk.Offset, m_CurrentDataChunk.Length)
					m_CurrentDataChunk.Dispose()
					m_CurrentDataChunk = Nothing
				ElseIf writeEntry AndAlso entry.Name = "CompiledCode" Then
					m_Log.Trace("Building the compiled code entry...", entry.Name)
					WriteCompiledCode(entry)
					m_Log.Trace("Code entry built successfully.", entry.Name)
				ElseIf writeEntry AndAlso entry.Name = "ProgramProperties" Then
					m_Log.Trace("Building the program properties entry...", entry.Name)
					WriteProgramProperties(entry)
					m_Log.Trace("Properties entry built successfully.", entry.Name)
				ElseIf writeEntry Then
					' A generic entry in another file cannot be appended to a chunk of the
					' previous file, since a chunk is written to one FileId starting at one
					' offset.
					If m_CurrentDataChunk IsNot Nothing AndAlso m_CurrentDataChunk.FileId <> entry.FileId Then
						m_Log.Trace("File changed, closing current data chunk. Entry='{0}', file={1}, Offset={2}, Length={3}.", entry.Name, m_CurrentDataChunk.FileId, m_CurrentDataChunk.Offset, m_CurrentDataChunk.Length)
						m_CurrentDataChunk.Dispose()
						m_CurrentDataChunk = Nothing
					End If

					m_Log.Trace("Collecting memory map entry '{0}'...", entry.Name)
					WriteMemoryMapEntryDataToStream(entry)
				End If
			Next

			' The final chunk must be closed so that its Data array exists before
			' OnDownloadDataChunksToDevice or GetCompleteConfigurationBinaryData reads it.
			If m_CurrentDataChunk IsNot Nothing Then
				m_Log.Trace("Closing current data chunk. File={0}, Offset={1}, Length={2}.", m_CurrentDataChunk.FileId, m_CurrentDataChunk.Offset, m_CurrentDataChunk.Length)
				m_CurrentDataChunk.Dispose()
			End If
		End Sub

		''' <summary>
		''' Compiles the whole project and appends its byte code to the current chunk, starting a
		''' new chunk when the current one belongs to another file. If the output cannot be sent,
		''' preparation stops with a CompilationException that carries the compiler output.
		''' </summary>
		Private Sub WriteCompiledCode(entry As MemoryMapEntry)
			Dim compiler = DirectCast(Me.Platform.CreateCompiler(), ShortStackProjectCodeCompiler)
			compiler.CompileProject(Me.ResourceManager.Project)

			If Not compiler.Output.CanSendOutputToDevice Then
				Throw New CompilationException("Some errors occured during compilation.", compiler.Output)
			End If

			Dim code = compiler.Output.ByteCode

			' Element index 0 places a newly opened chunk at the entry's FileOffset plus any
			' OffsetBefore.
			WriteDataToChunk(code, entry, 0, m_CurrentDataChunk IsNot Nothing AndAlso m_CurrentDataChunk.FileId <> entry.FileId)

			' Note: no need to set the compilation delta NV because it is included in the memory map as a constant resource

			' now fill the rest of this chunk with 0xFF
			Dim buffer As Byte() = New Byte(entry.TotalLength - code.Length - 1) {}
			' The filler covers the rest of TotalLength, so the next entry appended to the same
			' chunk lands at its own file offset. Example: TotalLength 100 and 60 bytes of code
			' give 40 bytes of 0xFF. Code that exactly fills the entry gives an empty array, which
			' WriteDataToChunk ignores.
			For index = 0 To buffer.Length - 1
				buffer(index) = &HFF
			Next

			WriteDataToChunk(buffer, entry, 0, False)
		End Sub

		''' <summary>
		''' Appends the program properties bytes from the ShortStack project information, opening a
		''' new chunk only when the current one belongs to another file. Unlike the compiled code,
		''' no 0xFF padding follows these bytes.
		''' </summary>
		Private Sub WriteProgramProperties(entry As MemoryMapEntry)
			Dim data As Byte() = (CType(CType(Platform, ShortStackPlatform).ProjectInformation, ShortStackProjectInformation).GetProgramPropertiesBinaryData(ResourceManager.Project))
			WriteDataToChunk(data, entry, 0, m_CurrentDataChunk IsNot Nothing AndAlso m_CurrentDataChunk.FileId <> entry.FileId)
		End Sub

		''' <summary>
		''' Sends each prepared chunk to its file and offset with one WriteFtpFile call per chunk,
		''' in list order. It relies on PrepareDataToDownload having run earlier in the same task
		''' list; with no chunks, nothing is written.
		''' </summary>
		Private Sub OnDownloadDataChunksToDevice(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			m_Log.Trace("Beginning data chunks download...")

			Dim lonService = Me.Platform.Device.GetService(Of ILonService)()

			For Each chunk In m_DataChunks
				m_Log.Trace("Writing data chunk to device. File={0}, Offset={1}, Length={2}.", chunk.FileId, chunk.Offset, chunk.Length)
                ' Chunks with no bytes are skipped, since such a write would carry nothing.
                If chunk.Data.Length > 0 Then
                    lonService.WriteFtpFile(chunk.FileId, chunk.Offset, chunk.Data)
                End If
				m_Log.Trace("Data chunk written successfully.")
			Next
		End Sub

		''' <summary>
		''' For every resource that can change NV types, each of its network variables re-reads its
		''' type. Where the resource's type differs, the resource's SetType runs and the NV's format
		''' is applied again. A missing NV is only traced, and a failing SetType becomes a warning
		''' in the task log, so the remaining resources are still processed.
		''' </summary>
		Private Sub OnSyncTypesWithDevice(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			' After writing the code to the device (during runtime synchronization or during the export),
			' it is possible that some NVs change type.

			' Checking user defined and scope resources
			' This update will create further memory map entries, but this is OK because these changes
			' are included in the configuration delta NV. So no code recompilation is required.

			m_Log.Trace("Synchronizing network variale types...")

			' get the list of resources that can change types
			Dim resources = New List(Of ResourceUsageInfo)
			resources = manager.ResourceManager.GetResources(GetType(INetworkVariableChangeableType))

			' browse them and fix the NV type if required
			For Each resource As INetworkVariableChangeableType In resources
				' get the list of NVs managed by the resource
				For Each networkVariable As INetworkVariable In resource.GetNetworkVariables()
					If networkVariable Is Nothing Then
						m_Log.Trace("No network variable was found for the resource '{0}'.", DirectCast(resource, ResourceUsageInfo).Name)
						Continue For
					End If
					m_Log.Trace("Refresing type of NV '{0}'.", networkVariable.Name)
					' The refresh comes before the comparison so that the comparison uses the type
					' now reported for the NV.
					networkVariable.RefreshType()

					If resource.Type <> networkVariable.Type Then
						Try
							m_Log.Trace("Changing type of NV '{0}'.", networkVariable.Name)
							resource.SetType()
						Catch ex As Exception
                            m_Log.Trace($"Error while changing type of NV '{networkVariable.Name}': ", ex)
                            syncTask.RunResult.AppendLineToLog($"Warning: {ex.Message}", True, "-->")
						End Try
                        ' ChangeFormat runs even when SetType failed, reapplying the NV's current
                        ' format with True.
                        networkVariable.ChangeFormat(networkVariable.Format, True)
					End If
				Next
			Next

			m_Log.Trace("Finished network variable type synchronization.")

		End Sub

		''' <summary>
		''' Asks every resource implementing INetworkVariableChangeableName to write its NV names,
		''' passing True; no state of this class is involved.
		''' </summary>
		Private Sub OnWriteNetworkVariableNames(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			m_Log.Trace("Writing network variale names...")

			For Each resource As INetworkVariableChangeableName In manager.ResourceManager.GetResources(GetType(INetworkVariableChangeableName))
				resource.WriteNetworkVariableNames(True)
			Next

			m_Log.Trace("Finished writing network variale names...")
		End Sub

		''' <summary>
		''' Writes, in one batch, the configuration properties of the bindings collected by the last
		''' preparation pass or by OnSendSchedulesAndCalendars. Each binding that its owner accepts
		''' is resolved to a CP. The CP gets the DRF format when the bound property is a
		''' DrfConfigurationProperty, is filled with the owner's data, and is queued. The batch is
		''' written once, after the loop.
		''' </summary>
		Private Sub OnWriteConfigurationPropertiesToDevice(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			m_Log.Trace("Downloading CPs (Task={0})...", syncTask.TaskName)

			Dim cp As ILonDataObject

			Dim configurationPropertyManager = manager.Platform.Device.GetService(Of ILonService)().CreateMultipleConfigurationPropertyManager()

			For Each configurationPropertyBinding In m_ConfigurationPropertyBindings

				' Bindings that the owner resource reports as invalid are left out of the batch
				' without a log entry.
				If DirectCast(configurationPropertyBinding.ResourceProperty.ResourceOwner, ShortStackResource).IsConfigurationPropertyBindingValid(configurationPropertyBinding) Then
					' get the ConfigurationProperty instances corresponding to the current resource
					cp = DirectCast(configurationPropertyBinding.GetConfigurationProperty(), ILonDataObject)

					' A valid binding whose query path finds no CP stops the whole task before
					' anything is written, because the batch write only happens after the loop.
					If cp Is Nothing Then
						Throw New InvalidOperationException("Unable to find the ConfigurationProperty using the query """ & configurationPropertyBinding.ConfigurationPropertyQueryPath & """.")
					End If

					' Skip "SCPTSndDelta" property (handled by LON service)
					If cp.RootFieldNode.IsStructure AndAlso cp.Name = "SCPTsndDelta" Then
						Continue For
					End If

					If TypeOf (configurationPropertyBinding.ResourceProperty) Is DrfConfigurationProperty Then
						cp.ChangeFormat(DirectCast(configurationPropertyBinding.ResourceProperty, DrfConfigurationProperty).Format)
					End If

					' Any exception while setting the data is swallowed, and the CP is still added
					' to the batch with whatever value it already holds.
					Try
						DirectCast(configurationPropertyBinding.ResourceProperty.ResourceOwner, ShortStackResource).SetConfigurationPropertyDataToWrite(cp, configurationPropertyBinding.ResourceProperty)
					Catch ex As Exception
						' This may happen for controllers templates which were modified to remove some CPs
						' silently skip for now... until these templates become obsolete...
					End Try

					' add to a list
					configurationPropertyManager.AddConfigurationProperty(cp)

					m_Log.Trace("Added CP '{0}' to the batch write operation.", cp.Name)
				End If
			Next

			m_Log.Trace("Start writing CPs in batch.")
			' One batched write covers every queued CP; Write is called even when nothing was
			' queued.
			configurationPropertyManager.Write()
			m_Log.Trace("Finished writing CPs in batch.")

			m_Log.Trace("Finished downloading CPs (Task={0})...", syncTask.TaskName)
		End Sub

		''' <summary>
		''' Collects one entry's data for every possible resource index of its resource type. A
		''' throw-away resource made from the entry gives the type to look up and, through the
		''' platform, how many instances are allowed. Each index then contributes its own binary
		''' configuration data, and missing instances are created inactive so that the slot is still
		''' filled.
		''' </summary>
		Private Sub WriteMemoryMapEntryDataToStream(entry As MemoryMapEntry)
			' create a temporary resource to decode the entry data
			Dim resource = DirectCast(entry.CreateResource(Platform), ShortStackResource)

			' When the entry creates no resource, the whole entry is sent as 0xFF so that it still
			' occupies its TotalLength in the chunk.
			If resource Is Nothing Then
				m_Log.Trace("No resource defined to manage entry '{0}'. Using 0xFF byte array.", entry.Name)
				Dim buffer = New Byte(entry.TotalLength - 1) {}
				For index = 0 To buffer.Length - 1
					buffer(index) = &HFF
				Next
				WriteDataToChunk(buffer, entry, 0, False)

			Else
				' Every index up to the platform maximum is written, not only the resources the
				' project uses, so the entry's whole table is overwritten.
				Dim maximumNumberOfResource = Platform.GetMaximumNumberOfResource(resource.GetType())

				m_Log.Trace("Collecting {0} resources for the entry '{1}'...", maximumNumberOfResource, entry.Name)

				For resourceIndex = 0 To maximumNumberOfResource - 1
					' A Nothing result means no resource exists at this index yet.
					Dim shortStackResource = DirectCast(ResourceManager.GetResourceInfo(resource.GetType(), resourceIndex, True), ShortStackResource)
					If shortStackResource Is Nothing Then
						m_Log.Trace("Resource not created at index {0} for entry '{1}'. Creating an empty one.", resourceIndex, entry.Name)
						' add the missing resource and set it as inactive
						shortStackResource = DirectCast(entry.CreateResource(Platform, resourceIndex), ShortStackResource)

						' setup the resource instance of IResourceInfoContainer
						If TypeOf (shortStackResource) Is ISynchronizationManagerResource Then
							DirectCast(shortStackResource, ISynchronizationManagerResource).SetupSynchronizationManagerResource()
						End If
						' The new resource is attached to this resource manager and this platform
						' before its configuration data is read.
						shortStackResource.SetResourceManager(ResourceManager, False)
						shortStackResource.ChangeDevicePlatform(Platform)

						shortStackResource.Active = False
					End If

					' if the sync is a full sync and if the entry has a pre-offset, "simulate" it to preserve the current code alignment
					If m_SyncMode = SynchronizationMode.Full AndAlso entry.OffsetBefore > 0 Then
						' Example: OffsetBefore 4 writes four 0xFF bytes into the chunk ahead of
						' this element's data.
						Dim preOffsetBuffer = New Byte(entry.OffsetBefore - 1) {}
						For index = 0 To preOffsetBuffer.Length - 1
							preOffsetBuffer(index) = &HFF
						Next
						WriteDataToChunk(preOffsetBuffer, entry, 0, False)
					End If

					' collect the configuration data for the resource
					Dim data = DirectCast(shortStackResource.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData

					' write the collected data to the memory block at the specified index
					If m_DataBytesLog.IsTraceEnabled Then
						' The byte dump is built only when trace is enabled for the data logger,
						' so the string conversion costs nothing otherwise.
						m_DataBytesLog.Trace("Collected {0} bytes for resource index {1} of entry '{2}'. Result={3}.", data.Length, resourceIndex, entry.Name, ArrayTools.ConvertByteArrayToString(data, " "))
					Else
						m_DataBytesLog.Trace("Collected {0} bytes for resource index {1} of entry '{2}'.", data.Length, resourceIndex, entry.Name)
					End If

					' In Normal mode with a pre-offset, every element opens its own chunk at
					' FileOffset + ElementLength * index + OffsetBefore, so the pre-offset bytes
					' on the device are never written. In Full mode the chunk continues, and the
					' 0xFF pre-offset written just before keeps the layout.
					WriteDataToChunk(data, entry, resourceIndex, (m_SyncMode = SynchronizationMode.Normal) AndAlso entry.OffsetBefore > 0)

					' In Normal mode a short element would leave a gap, so the chunk is closed and
					' the next index starts afresh at its computed offset. Example: ElementLength
					' 32, OffsetBefore 0 and 20 bytes of data close the chunk, and index 1 then
					' opens one at FileOffset + 32. With 32 bytes of data, index 1 would simply
					' follow in the same chunk.
					If m_CurrentDataChunk IsNot Nothing AndAlso m_SyncMode = SynchronizationMode.Normal AndAlso (data.Length + entry.OffsetBefore) < entry.ElementLength Then
						' close the current chunk if not all the element length was used
						m_Log.Trace("Closing current data chunk. Entry='{0}', file={1}, Offset={2}, Length={3}", entry.Name, m_CurrentDataChunk.FileId, m_CurrentDataChunk.Offset, m_CurrentDataChunk.Length)
						m_CurrentDataChunk.Dispose()
						m_CurrentDataChunk = Nothing
					End If

					' The bindings of every collected resource, inactive ones included, are queued
					' for OnWriteConfigurationPropertiesToDevice.
					m_ConfigurationPropertyBindings.AddRange(shortStackResource.ConfigurationPropertyBindings)
				Next
			End If
		End Sub

		''' <summary>
		''' Appends data to the open chunk, opening one when none is open or when closeCurrent asks
		''' for a break. Empty data is ignored entirely: it neither closes the current chunk nor
		''' opens a new one, even when closeCurrent is True.
		''' </summary>
		Private Sub WriteDataToChunk(data As Byte(), entry As MemoryMapEntry, elementIndex As Integer, closeCurrent As Boolean)
			If data.Length = 0 Then
				Return
			End If

			If closeCurrent AndAlso m_CurrentDataChunk IsNot Nothing Then
				m_CurrentDataChunk.Dispose()
				m_CurrentDataChunk = Nothing
			End If

			If m_CurrentDataChunk Is Nothing Then
				' A new chunk starts at the element's position in the file. Example: FileOffset
				' 256, ElementLength 16, elementIndex 3 and OffsetBefore 2 give 256 + 48 + 2 =
				' 306.
				m_CurrentDataChunk = New DataChunkInfo(entry.FileId, entry.FileOffset + (entry.ElementLength * elementIndex))
				' if there is a pre-offset account for it
				If entry.OffsetBefore > 0 Then
					m_CurrentDataChunk.Offset += entry.OffsetBefore
				End If
				' The chunk is listed as soon as it opens, so m_DataChunks follows opening order,
				' although Data is only set when the chunk is disposed.
				m_DataChunks.Add(m_CurrentDataChunk)
			End If
			m_CurrentDataChunk.Write(data)
		End Sub

		''' <summary>
		''' Sends a private transfer write for the ResetPersistentValue service with a one-byte
		''' payload.
		''' </summary>
		Private Sub OnResetPersistency(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			m_Log.Trace("Resetting persistency...")
			DirectCast(Platform, ShortStackPlatform).SendPrivateTransferMessage(ExplicitMessageType.Write, PrivateTransferService.ResetPersistentValue, New Byte() {&HFF})
		End Sub

		''' <summary>
		''' Sends a private transfer write for the ReinitializeObjectValues service with an empty
		''' payload.
		''' </summary>
		Private Sub OnResetObjectValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			m_Log.Trace("Resetting object values...")
			DirectCast(Platform, ShortStackPlatform).SendPrivateTransferMessage(ExplicitMessageType.Write, PrivateTransferService.ReinitializeObjectValues, New Byte() {})
		End Sub

		''' <summary>
		''' Sends a private transfer write for the ResetPIDs service with an empty payload.
		''' </summary>
		Private Sub OnResetPIDs(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			m_Log.Trace("Resetting PIDs...")
			DirectCast(Platform, ShortStackPlatform).SendPrivateTransferMessage(ExplicitMessageType.Write, PrivateTransferService.ResetPIDs, New Byte() {})
		End Sub

		''' <summary>
		''' Sends the Schedule and Calendar memory map entries directly with WriteFtpFile, outside
		''' the chunk pass, and then writes the CPs of the resources they contain. Clearing the
		''' binding list first makes the final CP write cover only these schedules and calendars.
		''' </summary>
		Private Sub OnSendSchedulesAndCalendars(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			Dim memoryMap = DirectCast(DirectCast(Platform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)
			Dim schedulesMemoryMap = memoryMap.GetEntry("Schedule")
			Dim calendarsMemoryMap = memoryMap.GetEntry("Calendar")

			m_ConfigurationPropertyBindings.Clear()

			' send the schedules
			m_Log.Trace("Sending schedules...")
			SendMemoryMapEntry(manager, schedulesMemoryMap, GetType(ShortStackScheduleResource), False)

			' Create missing calendar resources as inactive so that they are not used by the schedules.
			For i As Integer = 0 To manager.Platform.GetMaximumNumberOfResource(GetType(ShortStackCalendarResource)) - 1
				manager.ResourceManager.CreateInactiveResource(GetType(ShortStackCalendarResource), i)
			Next

			' send the calendars
			m_Log.Trace("Sending calendars...")
			SendMemoryMapEntry(manager, calendarsMemoryMap, GetType(ShortStackCalendarResource), False)

			' The CP writer used after the configuration download is reused here, working on the
			' bindings that SendMemoryMapEntry has just added.
			OnWriteConfigurationPropertiesToDevice(manager, syncTask)
		End Sub

		''' <summary>
		''' Builds the complete image of one memory map entry in memory and writes it with a single
		''' FTP write at the entry's FileOffset. Each of the Quantity elements starts with
		''' OffsetBefore bytes of 0xFF. The resource's binary data follows, or 0xFF up to
		''' ElementLength when there is no resource at that index or clean is True. A Nothing entry
		''' sends nothing.
		''' </summary>
		Private Sub SendMemoryMapEntry(manager As SynchronizationManager, memoryMap As MemoryMapEntry, type As Type, clean As Boolean)
			If memoryMap IsNot Nothing Then

				Dim fileOffset As Integer = memoryMap.FileOffset

				' everything before the start offset must be filled with &HFF
				' Note: can only send bytes to 0xFF according to LON message specification
				Dim offsetBuffer = New Byte(memoryMap.OffsetBefore - 1) {}
				For index = 0 To offsetBuffer.Length - 1
					offsetBuffer(index) = &HFF
				Next

				Dim memoryMapEntryBuffer = New List(Of Byte)

				' Example: Quantity 2, ElementLength 10, OffsetBefore 2 and no resources give 2 +
				' 8 + 2 + 8 = 20 bytes of 0xFF.
				For index = 0 To memoryMap.Quantity - 1
					memoryMapEntryBuffer.AddRange(offsetBuffer)
					Dim resource = DirectCast(manager.ResourceManager.GetResourceInfo(type, index), ShortStackResource)


					' Both callers in this class pass clean as False, so only indices without a
					' resource are filled.
					If resource Is Nothing Or clean Then
						' no resource at this index, fill the rest of the buffer with &HFF
						For fillIndex = 0 To memoryMap.ElementLength - memoryMap.OffsetBefore - 1
							memoryMapEntryBuffer.Add(&HFF)
						Next

					Else
						' convert the resource to a sequence of bytes
                        memoryMapEntryBuffer.AddRange(DirectCast(resource.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
						' Bindings are collected only for indices with real data; they feed the CP
						' write that follows in OnSendSchedulesAndCalendars.
						m_ConfigurationPropertyBindings.AddRange(resource.ConfigurationPropertyBindings)
					End If
				Next

				Platform.Device.GetService(Of ILonService)().WriteFtpFile(memoryMap.FileId, fileOffset, memoryMapEntryBuffer.ToArray())
			End If
		End Sub

		''' <summary>
		''' Exports the project through the platform's own export path. State refresh is stopped for
		''' the duration and restarted in Finally, so it resumes even when the export throws.
		''' </summary>
		Private Sub OnBackupCode(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			' iLON SCT is not compatible with the FTP file transfer done for the complete code download
			' so export the project to the device using the "new" iLON SCT way.

			' stop the state refresh
			Platform.StopStateRefresh()

			m_Log.Trace("Backuping code to the device...")
			Try
				Platform.ExportProjectToDevice(manager.ResourceManager.Project, False)
			Finally
				' restart the state refresh mechanism
				Platform.StartStateRefresh()
			End Try
		End Sub

		''' <summary>
		''' General values are the resources whose ControllerSpecific flag is False.
		''' </summary>
		Private Sub OnDownloadGeneralValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			DownloadValues(manager, syncTask, False)
		End Sub

		''' <summary>
		''' Controller-specific values are the resources whose ControllerSpecific flag is True.
		''' </summary>
		Private Sub OnDownloadControllerSpecificValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			DownloadValues(manager, syncTask, True)
		End Sub

		''' <summary>
		''' Pushes project values to the device for one group of resources, chosen by comparing each
		''' resource's ControllerSpecific value with controllerSpecific. Object values are written
		''' directly. Constant CPs are read from the device, patched with the project's values and
		''' saved. The default-output CPs of matching network variable inputs are saved along with
		''' them.
		''' </summary>
		Private Sub DownloadValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo, controllerSpecific As Boolean)
			m_Log.Trace("Downloading object values...")

			Dim resources As List(Of ResourceUsageInfo)

			' Write the default values (ObjectValueResource.DefaultValue) using the object request command for every object value resources
			resources = New List(Of ResourceUsageInfo)
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackBooleanValueResource)))
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackEnumValueResource)))
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackNumericValueResource)))

			' The loop casts every boolean, enum and numeric value resource to
			' ShortStackObjectValueResource, so those three types must derive from it.
			For Each objectValue As ShortStackObjectValueResource In resources
				If objectValue.ControllerSpecific.Value = controllerSpecific Then
					ShortStackObjectResourceModifyHelper.Write(CType(manager.Platform, ShortStackPlatform), objectValue, objectValue.DefaultValue.Value, False)
				End If
			Next

			' Write the CP constants from the constant resources
			resources.Clear()
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackBooleanConstantResource)))
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackEnumConstantResource)))
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackNumericConstantResource)))
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackSetpointConstantResource)))

			' gather all configuration properties for objects that should be written during this phase
			Dim cps As New PowerList(Of IConfigurationProperty)()
			cps.AllowMultipleInstances = False

			Dim cp As IConfigurationProperty

			' Only object constants and setpoint constants contribute a CP; any other resource in
			' the list is passed over.
			For Each constant As ShortStackResource In resources
				If DirectCast(constant, IControllerSpecificValue).ControllerSpecific.Value = controllerSpecific Then
					Dim isObjectConstant As Boolean = TypeOf constant Is ShortStackObjectConstantResource

					If isObjectConstant Then
						' object constant
						cp = DirectCast(constant, ShortStackObjectConstantResource).GetConfigurationProperty()
						cps.Add(cp)
					ElseIf TypeOf constant Is ShortStackSetpointConstantResource Then
						' setpoint constant
						Dim constantResource = DirectCast(constant, ShortStackSetpointConstantResource)
						cp = constantResource.GetConfigurationPropertyBindingInfo(constantResource.Setpoint).GetConfigurationProperty()
						cps.Add(cp)
					End If
				End If
			Next

			' refresh all cps to validate the present value with the object range (which may have been changed)
			For Each cpToRefresh In cps
				' Refreshing before the values are assigned below makes each CP start from the
				' device's current contents, so saving it later changes only the parts the project
				' sets.
				m_Log.Trace("Reading value of CP '{0}'", cpToRefresh.Name)
				' refresh the CP to fill the drop-down list
				cpToRefresh.Refresh()
			Next

			' set the object constant value and compare setpoint value to CP
			For Each constant As ShortStackResource In resources
				If DirectCast(constant, IControllerSpecificValue).ControllerSpecific.Value = controllerSpecific Then
					Dim isObjectConstant As Boolean = TypeOf constant Is ShortStackObjectConstantResource

					If isObjectConstant Then
						' object constant
						Dim constantResource = DirectCast(constant, ShortStackObjectConstantResource)
						cp = constantResource.GetConfigurationProperty()
						' An object constant owns a single node of its CP, addressed by
						' GetNodeIndex, and only that node receives the constant's value.
						DirectCast(cp.RootFieldNode.Nodes(constantResource.GetNodeIndex()), ObjectProperty).Value = ((DirectCast(constantResource.Value, ObjectProperty).Value))
					ElseIf TypeOf constant Is ShortStackSetpointConstantResource Then
						' setpoint constant
						Dim constantResource = DirectCast(constant, ShortStackSetpointConstantResource)
						' A setpoint constant replaces the CP's whole raw value with the raw value
						' of its Setpoint node.
						cp = constantResource.GetConfigurationPropertyBindingInfo(constantResource.Setpoint).GetConfigurationProperty()

						' make sure that setpoints setting allowed to be written to "real" configuration property are already applied
						' (active setpoint is made of the setpoint setting and the range applied)
						cp.RawValue = constantResource.Setpoint.ValueNode.RawValue
					End If
				End If
			Next

			resources.Clear()

			' Also for Input NVs configured to take set point values as default outputs
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackNetworkVariableInputResource)))

			For Each nviResource As ShortStackNetworkVariableInputResource In resources

				' Application-specific NCI inputs belong to the controller-specific phase and
				' standard NCI inputs to the general phase; inputs in any other mode are not
				' written.
				If (nviResource.Mode.Value = ShortStackNetworkVariableInputMode.ApplicationSpecificNci AndAlso controllerSpecific) OrElse (nviResource.Mode.Value = ShortStackNetworkVariableInputMode.StandardNci AndAlso Not controllerSpecific) Then
					Dim connectorInfo = nviResource.GetConfigurationPropertyBindingInfo(nviResource.DefaultOutput)

					cp = connectorInfo.GetConfigurationProperty()
					' These CPs are filled from the input's DefaultOutput binding and are not
					' refreshed first, unlike the constant CPs above.
					nviResource.SetConfigurationPropertyDataToWrite(cp, connectorInfo.ResourceProperty)

					cps.Add(cp)
				End If
			Next

			For Each configurationProperty In cps
				m_Log.Trace("Writing value of CP '{0}'", configurationProperty.Name)
				' Save(True) writes each gathered CP to the device; an exception here stops the
				' remaining writes of this phase.
				DirectCast(configurationProperty, ILonDataObject).Save(True)
			Next

			m_Log.Trace("Download object values finished.")
		End Sub

		''' <summary>
		''' Pulls device state back into every used ShortStack resource. A resource whose memory map
		''' entry takes part in normal synchronization first gets its element's raw bytes read back
		''' through FTP. Then the CPs of all valid bindings are read in one batch and copied into
		''' the bound resource properties as little-endian binary data.
		''' </summary>
		Private Sub OnReadConfigurationPropertiesFromDevice(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			m_Log.Trace("Beginning upload CPs...")

			' load the values of the CPs that represents a value which may have been changed from the device
			' (object values, variables values, ...)
			Dim cp As ILonDataObject

			Dim configurationPropertyBindings As List(Of ConfigurationPropertyBindingInfo) = New List(Of ConfigurationPropertyBindingInfo)
			Dim memoryMap = DirectCast(DirectCast(Platform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)

			For Each usedResource In manager.ResourceManager.UsedResources
				Dim resource As ShortStackResource = TryCast(usedResource, ShortStackResource)
				If resource IsNot Nothing Then
					' A resource whose memory map entry the download writes (sync) takes its configuration back from there, unsaved as the CPs below
					Dim info = resource.GetType().GetCustomAttributes(GetType(Common.ResourceConfigurationInfoAttribute), True).OfType(Of Common.ResourceConfigurationInfoAttribute)().FirstOrDefault()
					' The entry name comes from the ResourceConfigurationInfoAttribute on the
					' resource's type; a type without that attribute has no entry and skips the
					' FTP read.
					Dim entry = If(info Is Nothing, Nothing, memoryMap.GetEntry(info.ComponentName))
					If entry IsNot Nothing AndAlso entry.IncludeInSynchronization Then
						resource.BeginUpdate()
						' The read mirrors the download layout. Example: FileOffset 1000,
						' ElementLength 40, Index 2 and OffsetBefore 4 read 36 bytes at 1000 + 80
						' + 4 = 1084.
						resource.AssignConfigurationData(New BinaryResourceConfigurationData(manager.Platform.Device.GetService(Of ILonService)().ReadFtpFile(entry.FileId, entry.FileOffset + entry.ElementLength * resource.Index + entry.OffsetBefore, entry.ElementLength - entry.OffsetBefore)), False)
						resource.EndUpdate()
						' The values are assigned without events, so the project's view models of the resource and of its lookup tables' entries (the resource tree's) read them again
						Dim viewModels = resource.Project.ViewModelManager
						For Each table In resource.Properties.OfType(Of LookupTableProperty)()
							For Each tableEntry In table.Value.Entries
								viewModels.GetViewModelObject(tableEntry, False)?.ReinitializeValues()
							Next
						Next
						viewModels.GetViewModelObject(resource, False)?.ReinitializeValues()
					End If
					' Every used resource contributes its valid bindings, whether or not its
					' memory map entry was read above.
					For Each cpBinding As ConfigurationPropertyBindingInfo In resource.ConfigurationPropertyBindings
						If resource.IsConfigurationPropertyBindingValid(cpBinding) Then
							configurationPropertyBindings.Add(cpBinding)
						End If
					Next
				End If
			Next

			' Create a dictionary for easy retrieval by LON data object
			Dim configurationPropertyBindingDictionary As New Dictionary(Of ILonDataObject, ConfigurationPropertyBindingInfo)

			Dim configurationPropertyManager = manager.Platform.Device.GetService(Of ILonService)().CreateMultipleConfigurationPropertyManager()

			For Each configurationPropertyBinding In configurationPropertyBindings
				' get the ConfigurationProperty instances corresponding to the current resource
				cp = DirectCast(configurationPropertyBinding.GetConfigurationProperty(), ILonDataObject)

				If cp Is Nothing Then
					Throw New InvalidOperationException("Unable to find the ConfigurationProperty using the query """ & configurationPropertyBinding.ConfigurationPropertyQueryPath & """.")
				End If

				' Skip "SCPTSndDelta" property "structure" (handled by LON service)
				If cp.RootFieldNode.IsStructure AndAlso cp.Name = "SCPTsndDelta" Then
					Continue For
				End If

				' The dictionary maps each CP back to its binding for the copy after the batch
				' read. Two bindings that resolve to the same CP instance make Add throw.
				configurationPropertyBindingDictionary.Add(cp, configurationPropertyBinding)
				' add the CP to the batch of CPs to read
				configurationPropertyManager.AddConfigurationProperty(cp)

				m_Log.Trace("Added CP '{0}' to the batch read operation.", cp.Name)
			Next

			m_Log.Trace("Start reading CPs in batch.")
			' The read must finish before the loop below, which copies each CP's RawValue into the
			' bound resource property.
			configurationPropertyManager.Read(True)
			m_Log.Trace("Finished reading CPs in batch.")

			For Each item In configurationPropertyBindingDictionary
				item.Value.ResourceProperty.SetBinaryData(item.Key.RawValue, Endianness.LittleEndian, False)
			Next

			m_Log.Trace("Finished uploading CPs...")
		End Sub

		Private Sub OnUploadGeneralValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			UploadValues(manager, syncTask, False)
		End Sub

		Private Sub OnUploadControllerSpecificValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
			UploadValues(manager, syncTask, True)
		End Sub

		''' <summary>
		''' Reads device values back into the project for one group of resources, chosen by the
		''' ControllerSpecific flag as in DownloadValues. Object values take their DefaultValue from
		''' the NV value, and object constants their InitialValue from the CP. Setpoint constants
		''' take their six heat and cool setpoints from the CP's named fields, and network variable
		''' inputs their DefaultOutput from the bound CP. Each resource is saved after it changes.
		''' </summary>
		Private Sub UploadValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo, controllerSpecific As Boolean)
			' this could be of course combined with the read of CPs... but it is less performant... because we want to use
			' the InitializeMultipleBinaryDataOperation method.
			m_Log.Trace("Uploading object values...")

			Dim resources As List(Of ResourceUsageInfo)

			' Read the value (ObjectValueResource.DefaultValue) using object request and set the default resource's value
			resources = New List(Of ResourceUsageInfo)
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackBooleanValueResource)))
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackEnumValueResource)))
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackNumericValueResource)))

			Dim objectValueNetworkVariablesManager = New PowerList(Of INetworkVariable)()
			objectValueNetworkVariablesManager.AllowMultipleInstances = False
			For Each objectValueResource As ShortStackObjectValueResource In resources
				objectValueNetworkVariablesManager.Add(objectValueResource.GetNetworkVariable())
			Next

			' The NVs of all value resources are refreshed, including those of the other group,
			' before any value is read.
			For Each networkVariable As INetworkVariable In objectValueNetworkVariablesManager
				m_Log.Trace("Refreshing value of NV '{0}'", networkVariable.Name)
				' refresh the NV to fill the drop-down list (ChangeableValuesNodeList)
				networkVariable.Refresh()
			Next

			For Each objectValue As ShortStackObjectValueResource In resources
				If objectValue.ControllerSpecific.Value = controllerSpecific Then
					m_Log.Trace("Reading value of object '{0}'", objectValue.Name)
					objectValue.DefaultValue.Value = CDbl(objectValue.Read(False))
					objectValue.Save()
				End If
			Next

			' Read the Present Value from the constant resources
			resources.Clear()
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackBooleanConstantResource)))
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackEnumConstantResource)))
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackNumericConstantResource)))

			Dim constantCPsManager = New PowerList(Of IConfigurationProperty)()
			constantCPsManager.AllowMultipleInstances = False
			' The cast in this loop requires each boolean, enum and numeric constant resource to
			' be a ShortStackObjectConstantResource.
			For Each constant As ShortStackObjectConstantResource In resources
				constantCPsManager.Add(constant.GetConfigurationProperty())
			Next

			' All constant CPs are refreshed with True before any InitialValue is read, whichever
			' group is being uploaded.
			For Each configurationProperty In constantCPsManager
				configurationProperty.Refresh(True)
			Next

			For Each constant As ShortStackObjectConstantResource In resources
				If constant.ControllerSpecific.Value = controllerSpecific Then
					m_Log.Trace("Reading value of object '{0}'", constant.Name)
					constant.InitialValue.Value = constant.ReadValue(False)
					constant.Save()
				End If
			Next

			resources.Clear()
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackSetpointConstantResource)))

			For Each constant As ShortStackSetpointConstantResource In resources
				If constant.ControllerSpecific.Value = controllerSpecific Then
					m_Log.Trace("Reading value of object '{0}'", constant.Name)
					Dim cp As IConfigurationProperty = constant.GetConfigurationPropertyBindingInfo(constant.Setpoint).GetConfigurationProperty()
					cp.Refresh(True)
					' Each of the six setpoint values is copied from the field of the same meaning
					' on the refreshed CP's root node.
					DirectCast(constant.OccupiedCool, ObjectProperty).Value = DirectCast(DirectCast(cp, ILonDataObject).RootFieldNode.RootNode.Nodes("occupied_cool"), ObjectProperty).Value
					DirectCast(constant.StandbyCool, ObjectProperty).Value = DirectCast(DirectCast(cp, ILonDataObject).RootFieldNode.RootNode.Nodes("standby_cool"), ObjectProperty).Value
					DirectCast(constant.UnoccupiedCool, ObjectProperty).Value = DirectCast(DirectCast(cp, ILonDataObject).RootFieldNode.RootNode.Nodes("unoccupied_cool"), ObjectProperty).Value
					DirectCast(constant.OccupiedHeat, ObjectProperty).Value = DirectCast(DirectCast(cp, ILonDataObject).RootFieldNode.RootNode.Nodes("occupied_heat"), ObjectProperty).Value
					DirectCast(constant.StandbyHeat, ObjectProperty).Value = DirectCast(DirectCast(cp, ILonDataObject).RootFieldNode.RootNode.Nodes("standby_heat"), ObjectProperty).Value
					DirectCast(constant.UnoccupiedHeat, ObjectProperty).Value = DirectCast(DirectCast(cp, ILonDataObject).RootFieldNode.RootNode.Nodes("unoccupied_heat"), ObjectProperty).Value
				End If
			Next

			' Also for Input NVs configured to take set point values as default outputs
			resources.Clear()
			resources.AddRange(manager.ResourceManager.GetResources(GetType(ShortStackNetworkVariableInputResource)))

			For Each nviResource As ShortStackNetworkVariableInputResource In resources
				' Standard NCI inputs are skipped in the controller-specific phase and
				' application-specific NCI inputs in the general phase; inputs in other modes are
				' read in both phases.
				If (nviResource.Mode.Value = ShortStackNetworkVariableInputMode.StandardNci AndAlso controllerSpecific) OrElse (nviResource.Mode.Value = ShortStackNetworkVariableInputMode.ApplicationSpecificNci AndAlso Not controllerSpecific) Then
					Continue For
				End If

				m_Log.Trace("Reading value of object '{0}'", nviResource.Name)
				Dim cp As IConfigurationProperty = nviResource.GetConfigurationPropertyBindingInfo(nviResource.DefaultOutput).GetConfigurationProperty()
				cp.Refresh(True)
				Try
					' A device value outside the range allowed for DefaultOutput raises
					' FieldValueOutOfRangeException. The failure is reported in the task log,
					' DefaultOutput is not saved, and the loop moves on to the next input.
					nviResource.DefaultOutput.Value = DirectCast(DirectCast(cp, ILonDataObject).RootFieldNode, ObjectProperty).Value
					nviResource.DefaultOutput.Save()
				Catch ex As Drf.FieldValueOutOfRangeException
					syncTask.RunResult.AppendLineToLog(String.Format("Failed to set present value {0} as default value for node {1}", DirectCast(DirectCast(cp, ILonDataObject).RootFieldNode, ObjectProperty).Value, nviResource.Name), True)
				End Try

			Next
            m_Log.Trace("Upload object values finished.")
		End Sub

		''' <summary>
		''' When the device is online, disables the program object before any task runs. A failure
		''' is only traced and logged through ErrorManager, so the synchronization still goes ahead,
		''' and the base class handler runs afterwards in every case.
		''' </summary>
		Protected Overrides Sub OnSynchronizationStarted(e As EventArgs)
			If Me.Platform.DeviceIsOnline Then
				' send the halt request to the program object to prevent any network variable synchronization to "propagate" real
				' values to the device... (NVOs are set to "new" values...)
				' This will significantly improve the synchronization process performance (and remove a lot of errros in the notification
				' monitoring and logging window.
				Dim programObject = DirectCast(Platform, ShortStackPlatform).GetProgramObject()
				Try
					m_Log.Trace("Sending a Halt command to the program object.")
					programObject.SendRequest(ObjectRequest.Disable)
					m_Log.Trace("Halt command sent successfully.")

				Catch ex As Exception
					m_Log.Trace("Error occurred while halting the program: " + ex.Message, ex)
					ErrorManager.LogError(ex)
				End Try
			End If

			MyBase.OnSynchronizationStarted(e)
		End Sub

		''' <summary>
		''' When the device is online, ends the run in one of three ways: reboot the device when
		''' ResetController is set, send Restart when Configuration is set, or send Enable
		''' otherwise. The choice reads the parameter values, not which tasks actually ran. Any
		''' error is logged rather than thrown, so the base handler still runs.
		''' </summary>
		Protected Overrides Sub OnSynchronizationFinished(e As EventArgs)
			' if we halted the program object prior to the synchronization, re-enable it now...
			If Me.Platform.DeviceIsOnline Then
				Dim programObject = DirectCast(Platform, ShortStackPlatform).GetProgramObject()
				Dim lonService = Platform.Device.GetService(Of ILonService)()

				Try
					If CBool(Parameters("ResetController").Value) Then
						m_Log.Trace("Rebooting the device.")
						lonService.Reset()
					Else
						If CBool(Parameters("Configuration").Value) Then
							' Single Program Patch optimization required to not disturb the PIDs...
							m_Log.Trace("Sending a Restart command to the program object...")
							DirectCast(Platform, ShortStackPlatform).SendProgramChangeRequest(ObjectRequest.Restart)
							m_Log.Trace("Restart command sent successfully.")
						Else
							m_Log.Trace("Sending a Run command to the program object...")
							DirectCast(Platform, ShortStackPlatform).SendProgramChangeRequest(ObjectRequest.Enable)
							m_Log.Trace("Run command sent successfully.")
						End If
					End If

				Catch ex As Exception
					ErrorManager.LogError(ex)
				End Try
			End If

			MyBase.OnSynchronizationFinished(e)
		End Sub

		''' <summary>
		''' Accumulates the bytes of one contiguous write to one file and offset. Bytes go into a
		''' MemoryStream until Close, which freezes them into an exact-length Data array and drops
		''' the stream; Dispose only calls Close. Writes after Close are silently ignored.
		''' </summary>
		Private Class DataChunkInfo
			Implements IDisposable

			Public Property Data As Byte()
				Get
					Return m_Data
				End Get
				Set(value As Byte())
					m_Data = value
				End Set
			End Property
			Private m_Data As Byte()

			Private m_DataStream As MemoryStream

			Public Property FileId As Integer
				Get
					Return m_FileId
				End Get
				Set(value As Integer)
					m_FileId = value
				End Set
			End Property
			Dim m_FileId As Integer

			Public Property Offset As Integer
				Get
					Return m_Offset
				End Get
				Set(value As Integer)
					m_Offset = value
				End Set
			End Property
			Dim m_Offset As Integer

			''' <summary>
			''' Before Close the length comes from the stream and afterwards from Data, so it is
			''' valid throughout the chunk's life.
			''' </summary>
			Public ReadOnly Property Length As Integer
				Get
					If m_Data IsNot Nothing Then
						Return m_Data.Length
					ElseIf m_DataStream IsNot Nothing Then
						Return CInt(m_DataStream.Length)
					End If
					Return 0
				End Get
			End Property

			Public Sub New()
				m_DataStream = New MemoryStream()
			End Sub

			Public Sub New(fileId As Integer, offset As Integer)
				m_DataStream = New MemoryStream()
				m_FileId = fileId
				m_Offset = offset
			End Sub

			Public Sub Write(data As Byte())
				If m_DataStream IsNot Nothing Then
					m_DataStream.Write(data, 0, data.Length)
				End If
			End Sub

			Public Sub Close()
				If m_DataStream IsNot Nothing Then
					' GetBuffer returns the stream's whole internal buffer, which can be larger
					' than the bytes written. Shrinking Capacity to Length first makes Data
					' exactly as long as the written bytes; for example, 10 bytes in a larger
					' buffer give a 10-byte Data.
					m_DataStream.Capacity = CInt(m_DataStream.Length)
					m_Data = m_DataStream.GetBuffer()
					m_DataStream.Close()
					m_DataStream.Dispose()
					m_DataStream = Nothing
				End If
			End Sub

			Public Sub Dispose() Implements IDisposable.Dispose
				Me.Close()
				GC.SuppressFinalize(Me)
			End Sub
		End Class

		''' <summary>
		''' Controls how PrepareDataToDownload treats entries. Normal picks entries by
		''' IncludeInSynchronization and gives pre-offset elements separate chunks. Full picks them
		''' by IncludeInFullSynchronization and fills pre-offsets with 0xFF. Only
		''' GetCompleteConfigurationBinaryData sets Full.
		''' </summary>
		Private Enum SynchronizationMode
			Normal
			Full
		End Enum
	End Class

End Namespace
