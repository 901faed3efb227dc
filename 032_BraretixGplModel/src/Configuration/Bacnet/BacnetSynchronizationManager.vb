' Synchronizes a project with a BACnet device by turning the selected synchronization parameters
' into an ordered list of task callbacks, with device-side hooks running around those tasks. For a
' configuration download, PrepareDataToDownload walks the device template's memory map and builds
' byte chunks, keyed by file and offset, into the shared m_DataChunks list.
' OnDownloadDataChunksToDevice later writes those chunks to device files, so the two must run in
' that order. Other tasks write or read object present values, send schedules and calendars,
' upload PID data, or send reset requests. OnSynchronizationStarted halts the device program, and
' OnSynchronizationFinished restarts, runs or cold-starts it. GetCompleteConfigurationBinaryData
' reuses the chunk builder in full mode, without refreshing the device version.
Imports System.IO

Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.Bacnet
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Shared.Collections

Imports NLog

Namespace Configuration.Bacnet

    ''' <summary>
    ''' Managed the synchronization of resources between a project and a device
    ''' </summary>
    Public Class BacnetSynchronizationManager
        Inherits SynchronizationManager

#Region "Private Enumerations"

        ''' <summary>
        ''' Selects how the memory map becomes chunks. Normal refreshes the device version, uses
        ''' each entry's IncludeInSynchronization flag, and writes elements that have a leading gap
        ''' as separate chunks. Full uses IncludeInFullSynchronization and fills leading gaps with
        ''' 0xFF bytes so the elements stay in one chunk.
        ''' </summary>
        Private Enum SynchronizationMode
            Normal
            Full
        End Enum

#End Region

#Region "Private Classes"

        ''' <summary>
        ''' Collects the bytes of one contiguous file write. Bytes are appended to a memory stream
        ''' while the chunk is open, and Close moves them into Data. Data therefore stays Nothing
        ''' until the chunk is closed or disposed, unless it is assigned through the property.
        ''' </summary>
        Private Class DataChunkInfo
            Implements IDisposable

#Region "Private Fields"

            Private m_Data As Byte()
            ''' <summary>
            ''' Open stream while the chunk accepts writes; Close sets it to Nothing, after which
            ''' Write has no effect.
            ''' </summary>
            Private m_DataStream As MemoryStream
            Private m_FileId As Integer
            Private m_Offset As Integer

#End Region

#Region "Public Properties"

            Public Property Data() As Byte()
                Get
                    Return m_Data
                End Get
                Set(value As Byte())
                    m_Data = value
                End Set
            End Property

            Public Property FileId() As Integer
                Get
                    Return m_FileId
                End Get
                Set(value As Integer)
                    m_FileId = value
                End Set
            End Property

            Public Property Offset() As Integer
                Get
                    Return m_Offset
                End Get
                Set(value As Integer)
                    m_Offset = value
                End Set
            End Property

            ''' <summary>
            ''' Reports the closed data size when it exists, otherwise the bytes written so far, so
            ''' log lines give the right size both before and after closing; returns 0 when neither
            ''' exists.
            ''' </summary>
            Public ReadOnly Property Length() As Integer
                Get
                    If m_Data IsNot Nothing Then
                        Return m_Data.Length
                    ElseIf m_DataStream IsNot Nothing Then
                        Return CType(m_DataStream.Length, Integer)
                    Else
                        Return 0
                    End If
                End Get
            End Property

#End Region

#Region "Constructor"

            Public Sub New()
                m_DataStream = New MemoryStream()
            End Sub

            Public Sub New(fileId As Integer, offset As Integer)
                m_DataStream = New MemoryStream()
                Me.m_FileId = fileId
                Me.m_Offset = offset
            End Sub

#End Region

#Region "Public Methods"

            ''' <summary>
            ''' Appends the whole array; once the chunk is closed the stream is gone and the call is
            ''' silently ignored.
            ''' </summary>
            Public Sub Write(data As Byte())
                If m_DataStream IsNot Nothing Then
                    m_DataStream.Write(data, 0, data.Length)
                End If
            End Sub

            Public Sub Close()
                If m_DataStream IsNot Nothing Then
                    ' Trimming Capacity to Length makes GetBuffer return an array of exactly the
                    ' written size. For example, writes of 3 and 2 bytes give a 5-byte Data array
                    ' rather than the stream's larger internal buffer; a chunk that was never
                    ' written yields an empty array.
                    m_DataStream.Capacity = CType(m_DataStream.Length, Integer)
                    m_Data = m_DataStream.GetBuffer()
                    m_DataStream.Close()
                    m_DataStream.Dispose()
                    m_DataStream = Nothing
                End If
            End Sub

            ''' <summary>
            ''' Dispose is how PrepareDataToDownload and WriteDataToChunk finish a chunk, so
            ''' disposing fills Data rather than discarding it; later calls do nothing more because
            ''' the stream has already been cleared.
            ''' </summary>
            Public Sub Dispose() Implements IDisposable.Dispose
                Close()
                GC.SuppressFinalize(Me)
            End Sub

#End Region

        End Class

#End Region

