Imports Braretix.Gpl.Model.Logging
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Services
Imports NLog
Imports Braretix.Shared.IO
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Threading
Imports Braretix.Gpl.Model.Platforms.IP.AM572
Imports Braretix.Gpl.Model.Platforms.IP.Common

Namespace Configuration.IP.Synchronization

    ''' <summary>
    ''' Coordinates an IPConfigurationAnalyzer with the device's file, BACnet and Gfx services. Its
    ''' settings pass straight through to the analyzer, and the files it deletes and writes come
    ''' from the analyzer's lists.
    ''' </summary>
    Public Class IPConfigurationSynchronizer
#Region "Constants"

        ''' <summary>
        ''' This is passed as the state-change timeout for every program halt, unload and load
        ''' request.
        ''' </summary>
        Private Const ProgramStateChangeTimeout As Integer = 10000

#End Region

#Region "Private Fields"

        Private m_Analyzer As IPConfigurationAnalyzer
        Private m_Logger As Logger

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Reference to the platform to be synchronized
        ''' </summary>
        Public ReadOnly Property Platform() As IPPlatform
            Get
                Return m_Analyzer.Platform
            End Get
        End Property

        ''' <summary>
        ''' Reference to the campus project used to synchronize the device
        ''' </summary>
        Public ReadOnly Property Project() As Project
            Get
                Return m_Analyzer.Project
            End Get
        End Property

        ''' <summary>
        ''' Program compilation to include as part of the update
        ''' </summary>
        ''' <remarks>
        ''' If null, compilation output will not be part of the update.
        ''' </remarks>
        Public ReadOnly Property CompilationOutput() As IPOutput
            Get
                Return Me.m_Analyzer.CompilationOutput
            End Get
        End Property

        ''' <summary>
        ''' Defines if our project includes the compilation output of the gpl plugin
        ''' </summary>
        Public Property IncludeCompilationOutput() As Boolean
            Get
                Return m_Analyzer.IncludeCompilationOutput
            End Get
            Set(ByVal value As Boolean)
                m_Analyzer.IncludeCompilationOutput = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates if device files should be overwritten even if they do not
        ''' differ from the platform device files
        ''' </summary>
        Public Property ForceOverwrite() As Boolean
            Get
                Return m_Analyzer.ForceOverwrite
            End Get
            Set(ByVal value As Boolean)
                m_Analyzer.ForceOverwrite = value
            End Set
        End Property

#End Region

#Region "Constructors"

        Public Sub New(platform As IPPlatform, project As Project)
            ' With no compilation output, program code is not part of the update.
            Me.New(platform, project, Nothing)
        End Sub

        Public Sub New(platform As IPPlatform, project As Project, compilationOutput As IPOutput)
            ' The logger name is the synchronization category plus ".IP", so logging rules can
            ' target this class separately.
            m_Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization & ".IP")
            m_Analyzer = New IPConfigurationAnalyzer(platform, project, compilationOutput)
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Analyze the project configuration
        ''' </summary>
        Public Sub AnalyzeConfiguration()
            m_Logger.Trace(String.Format("Starting device synchronization process on device {0}. ForceOverwrite={1}.", Me.Platform.Device.Path, Me.ForceOverwrite))
            ' The licence is checked first, so a LicenseException stops the process before any
            ' analysis is done.
            ValidateDeviceLicense()
            m_Analyzer.AnalyzeConfiguration()
        End Sub

        ''' <summary>
        ''' Analyze the project's compilation output
        ''' </summary>
        Public Sub AnalyzeProgramCode()
            m_Logger.Trace(String.Format("Starting device synchronization process on device {0}. ForceOverwrite={1}, IncludeCompilationOutput={2}.", Me.Platform.Device.Path, Me.ForceOverwrite, Me.IncludeCompilationOutput))
            m_Analyzer.AnalyzeProgramCode()
        End Sub

        Private Sub ValidateDeviceLicense()
            Dim licenseDocument = GetLicenseFromDevice()

            If Not licenseDocument Is Nothing Then
                ValidateLicenseIOCount(licenseDocument)
            End If
        End Sub

        Private Function GetLicenseFromDevice() As XmlDocument
            Dim fileService As IFileService = Me.Platform.Device.GetService(Of IFileService)()
            Dim licenseDocument As XmlDocument = Nothing

            Try
                ' A missing licence file skips validation. Any other read or parse error is only
                ' traced, and validation is skipped in the same way.
                Dim licenseBytes As Byte() = fileService.ReadFile("licenses/license.xml")
                Dim document As New XmlDocument()
                document.LoadXml(Encoding.UTF8.GetString(licenseBytes))
                licenseDocument = document
            Catch ex As FileNotFoundException
                'License file not found, no license validation needed.
            Catch ex As Exception
                m_Logger.Trace("Error while processing the license file. ", ex)
            End Try

            Return licenseDocument
        End Function

        Private Sub ValidateLicenseIOCount(licenseDocument As XmlDocument)
            Dim maxIOCount As Integer = GetLicenseMaximumIOCount(licenseDocument)
            Dim projectIOCount As Integer

            ' Only a finite licence limit makes counting worthwhile.
            If maxIOCount < Integer.MaxValue Then
                For Each resource In Project.ResourceManager.UsedResources
                    ' Only configured points count. An input counts when its SignalInterpretation
                    ' is not None, and an output counts when its SignalType is not None. For
                    ' example, 3 interpreted inputs, 1 input set to None and 2 typed outputs give
                    ' 5.
                    If TypeOf (resource) Is BacnetIPHardwareInputResource Then
                        If CType(resource, BacnetIPHardwareInputResource).SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.Disconnected Then
                            projectIOCount += 1
                        End If

                    ElseIf TypeOf (resource) Is BacnetIPHardwareOutputResource Then
                        If CType(resource, BacnetIPHardwareOutputResource).SignalType.Value <> BacnetIPOutputSignalType.Unassigned Then
                            projectIOCount += 1
                        End If
                    End If
                Next
            End If

            ' A LicenseException is thrown only when a numeric limit was read and the counted I/O
            ' exceeds it. With no limit, maxIOCount stays Integer.MaxValue, the loop is skipped
            ' and the count stays 0, so this never throws.
            If projectIOCount > maxIOCount Then
                Throw New LicenseException($"The project has currently {projectIOCount} configured inputs and outputs whereas the device license only allows {maxIOCount}.")
            End If
        End Sub

        Private Function GetLicenseMaximumIOCount(licenseDocument As XmlDocument) As Integer
            Dim maxIOCount As Integer = Integer.MaxValue

            Try
                Dim limitNode = licenseDocument.SelectSingleNode("License/Features/Feature[@name='hardwareIO']/@limit")

                ' "none" in any case, with surrounding spaces, means unlimited. A missing
                ' attribute also leaves the limit unlimited, and a value CInt cannot convert is
                ' caught below, so the limit stays unlimited too.
                If Not limitNode Is Nothing AndAlso limitNode.Value.ToLower().Trim() <> "none" Then
                    maxIOCount = CInt(limitNode.Value)
                End If
            Catch ex As Exception
                m_Logger.Trace("Error while processing the license file. ", ex)
            End Try

            Return maxIOCount
        End Function

        ''' <summary>
        ''' Push changes to the platform device
        ''' </summary>
        ''' <remarks>
        ''' This process will start the device files synchronization sequence.
        ''' The device will also be rebooted following the files synchronization
        ''' to force its files to be loaded again.
        ''' </remarks>
        Public Sub UpdateDevice()
            ' Deletions run before uploads, and the device is given time to process each step
            ' before the next one starts. If UpdateResources throws, PostUpdateDevice is not
            ' reached and the renumbering information is kept.
            DeleteExtraResources()
            WaitOnConfigurationToBeProcessed()
            UpdateResources()
            WaitOnConfigurationToBeProcessed()
            PostUpdateDevice()
        End Sub

        Public Sub StopProgram()
            m_Logger.Info("Halting the current program...")

            Dim bacnetService As IBacnetService = Me.Platform.Device.GetService(Of IBacnetService)()
            Try
                ' Requests target program object instance 1. A BacnetException while halting is
                ' only traced and not rethrown, so the caller carries on.
                bacnetService.SendProgramChangeRequest(1, ProgramRequest.Halt, 500, ProgramStateChangeTimeout)
                m_Logger.Trace("Program stopped successfully...")
            Catch ex As BacnetException
                m_Logger.Log(LogLevel.Trace, "Error while stopping the program.", ex)
            End Try
        End Sub

        Public Sub RestartProgram()
            Dim bacnetService As IBacnetService = Me.Platform.Device.GetService(Of IBacnetService)()

            ' Any pending configuration must be processed before the program is unloaded and
            ' reloaded.
            WaitOnConfigurationToBeProcessed()

            Try
                m_Logger.Trace("Unloading the program...")
                bacnetService.SendProgramChangeRequest(1, ProgramRequest.Unload, 500, ProgramStateChangeTimeout)

                m_Logger.Info("Loading the new program...")
                bacnetService.SendProgramChangeRequest(1, ProgramRequest.Load, 500, ProgramStateChangeTimeout)

                m_Logger.Info("New program loaded successfully.")
            Catch ex As ProgramChangeFailedException
                ' The device's description of the halt is read from program object 1 so the log
                ' shows why loading failed. The original exception is then rethrown.
                Dim errorDescription As String = CStr(bacnetService.ReadObjectProperty(New ObjectIdentifier(ObjectType.Program, 1), PropertyIdentifier.DescriptionOfHalt, GetType(String)))
                m_Logger.Log(LogLevel.Error, $"The device has not been able to run the program. The error was: {errorDescription}", ex)
                Throw
            End Try
        End Sub

        Private Sub WaitOnConfigurationToBeProcessed()
            Dim GfxService As IGfxService = Me.Platform.Device.GetService(Of IGfxService)()
            ' The first pause gives the device a chance to start updating, so
            ' IsUpdatingConfiguration is not checked before the update has begun.
            Thread.Sleep(1000) 'Give some time for config to be updated before checking the updating state

            Dim startTime As Date = Date.Now

            m_Logger.Info("Waiting for the configuration to be processsed by the device...")
            While GfxService.IsUpdatingConfiguration()
                Thread.Sleep(1000)

                'Check for timeout since it may take time to process several files
                'Leave at most 5 minutes
                If Date.Now.Subtract(startTime).TotalSeconds > 300 Then
                    m_Logger.Trace("Device taking too much time to load the new configuration, continue the process...")
                    Return
                End If
            End While
        End Sub

        ''' <summary>
        ''' Update the device with new files
        ''' </summary>
        Private Sub UpdateResources()
            m_Logger.Trace($"Sending configuration update file containing {m_Analyzer.ConfigurationEntriesToUpdate.Count} files...")
            Dim deviceFileWriter = New IPDeviceFileEntryWriter(Platform)

            deviceFileWriter.WriteEntries(m_Analyzer.ConfigurationEntriesToUpdate)
        End Sub

        ''' <summary>
        ''' Update the device with new program files
        ''' </summary>
        Public Sub UpdateDeviceProgram()
            m_Logger.Trace($"Sending program file containing {m_Analyzer.ProgramEntriesToUpdate.Count} files...")
            Dim fileWriter = New IPDeviceFileEntryWriter(Platform)

            fileWriter.WriteEntries(m_Analyzer.ProgramEntriesToUpdate)
        End Sub

        Private Sub DeleteExtraResources()
            ' When nothing needs deleting, this avoids both the log entry and any call to the file
            ' service.
            If m_Analyzer.ResourcesToDelete.Count = 0 Then
                Exit Sub
            End If

            m_Logger.Info($"Deleting {m_Analyzer.ResourcesToDelete.Count} unused configuration files from the device.")
            Dim filesToDelete As New List(Of String)

            For Each resource As ResourceInfo In m_Analyzer.ResourcesToDelete
                Dim deviceComponent As DeviceFileComponent = IPDeviceFileEntryWriter.GetDeviceFileComponentFromObjectType(Me.Platform, resource.GetObjectType(Me.Platform))
                ' Resources whose object type has no device file component are skipped without a
                ' log entry.
                If deviceComponent Is Nothing Then Continue For

                Dim filePath As String = deviceComponent.FilePath
                Dim params As New Dictionary(Of DeviceFileComponentFormatParameter, String)
                ' The resource number is substituted into the component's path template to get the
                ' device file path.
                params.Add(DeviceFileComponentFormatParameter.ResourceNumber, CStr(resource.ResourceNumber))
                filePath = DeviceFileComponent.FormatParameters(filePath, params)

                filesToDelete.Add(filePath)
            Next

            If Me.Platform.DeviceVersion >= New Version("1.1.15177.409") Then
                DeleteFilesUsingMultipleService(filesToDelete)
            Else
                DeleteFilesUsingSingleService(filesToDelete)
            End If
        End Sub

        Public Sub PostUpdateDevice()
            ' This clears the renumbering information tracked by the project. It only runs after
            ' both the deletions and the uploads have returned.
            Me.Project.ResourceManager.ResourceRenumberMonitor.ResetRenumberingInfos()
        End Sub

        Private Sub DeleteFilesUsingMultipleService(files As List(Of String))
            If m_Logger.IsTraceEnabled Then
                m_Logger.Trace("Preparing to delete {0} files using DeleteFileMultiple service...", files.Count)
                For Each file In files
                    m_Logger.Trace("Include: ""{0}""", file)
                Next
            End If

            Try
                Platform.Device.GetService(Of IFileService)().DeleteFiles(files)
                m_Logger.Trace("{0} files deleted successfully", files.Count)
            Catch ex As FileNotFoundException
                If m_Logger.IsTraceEnabled() Then
                    ' The exception's Data entries are logged as file/error pairs. Every failure
                    ' here is swallowed, so UpdateDevice continues with the uploads.
                    For Each entry As DictionaryEntry In ex.Data
                        m_Logger.Trace($"Error while deleting file ""{entry.Key}"": {entry.Value}")
                    Next
                End If
            Catch ex2 As Exception
                'Generally this will be set to a Bacnet error to the file being used...
                m_Logger.Log(LogLevel.Error, $"Unexpected error while deleting multiple resource files.", ex2)
            End Try
        End Sub

        Private Sub DeleteFilesUsingSingleService(files As List(Of String))
            m_Logger.Trace("Preparing to delete {0} files using DeleteFile service...", files.Count)
            For Each file In files
                ' Each file is deleted independently, so one failure does not stop the remaining
                ' deletions.
                Try
                    m_Logger.Trace($"Deleting resource file ""{file}""...")
                    Platform.Device.GetService(Of IFileService)().DeleteFile(file)
                    m_Logger.Trace($"File ""{file}"" deleted successfully")
                Catch notFoundException As FileNotFoundException
                    'Probably an invalid file name
                    m_Logger.Log(LogLevel.Trace, $"Unexpected error while deleting resource file ""{file}.""", notFoundException)
                Catch ex As Exception
                    'Generally this will be set to a Bacnet error to the file being used...
                    m_Logger.Log(LogLevel.Error, $"Unexpected error while deleting resource file ""{file}.""", ex)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Forces a resource to be override even if it is normally managed as an 'extra' resource (i.e. in the 'additional folder').
        ''' </summary>
        ''' <remarks>
        ''' This insures that all resource of the specified type will be the same. Such a way, changing a dev mode cannot break the resources
        ''' if we change the resource from the campus dev app in a previous campus dev app session.
        ''' </remarks>
        Public Sub ForcesOverrideResource(value As Type)
            m_Analyzer.ForceOverrideResourceTypes.Add(value)
        End Sub

#End Region

    End Class
End Namespace