#Region "Private Fields"

        ''' <summary>
        ''' Chunks in the order they were built. PrepareDataToDownload clears and refills the list;
        ''' OnDownloadDataChunksToDevice and GetCompleteConfigurationBinaryData read it.
        ''' </summary>
        Private m_DataChunks As List(Of DataChunkInfo) = New List(Of DataChunkInfo)()
        ''' <summary>
        ''' The chunk currently receiving bytes; Nothing means the next write opens a new chunk at
        ''' the entry's own offset.
        ''' </summary>
        Private m_CurrentDataChunk As DataChunkInfo
        ''' <summary>
        ''' Normal for task-driven synchronization; GetCompleteConfigurationBinaryData sets it to
        ''' Full before building.
        ''' </summary>
        Private m_SyncMode As SynchronizationMode = SynchronizationMode.Normal

        Private ReadOnly m_Log As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization)
        ''' <summary>
        ''' Separate logger for per-resource byte dumps, so they can be enabled independently of the
        ''' main synchronization trace.
        ''' </summary>
        Private ReadOnly m_DataBytesLog As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization & ".Data")

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Registers each user-selectable option with its label, default value and required
        ''' options, then sets its direction. InitializeTasks and OnSynchronizationFinished look
        ''' these up by the same key strings, so a key renamed here must also be renamed there.
        ''' </summary>
        Public Sub New(platform As BacnetPlatform, resourceManager As ResourceManager)
            MyBase.New(platform, resourceManager)

            AddParameter(New SynchronizationParameter("Configuration", "Project's Configuration", True, SynchronizationParameterOption.RequiresNetworkAccess Or SynchronizationParameterOption.RequiresSavingProject))
            AddParameter(New SynchronizationParameter("DownloadGeneralValues", "Reinitialize non-controller specific values", True, SynchronizationParameterOption.RequiresNetworkAccess Or SynchronizationParameterOption.RequiresSavingProject))
            AddParameter(New SynchronizationParameter("DownloadControllerSpecificValues", "Reinitialize controller specific values", False, SynchronizationParameterOption.RequiresNetworkAccess Or SynchronizationParameterOption.RequiresSavingProject)) '''With keep controller specific setting, it is possible that downlading to devices has controller specific data.
            AddParameter(New SynchronizationParameter("UploadGeneralValues", "Update non-controller specific values", True, SynchronizationParameterOption.RequiresNetworkAccess))
            AddParameter(New SynchronizationParameter("UploadControllerSpecificValues", "Update controller specific values", True, SynchronizationParameterOption.RequiresNetworkAccess))
            AddParameter(New SynchronizationParameter("UploadPidParameters", "Upload PID loops parameters", False, SynchronizationParameterOption.RequiresNetworkAccess))
            AddParameter(New SynchronizationParameter("ResetPersistency", "Reinitialize persistency", False, SynchronizationParameterOption.RequiresNetworkAccess))
            AddParameter(New SynchronizationParameter("ResetObjectValues", "Clear object's values and overrides", False, SynchronizationParameterOption.RequiresNetworkAccess))
            AddParameter(New SynchronizationParameter("SendSchedules", "Send schedule's configuration", False, SynchronizationParameterOption.RequiresNetworkAccess Or SynchronizationParameterOption.RequiresSavingProject))
            AddParameter(New SynchronizationParameter("ResetPIDs", "Reset PIDs", False, SynchronizationParameterOption.RequiresNetworkAccess))
            AddParameter(New SynchronizationParameter("ResetController", "Reboot controller", False, SynchronizationParameterOption.RequiresNetworkAccess))
            AddParameter(New SynchronizationParameter("BackupCode", "Backup code to device", False, SynchronizationParameterOption.RequiresNetworkAccess Or SynchronizationParameterOption.RequiresSavingProject))

            ' Direction decides which branch of InitializeTasks reads a parameter: download
            ' options are consulted only for DownloadToDevice, and upload options only for
            ' UploadFromDevice.
            Parameters("Configuration").Direction = SynchronizationDirection.DownloadToDevice

            Parameters("ResetPersistency").Direction = SynchronizationDirection.DownloadToDevice
            Parameters("ResetObjectValues").Direction = SynchronizationDirection.DownloadToDevice
            Parameters("ResetPIDs").Direction = SynchronizationDirection.DownloadToDevice
            Parameters("SendSchedules").Direction = SynchronizationDirection.DownloadToDevice

            Parameters("ResetController").Direction = SynchronizationDirection.DownloadToDevice
            Parameters("BackupCode").Direction = SynchronizationDirection.DownloadToDevice

            Parameters("DownloadGeneralValues").Direction = SynchronizationDirection.DownloadToDevice
            Parameters("DownloadControllerSpecificValues").Direction = SynchronizationDirection.DownloadToDevice

            Parameters("UploadGeneralValues").Direction = SynchronizationDirection.UploadFromDevice
            Parameters("UploadControllerSpecificValues").Direction = SynchronizationDirection.UploadFromDevice
            Parameters("UploadPidParameters").Direction = SynchronizationDirection.UploadFromDevice
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Rebuilds the task list from scratch on each call. Tasks run in the order they are added,
        ''' and each is added only if its parameter is True and the device is online at the moment
        ''' this method runs.
        ''' </summary>
        Public Overrides Sub InitializeTasks()
            Tasks.Clear()

            ' Add device state verification task, if needed
            If IsParameterOptionSupported(SynchronizationParameterOption.RequiresNetworkAccess) Then
                ' Added before every other task, so it runs ahead of them.
                AddDeviceStateVerificationTask()
            End If

            Select Case Direction
                Case SynchronizationDirection.DownloadToDevice
                    ' Data sending
                    If CType(Parameters("SendSchedules").Value, Boolean) AndAlso Platform.DeviceIsOnline Then
                        ' Schedules go before the configuration download; this task waits for
                        ' processing and rebuilds the object list itself.
                        Tasks.Add(New SynchronizationTaskInfo("Sending controller's schedules", AddressOf OnSendingSchedulesAndCalendars))
                    End If

                    If CType(Parameters("Configuration").Value, Boolean) AndAlso Platform.DeviceIsOnline Then
                        ' Preparation, download and object list rebuild are added together and in
                        ' this order: the download sends only what preparation left in
                        ' m_DataChunks, and the rebuild follows the written configuration.
                        Tasks.Add(New SynchronizationTaskInfo("Preparing data to download", AddressOf PrepareDataToDownload))

                        Tasks.Add(New SynchronizationTaskInfo("Downloading data to device", AddressOf OnDownloadDataChunksToDevice))

                        Tasks.Add(New SynchronizationTaskInfo("Synchronizing device objects", AddressOf OnRebuildObjectList))
                    End If

                    ' Resets
                    If CType(Parameters("ResetPersistency").Value, Boolean) AndAlso Platform.DeviceIsOnline Then
                        Tasks.Add(New SynchronizationTaskInfo("Reinitializing persistent data", AddressOf OnResetPersistency))
                    End If

                    If CType(Parameters("ResetObjectValues").Value, Boolean) AndAlso Platform.DeviceIsOnline Then
                        Tasks.Add(New SynchronizationTaskInfo("Clearing object's values and overrides", AddressOf OnResetObjectValues))
                    End If

                    ' Values and Parameters

                    If CType(Parameters("DownloadGeneralValues").Value, Boolean) AndAlso Platform.DeviceIsOnline Then
                        Tasks.Add(New SynchronizationTaskInfo("Downloading non-controller's specific variable values", AddressOf OnDownloadGeneralValues))
                    End If

                    If CType(Parameters("DownloadControllerSpecificValues").Value, Boolean) AndAlso Platform.DeviceIsOnline Then
                        Tasks.Add(New SynchronizationTaskInfo("Downloading controller's specific variable values", AddressOf OnDownloadControllerSpecificValues))
                    End If

                    ' Code Backup

                    If CType(Parameters("BackupCode").Value, Boolean) AndAlso Platform.DeviceIsOnline Then
                        Tasks.Add(New SynchronizationTaskInfo("Backing-up code to device", AddressOf OnBackupCode))
                    End If

                    If CType(Parameters("ResetPIDs").Value, Boolean) AndAlso Platform.DeviceIsOnline Then
                        Tasks.Add(New SynchronizationTaskInfo("Resetting controller PIDs", AddressOf OnResetPIDs))
                    End If

                ' Upload tasks copy values read from the device back into project resources; any
                ' other direction adds nothing beyond the verification task.
                Case SynchronizationDirection.UploadFromDevice
                    ' Values and Parameters
                    If CType(Parameters("UploadGeneralValues").Value, Boolean) AndAlso Platform.DeviceIsOnline Then
                        Tasks.Add(New SynchronizationTaskInfo("Uploading non-controller's specific variable values", AddressOf OnUploadGeneralValues))
                    End If

                    If CType(Parameters("UploadControllerSpecificValues").Value, Boolean) AndAlso Platform.DeviceIsOnline Then
                        Tasks.Add(New SynchronizationTaskInfo("Uploading controller specific variable values", AddressOf OnUploadControllerSpecificValues))
                    End If

                    If CType(Parameters("UploadPidParameters").Value, Boolean) AndAlso Platform.DeviceIsOnline Then
                        Tasks.Add(New SynchronizationTaskInfo("Uploading PID loops parameters", AddressOf OnUploadPidParameters))
                    End If
            End Select
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Builds the configuration bytes in Full mode, then returns only the first chunk's Data,
        ''' or Nothing when no entry produced a chunk. Later chunks, such as those for another file,
        ''' are not returned.
        ''' </summary>
        Public Function GetCompleteConfigurationBinaryData() As Byte()
            m_SyncMode = SynchronizationMode.Full
            PrepareDataToDownload(Me, Nothing)

            If m_DataChunks.Count >= 1 Then
                Return m_DataChunks(0).Data
            Else
                Return Nothing
            End If
        End Function

#End Region

#Region "Normal Synchronization Task Callback Methods"

        ''' <summary>
        ''' Clears and rebuilds m_DataChunks from the memory map entries in their stored order.
        ''' Consecutive included entries of the same file append to one open chunk. An excluded
        ''' entry or a change of file closes that chunk, so the next included entry starts a chunk
        ''' at its own offset. Of the two arguments only the manager is used, for its platform;
        ''' GetCompleteConfigurationBinaryData passes Nothing for the task.
        ''' </summary>
        Private Sub PrepareDataToDownload(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            If m_SyncMode = SynchronizationMode.Normal Then
                m_Log.Trace("Reading device version...")
                ' Read only in Normal mode, because the version test below compares against it;
                ' Full mode uses whatever version the platform already holds.
                manager.Platform.RefreshDeviceVersion()
                m_Log.Trace("Device version read successfully. Result={0}", manager.Platform.DeviceVersion.ToString())
            End If

            ' Data cleanup
            m_DataChunks.Clear()

            m_Log.Trace("Building data chunks from the memory map...")

            ' Entries come from the device template's MemoryMapComponent, and their order decides
            ' the chunk layout.
            Dim memoryMapComponent = CType(CType(Platform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)
            ' Starts with no open chunk, so the first included entry opens a chunk at its own
            ' offset.
            m_CurrentDataChunk = Nothing

            For Each entry In memoryMapComponent.Entries.Values
                Dim includeIntoChunk As Boolean
                Dim closeChunk As Boolean

                ' Debug builds skip the version check, so entries requiring a newer device are
                ' still considered.
                If Not Platform.IsDebugVersion AndAlso manager.Platform.DeviceVersion < entry.MinimumVersion Then
                    ' Do not synchronize this resource if device version is lower than required one.
                    closeChunk = m_CurrentDataChunk IsNot Nothing
                    includeIntoChunk = False

                ElseIf Not manager.Platform.SupportsRequirements(entry.Requirements) Then
                    ' Do not synchronize this resource if required support is not available.
                    closeChunk = m_CurrentDataChunk IsNot Nothing
                    includeIntoChunk = False

                Else
                    If m_SyncMode = SynchronizationMode.Normal Then
                        ' When an entry is excluded, the open chunk is closed so later entries'
                        ' bytes are not written directly after the previous entry across the
                        ' skipped range.
                        closeChunk = Not entry.IncludeInSynchronization AndAlso m_CurrentDataChunk IsNot Nothing
                        includeIntoChunk = entry.IncludeInSynchronization
                    Else ' Full SynchronizationMode
                        closeChunk = Not entry.IncludeInFullSynchronization AndAlso m_CurrentDataChunk IsNot Nothing
                        includeIntoChunk = entry.IncludeInFullSynchronization
                    End If
                End If

                ' An entry that closes the chunk is never itself written: closeChunk can only be
                ' True when includeIntoChunk is False.
                If closeChunk Then
                    m_Log.Trace("Closing current data chunk. Entry='{0}', file={1}, Offset={2}, Length={3}.", entry.Name, m_CurrentDataChunk.FileId, m_CurrentDataChunk.Offset, m_CurrentDataChunk.Length)
                    m_CurrentDataChunk.Dispose()
                    m_CurrentDataChunk = Nothing
                ElseIf includeIntoChunk AndAlso entry.Name = "CompiledCode" Then
                    ' Make sure compiled code is only compiled and compiled one time
                    m_Log.Trace("Building the compiled code entry...", entry.Name)
                    ' Compiled code is appended to the chunk already open in its file; otherwise it
                    ' starts a new chunk at its own offset.
                    WriteCompiledCode(entry)
                    m_Log.Trace("Code entry built successfully.", entry.Name)
                ElseIf includeIntoChunk Then
                    ' Make sure we are not mixing entries from different files
                    If m_CurrentDataChunk IsNot Nothing AndAlso m_CurrentDataChunk.FileId <> entry.FileId Then
                        ' A chunk carries a single FileId, so WriteDataToChunk opens a new chunk
                        ' for the new file.
                        m_Log.Trace("File changed, closing current data chunk. Entry='{0}', file={1}, Offset={2}, Length={3}.", entry.Name, m_CurrentDataChunk.FileId, m_CurrentDataChunk.Offset, m_CurrentDataChunk.Length)
                        m_CurrentDataChunk.Dispose()
                        m_CurrentDataChunk = Nothing
                    End If

                    m_Log.Trace("Collecting memory map entry '{0}'...", entry.Name)
                    WriteMemoryMapEntryDataToStream(entry)
                End If
            Next

            ' The last chunk must be disposed here, because Dispose is what copies its bytes into
            ' Data, which the download and GetCompleteConfigurationBinaryData read.
            If m_CurrentDataChunk IsNot Nothing Then
                m_Log.Trace("Closing current data chunk. File={0}, Offset={1}, Length={2}.", m_CurrentDataChunk.FileId, m_CurrentDataChunk.Offset, m_CurrentDataChunk.Length)
                m_CurrentDataChunk.Dispose()
            End If

        End Sub

        ''' <summary>
        ''' Compiles the whole project, then writes the byte code followed by 0xFF filler so that
        ''' exactly TotalLength bytes are written for the entry. If the compiler output cannot be
        ''' sent to the device, preparation stops with a CompilationException.
        ''' </summary>
        Private Sub WriteCompiledCode(entry As MemoryMapEntry)
            Dim compiler As BacnetProjectCodeCompiler = CType(Platform.CreateCompiler(), BacnetProjectCodeCompiler)
            compiler.CompileProject(ResourceManager.Project)
            If Not compiler.Output.CanSendOutputToDevice Then
                Throw New CompilationException("Some errors occured during compilation.", compiler.Output)
            End If

            Dim bytes As Byte() = compiler.Output.ByteCode
            WriteDataToChunk(bytes, entry, 0, m_CurrentDataChunk IsNot Nothing AndAlso m_CurrentDataChunk.FileId <> entry.FileId)

            ' Rest of section must be empty
            Dim emptyBytes = New Byte(entry.TotalLength - bytes.Length - 1) {}
            For i As Integer = 0 To emptyBytes.Length - 1
                emptyBytes(i) = CByte(255)
            Next
            ' The filler is appended to the same chunk. For example, a TotalLength of 4096 with
            ' 3000 bytes of code gives 1096 filler bytes, and code of exactly TotalLength gives an
            ' empty filler array.
            WriteDataToChunk(emptyBytes, entry, 0, False)
        End Sub

        ''' <summary>
        ''' Sends each prepared chunk with one WriteFile call, then waits for the device to process
        ''' the configuration. A timeout is only logged as a warning, so the task still completes.
        ''' </summary>
        Private Sub OnDownloadDataChunksToDevice(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            ' Program object instance 1 is required; without it the task fails before any chunk is
            ' sent.
            If Platform.Device.GetService(Of IBacnetService)().GetObject(Of Program)(1) Is Nothing Then
                Throw New NotSupportedException(My.Resources.Model_Strings.NeuronChipOutputSender_InternalSendOutputToDevice_DeviceNotSuported)
            End If

            ' Send each data chunk
            m_Log.Trace("Beginning data chunks download...")
            Dim writer As BacnetDeviceConfigurationWriter = CType(Platform, BacnetPlatform).ConfigurationWriter
            ' Chunks are written in build order, so earlier memory map entries reach the device
            ' first.
            For Each dataChunk In m_DataChunks
                m_Log.Trace("Writing data chunk to device. File={0}, Offset={1}, Length={2}.", dataChunk.FileId, dataChunk.Offset, dataChunk.Length)
                writer.WriteFile(dataChunk.FileId, dataChunk.Offset, True, dataChunk.Data)
                m_Log.Trace("Data chunk written successfully.")
            Next

            ' Wait for configuration to be processed...
            m_Log.Trace("Waiting for configuration to be processed...")
            If writer.WaitForConfigurationToBeProcessed() Then
                m_Log.Trace("Configuration processed.")
            Else
                m_Log.Warn("The device is taking too long to process the configuration. Stopping waiting for it.")
            End If
        End Sub

        ''' <summary>
        ''' Appends one memory map entry to the chunks. When no resource manages the entry, the
        ''' whole entry is filled with 0xFF. Otherwise it writes the binary configuration of each
        ''' resource index up to the platform maximum, using the template resource for indexes the
        ''' project has not created.
        ''' </summary>
        Private Sub WriteMemoryMapEntryDataToStream(entry As MemoryMapEntry)
            Dim resource As BacnetResource = CType(entry.CreateResource(Platform), BacnetResource)
            If resource Is Nothing Then
                ' Retrieve bytes that are not managed by resource but that are required to become up-to-date
                m_Log.Trace("No resource defined to manage entry '{0}'. Using 0xFF byte array.", entry.Name)
                ' For example, a TotalLength of 64 appends 64 bytes of 0xFF to the open chunk.
                Dim b = New Byte(entry.TotalLength - 1) {}
                For i As Integer = 0 To b.Length - 1
                    b(i) = CByte(&HFF)
                Next i
                WriteDataToChunk(b, entry, 0, False)
                Return
            End If

            ' The template resource is bound to this manager and platform only for the loop, so it
            ' can produce data for missing indexes; it is unbound again at the end.
            resource.SetResourceManager(ResourceManager, False)
            resource.ChangeDevicePlatform(Platform)

            Dim totalNumber = Platform.GetMaximumNumberOfResource(resource.GetType())
            resource.Active = False
            m_Log.Trace("Collecting {0} resources for the entry '{1}'...", totalNumber, entry.Name)

            For i As Integer = 0 To totalNumber - 1
                ' Indexes run from 0 to the platform maximum minus one, so the data covers every
                ' possible slot, not only the created resources.
                Dim instance = CType(ResourceManager.GetResourceInfo(resource.GetType(), i, True), BacnetResource)

                If instance Is Nothing Then
                    m_Log.Trace("Resource not created at index {0} for entry '{1}'. Using the empty resource.", i, entry.Name)
                    instance = resource
                End If

                ' In Full mode, the OffsetBefore gap in front of each element is filled with 0xFF
                ' in the same chunk, so elements stay contiguous.
                If m_SyncMode = SynchronizationMode.Full AndAlso entry.OffsetBefore > 0 Then
                    Dim emptyBytes = New Byte(entry.OffsetBefore - 1) {}
                    For emptyIndex As Integer = 0 To emptyBytes.Length - 1
                        emptyBytes(emptyIndex) = CByte(255)
                    Next
                    WriteDataToChunk(emptyBytes, entry, 0, False)
                End If

                Dim bytes As Byte() = CType(instance.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData
                ' The hex dump string is built only when trace is enabled for the data logger,
                ' which avoids the conversion cost otherwise.
                If m_DataBytesLog.IsTraceEnabled Then
                    m_DataBytesLog.Trace("Collected {0} bytes for resource index {1} of entry '{2}'. Result={3}.", bytes.Length, i, entry.Name, ArrayTools.ConvertByteArrayToString(bytes, " "))
                Else
                    m_DataBytesLog.Trace("Collected {0} bytes for resource index {1} of entry '{2}'.", bytes.Length, i, entry.Name)
                End If

                ' In Normal mode, an entry with a leading gap closes the current chunk on every
                ' element, so each element becomes its own chunk starting after the gap. For
                ' example, FileOffset 200, ElementLength 16, OffsetBefore 2 and index 3 give a
                ' chunk at 200 + 48 + 2 = 250.
                WriteDataToChunk(bytes, entry, i, m_SyncMode = SynchronizationMode.Normal AndAlso entry.OffsetBefore > 0)

                ' In Normal mode, an element whose data plus gap is shorter than ElementLength
                ' closes the chunk, so the next element opens a chunk at its own slot instead of
                ' being packed after the short data. For example, ElementLength 32 with 30 data
                ' bytes and no gap triggers this.
                If m_CurrentDataChunk IsNot Nothing AndAlso m_SyncMode = SynchronizationMode.Normal AndAlso bytes.Length + entry.OffsetBefore < entry.ElementLength Then
                    m_Log.Trace("Closing current data chunk. Entry='{0}', file={1}, Offset={2}, Length={3}", entry.Name, m_CurrentDataChunk.FileId, m_CurrentDataChunk.Offset, m_CurrentDataChunk.Length)
                    m_CurrentDataChunk.Dispose()
                    m_CurrentDataChunk = Nothing
                End If
            Next

            resource.SetResourceManager(Nothing, False)
            resource.ChangeDevicePlatform(Nothing)
        End Sub

        ''' <summary>
        ''' Asks the device to rebuild its object list after the configuration files change, passing
        ''' a zero TimeSpan to the writer.
        ''' </summary>
        Private Sub OnRebuildObjectList(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            CType(Platform, BacnetPlatform).ConfigurationWriter.RebuildObjectList(TimeSpan.FromMilliseconds(0))
        End Sub

        ''' <summary>
        ''' Appends data to the open chunk, closing it first when closeCurrent is True. A new chunk
        ''' takes the entry's file and starts at FileOffset + ElementLength × elementIndex +
        ''' OffsetBefore. For example, FileOffset 100, ElementLength 20, index 3 and OffsetBefore 4
        ''' give 164. The chunk is added to m_DataChunks when it opens, which keeps build order;
        ''' appended data lands directly after the earlier bytes.
        ''' </summary>
        Private Sub WriteDataToChunk(data As Byte(), entry As MemoryMapEntry, elementIndex As Integer, closeCurrent As Boolean)
            If closeCurrent AndAlso m_CurrentDataChunk IsNot Nothing Then
                m_CurrentDataChunk.Dispose()
                m_CurrentDataChunk = Nothing
            End If

            If m_CurrentDataChunk Is Nothing Then
                m_CurrentDataChunk = New DataChunkInfo(entry.FileId, entry.FileOffset + (entry.ElementLength * elementIndex))
                If entry.OffsetBefore > 0 Then
                    m_CurrentDataChunk.Offset += entry.OffsetBefore
                End If
                m_DataChunks.Add(m_CurrentDataChunk)
            End If

            m_CurrentDataChunk.Write(data)
        End Sub

        Private Sub OnResetPersistency(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            m_Log.Trace("Resetting persistency...")
            ' Sends a single private-data request with a one-byte 0xFF payload; nothing is read
            ' back.
            Platform.Device.GetService(Of IBacnetService)().SendPrivateData(5, {CByte(&HFF)})
        End Sub

        Private Sub OnResetObjectValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            m_Log.Trace("Resetting object values...")
            ' Same kind of private-data request, with a different service number and an empty
            ' payload.
            Platform.Device.GetService(Of IBacnetService)().SendPrivateData(11, New Byte() {})
        End Sub

        Private Sub OnResetPIDs(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            m_Log.Trace("Resetting PIDs...")
            ' Same kind of private-data request, with its own service number and an empty payload.
            Platform.Device.GetService(Of IBacnetService)().SendPrivateData(18, New Byte() {})
        End Sub

        ''' <summary>
        ''' Sends the Schedule entry and then the Calendar entry, each in one file write, then waits
        ''' for processing before rebuilding the object list. Calendar indexes missing from the
        ''' project are first filled with inactive resources flagged as temporary. The Finally block
        ''' deletes those resources whether or not the send succeeds.
        ''' </summary>
        Private Sub OnSendingSchedulesAndCalendars(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            Dim memoryMapComponent As MemoryMapComponent = CType(CType(Platform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)
            Dim scheduleMemoryMap = memoryMapComponent.GetEntry("Schedule")
            Dim calendarMemoryMap = memoryMapComponent.GetEntry("Calendar")
            m_Log.Trace("Sending schedules...")
            SendMemoryMapEntry(manager, scheduleMemoryMap, GetType(BacnetScheduleResource), False)

            Dim temporaryResources As List(Of ResourceUsageInfo) = New List(Of ResourceUsageInfo)()
            Try

                For index As Integer = 0 To manager.Platform.GetMaximumNumberOfResource(GetType(BacnetCalendarResource)) - 1
                    Dim calendar As ResourceUsageInfo = manager.ResourceManager.GetResourceInfo(GetType(BacnetCalendarResource), index, True)
                    If calendar Is Nothing Then
                        calendar = manager.ResourceManager.CreateInactiveResource(GetType(BacnetCalendarResource), index)
                        DirectCast(calendar, BacnetCalendarResource).IsTemporary = True
                        temporaryResources.Add(calendar)
                    End If
                Next
                m_Log.Trace("Sending calendars...")

                SendMemoryMapEntry(manager, calendarMemoryMap, GetType(BacnetCalendarResource), False)

            Finally
                ' Remove unused calendars
                For Each resourceUsageInfo In temporaryResources
                    DirectCast(resourceUsageInfo, BacnetResource).Delete()
                Next
            End Try

            CType(Platform, BacnetPlatform).ConfigurationWriter.WaitForConfigurationToBeProcessed()
            m_Log.Trace("Rebuilding object list...")
            CType(Platform, BacnetPlatform).ConfigurationWriter.RebuildObjectList(TimeSpan.FromMilliseconds(0))
        End Sub

        ''' <summary>
        ''' Builds the whole entry in memory and writes it with one WriteFile call at FileOffset.
        ''' Each of Quantity elements is OffsetBefore bytes of 0xFF followed by the resource's
        ''' binary data, or by ElementLength − OffsetBefore bytes of 0xFF when the index has no
        ''' resource. For example, Quantity 2, ElementLength 10 and OffsetBefore 2 with no resources
        ''' give 20 bytes of 0xFF. A template without the entry makes the call a no-op.
        ''' </summary>
        Private Sub SendMemoryMapEntry(manager As SynchronizationManager, memoryMap As MemoryMapEntry, type As Type, clean As Boolean)
            ' If clean is true, empty bytes will be send accoding to length in the memory map.
            If memoryMap Is Nothing Then Return
            Dim offset As Integer = memoryMap.FileOffset
            Dim before As Byte() = New Byte(memoryMap.OffsetBefore - 1) {}
            For i As Integer = 0 To before.Length - 1
                before(i) = CByte(&HFF)
            Next i
            Dim data As List(Of Byte) = New List(Of Byte)()

            For index As Integer = 0 To memoryMap.Quantity - 1
                data.AddRange(before)
                Dim resource As BacnetResource = CType(manager.ResourceManager.GetResourceInfo(type, index), BacnetResource)
                If resource Is Nothing Or clean Then
                    For j As Integer = 0 To memoryMap.ElementLength - memoryMap.OffsetBefore - 1
                        data.Add(CByte(255))
                    Next
                Else
                    data.AddRange(CType(resource.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
                End If
            Next


            CType(Platform, BacnetPlatform).ConfigurationWriter.WriteFile(memoryMap.FileId, offset, True, data.ToArray())
        End Sub

        Private Sub OnBackupCode(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            m_Log.Trace("Backuping code to the device...")
            ' Exports the project to the device as its own task, added after the value downloads.
            Platform.ExportProjectToDevice(manager.ResourceManager.Project, False)
        End Sub

        Private Sub OnDownloadGeneralValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            DownloadValues(manager, syncTask, False)
        End Sub

        Private Sub OnDownloadControllerSpecificValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            DownloadValues(manager, syncTask, True)
        End Sub

        ''' <summary>
        ''' Writes each analog, binary and multi-state value resource's DefaultValue to the device
        ''' object's PresentValue, converted to the type matching ObjectType (Single, BinaryPV or
        ''' UInt32). Resources with a priority table are skipped, as are those whose
        ''' ControllerSpecific flag differs from the requested one. Any other ObjectType writes
        ''' nothing.
        ''' </summary>
        Private Sub DownloadValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo, controllerSpecific As Boolean)
            m_Log.Trace("Downloading object values...")

            Dim resourceUsageInfos As List(Of ResourceUsageInfo) = New List(Of ResourceUsageInfo)()
            Dim service = Platform.Device.GetService(Of IBacnetService)()

            ' Only these three resource types are considered; priority-table objects among them
            ' are filtered out below.
            resourceUsageInfos.AddRange(manager.ResourceManager.GetResources(GetType(BacnetAnalogValueResource)))
            resourceUsageInfos.AddRange(manager.ResourceManager.GetResources(GetType(BacnetBinaryValueResource)))
            resourceUsageInfos.AddRange(manager.ResourceManager.GetResources(GetType(BacnetMultiStateValueResource)))

            For Each resourceUsageInfo In resourceUsageInfos
                Dim objectValueResource As BacnetObjectValueResource = CType(resourceUsageInfo, BacnetObjectValueResource)
                ' Equivalent to: no priority table, and ControllerSpecific equals
                ' controllerSpecific.
                If Not (objectValueResource.HasPriorityTable() OrElse objectValueResource.ControllerSpecific.Value <> controllerSpecific) Then
                    Dim deviceObjectIdentifier = objectValueResource.GetObjectIdentifier()
                    m_Log.Trace("Writing value of object '{0}'", objectValueResource.Name)
                    Try
                        Select Case objectValueResource.ObjectType.Value
                            Case 0 ' Analog value
                                service.WriteObjectProperty(deviceObjectIdentifier, PropertyIdentifier.PresentValue, CSng(objectValueResource.DefaultValue.Value))
                            Case 1 ' Binary value
                                service.WriteObjectProperty(deviceObjectIdentifier, PropertyIdentifier.PresentValue, CType(objectValueResource.DefaultValue.Value, BinaryPV))
                            Case 2 ' Multi-state value
                                service.WriteObjectProperty(deviceObjectIdentifier, PropertyIdentifier.PresentValue, CType(objectValueResource.DefaultValue.Value, UInt32))
                        End Select
                    Catch ex As Exception
                        ' A failed write is logged at trace level and the loop moves on, so one
                        ' failing object does not stop the others.
                        m_Log.Trace("Error occurred while writing object value: " & ex.Message, ex)
                    End Try
                End If

            Next

            m_Log.Trace("Download object values finished.")
        End Sub

        Private Sub OnUploadGeneralValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            UploadValues(manager, syncTask, False)
        End Sub

        Private Sub OnUploadControllerSpecificValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            UploadValues(manager, syncTask, True)
        End Sub

        ''' <summary>
        ''' Mirror of DownloadValues: reads PresentValue as the type matching ObjectType, stores it
        ''' as a Double in DefaultValue, and saves the resource. For example, a multi-state value of
        ''' 3 is stored as 3.0. The same priority-table and ControllerSpecific filter applies.
        ''' </summary>
        Private Sub UploadValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo, controllerSpecific As Boolean)
            m_Log.Trace("Uploading object values...")

            Dim resourceUsageInfos As List(Of ResourceUsageInfo) = New List(Of ResourceUsageInfo)()
            Dim service = Platform.Device.GetService(Of IBacnetService)()

            resourceUsageInfos.AddRange(manager.ResourceManager.GetResources(GetType(BacnetAnalogValueResource)))
            resourceUsageInfos.AddRange(manager.ResourceManager.GetResources(GetType(BacnetBinaryValueResource)))
            resourceUsageInfos.AddRange(manager.ResourceManager.GetResources(GetType(BacnetMultiStateValueResource)))

            For Each resourceUsageInfo In resourceUsageInfos
                Dim objectValueResource As BacnetObjectValueResource = CType(resourceUsageInfo, BacnetObjectValueResource)
                If objectValueResource.HasPriorityTable() OrElse objectValueResource.ControllerSpecific.Value <> controllerSpecific Then
                    Continue For
                End If

                Dim deviceObjectIdentifier = objectValueResource.GetObjectIdentifier()
                m_Log.Trace("Reading value of object '{0}'", objectValueResource.Name)
                Try
                    Select Case objectValueResource.ObjectType.Value
                        Case 0 ' Analog value
                            objectValueResource.DefaultValue.Value = CDbl(service.ReadObjectProperty(deviceObjectIdentifier, PropertyIdentifier.PresentValue, GetType(Single)))
                        Case 1 ' Binary value
                            objectValueResource.DefaultValue.Value = CDbl(service.ReadObjectProperty(deviceObjectIdentifier, PropertyIdentifier.PresentValue, GetType(BinaryPV)))
                        Case 2 ' Multi-state value
                            objectValueResource.DefaultValue.Value = CDbl(service.ReadObjectProperty(deviceObjectIdentifier, PropertyIdentifier.PresentValue, GetType(UInt32)))
                    End Select

                    ' Save runs only after a successful read; a read error skips it and leaves the
                    ' stored value as it was.
                    objectValueResource.Save()
                Catch ex As Exception
                    m_Log.Trace("Error occurred while reading object value: " & ex.Message, ex)
                End Try
            Next

            m_Log.Trace("Upload object values finished.")
        End Sub

        ''' <summary>
        ''' Reads the whole PID entry with a single file read of TotalLength bytes from FileOffset,
        ''' then gives each PID resource its slice starting at Index × ElementLength. For example,
        ''' Index 2 with ElementLength 40 takes bytes 80 to 119. A resource that fails to take or
        ''' save its data is logged as a warning and skipped.
        ''' </summary>
        Private Sub OnUploadPidParameters(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            Dim memoryMapComponent As MemoryMapComponent = CType(CType(Platform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)
            Dim memoryMap As MemoryMapEntry = memoryMapComponent.GetEntry("Pid")

            m_Log.Trace("Beginning PID loops parameters upload...")
            m_Log.Trace("Reading data chunk from device. File={0}, Offset={1}, Length={2}.", memoryMap.FileId, memoryMap.FileOffset, memoryMap.TotalLength)

            Dim data As Byte() = Platform.Device.GetService(Of IBacnetService)().GetObject(Of DeviceFile)(memoryMap.FileId).ReadFile(memoryMap.FileOffset, memoryMap.TotalLength, True)
            For Each resource In ResourceManager.GetResources(Of BacnetPidResource)(True)
                Try
                    ' Extract PID-specific data
                    Dim pidData = ArrayTools.GetRange(data, resource.Index * memoryMap.ElementLength, memoryMap.ElementLength)

                    'Assign configuration 
                    resource.AssignConfigurationData(New BinaryResourceConfigurationData(pidData), False)

                    ' Save configuration
                    resource.Save()
                Catch e As Exception
                    m_Log.Log(LogLevel.Warn, String.Format("Unable to update properties of resource '{0}'. The error was: ", resource.Name), e)
                End Try
            Next

            m_Log.Trace("PID loops parameters uploaded successfully.")
        End Sub

#End Region

#Region "Protected Methods"

        ''' <summary>
        ''' Prepares the device before the base hook runs: turns off the database read fallback,
        ''' requires program object 1, halts the program, and adds inactive notification class
        ''' resources for missing indexes. When the device is offline, none of this happens and only
        ''' the base hook runs.
        ''' </summary>
        Protected Overrides Sub OnSynchronizationStarted(ByVal e As EventArgs)
            If Platform.DeviceIsOnline Then
                Dim service = Platform.Device.GetService(Of IBacnetService)()
                Dim DbService = Platform.Device.GetService(Of IDatabaseBacnetService)()
                If DbService IsNot Nothing Then
                    ' Turned back on in OnSynchronizationFinished; nothing is changed when the
                    ' service is not available.
                    DbService.ReadPropertyFromDatabaseFallbackEnabled = False
                End If


                m_Log.Trace("Getting program object.")

                Dim programObject = service.GetObject(Of Program)(1)
                ' Without the program object, every queued task is marked failed with the same
                ' message before the exception is thrown, so the results show why nothing ran.
                If programObject Is Nothing Then
                    For Each syncTask In Tasks
                        syncTask.RunResult.Success = False
                        syncTask.RunResult.ErrorMessage = My.Resources.Model_Strings.SynchronizationManager_OnSynchronizationStarted_DeviceNotRecognized
                    Next
                    Throw New InvalidOperationException(My.Resources.Model_Strings.SynchronizationManager_OnSynchronizationStarted_DeviceNotRecognized)
                End If

                Try
                    m_Log.Trace("Sending a Halt command to the program object.")

                    ' A failed halt is logged and rethrown, so the base hook is not reached.
                    programObject.SendProgramChangeRequest(ProgramRequest.Halt)

                    m_Log.Trace("Halt command sent successfully.")
                Catch ex As Exception
                    m_Log.Trace("Error occurred while halting the program: " & ex.Message, ex)
                    ErrorManager.LogError(ex)
                    Throw
                End Try

                For iter As Integer = 0 To Platform.GetMaximumNumberOfResource(GetType(BacnetNotificationClassResource)) - 1
                    Dim instance = CType(ResourceManager.GetResourceInfo(GetType(BacnetNotificationClassResource), iter, True), BacnetNotificationClassResource)
                    If instance Is Nothing Then
                        ' Flagged SynchronizationLifeCycleOnly so that OnSynchronizationFinished
                        ' can find and delete exactly these resources.
                        CType(ResourceManager.CreateInactiveResource(GetType(BacnetNotificationClassResource), iter), BacnetNotificationClassResource).SynchronizationLifeCycleOnly = True
                    End If
                Next
            End If

            MyBase.OnSynchronizationStarted(e)
        End Sub

        ''' <summary>
        ''' Reverses OnSynchronizationStarted: re-enables the database fallback, sends one program
        ''' command, and deletes the flagged notification class resources. Errors in the command or
        ''' the cleanup are logged but not rethrown, so the base hook always runs.
        ''' </summary>
        Protected Overrides Sub OnSynchronizationFinished(ByVal e As EventArgs)
            If Platform.DeviceIsOnline Then
                Dim service = Platform.Device.GetService(Of IBacnetService)()
                Dim DbService = Platform.Device.GetService(Of IDatabaseBacnetService)()
                If DbService IsNot Nothing Then
                    DbService.ReadPropertyFromDatabaseFallbackEnabled = True
                End If
                m_Log.Trace("Getting program object.")

                Dim programObject = service.GetObject(Of Program)(1)
                Try
                    ' Exactly one command is sent, and ResetController takes precedence over
                    ' Configuration. The choices are a cold start of the device, a Restart of the
                    ' program after a configuration download, or otherwise a Run to resume the
                    ' program halted at start.
                    If CBool(Me.Parameters.Item("ResetController").Value) Then
                        m_Log.Trace("Sending a ColdStart command to the device.")
                        programObject.Device.GetService(Of IBacnetService)().Reinitialize(ReinitializationState.Coldstart, "1234")
                    ElseIf CBool(Me.Parameters.Item("Configuration").Value) Then
                        m_Log.Trace("Sending a Restart command to the program object...")

                        programObject.SendProgramChangeRequest(ProgramRequest.Restart)

                        m_Log.Trace("Restart command sent successfully.")
                    Else
                        m_Log.Trace("Sending a Run command to the program object...")

                        programObject.SendProgramChangeRequest(ProgramRequest.Run)

                        m_Log.Trace("Run command sent successfully.")
                    End If

                    'Cleanup Temporary BacnetNotificationClass
                    For iter As Integer = 0 To Platform.GetMaximumNumberOfResource(GetType(BacnetNotificationClassResource)) - 1
                        Dim instance = CType(ResourceManager.GetResourceInfo(GetType(BacnetNotificationClassResource), iter, True), BacnetNotificationClassResource)
                        If instance IsNot Nothing AndAlso instance.SynchronizationLifeCycleOnly = True Then
                            instance.Delete()
                        End If
                    Next
                Catch ex As Exception
                    ErrorManager.LogError(ex)
                End Try
            End If

            MyBase.OnSynchronizationFinished(e)
        End Sub

        ''' <summary>
        ''' Adds a vendor identifier check after the base checks; a vendor that is not allowed fails
        ''' with the same not-recognized message used when the program object is missing.
        ''' </summary>
        Protected Overrides Sub VerifyDeviceState(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            MyBase.VerifyDeviceState(manager, syncTask)

            If Not CType(Platform, BacnetPlatform).IsVendorIdentifierAllowed() Then
                Throw New InvalidOperationException(My.Resources.Model_Strings.SynchronizationManager_OnSynchronizationStarted_DeviceNotRecognized)
            End If
        End Sub

#End Region

    End Class

End Namespace
