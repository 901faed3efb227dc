Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Platforms
Imports NLog

Namespace Configuration.IP.Synchronization
Public Class IPConfigurationAnalyzer
    Implements Common.Synchronization.IFileBasedConfigurationWriteAnalyzer

    ''' <summary>
    ''' Program object id
    ''' </summary>
    ''' <remarks></remarks>
    Public Const ProgramObjectInstanceId As Integer = 1

#Region "Private members"

    Dim m_Platform As IPPlatform
    Dim m_Project As Project
    Dim m_ConfigurationEntriesToUpdate As New List(Of IDeviceFileEntry)
    Dim m_ProgramEntriesToUpdate As New List(Of IDeviceFileEntry)
    Dim m_ResourcesToDelete As New List(Of ResourceInfo)
    Dim m_CompilationOutput As IPOutput
    Dim m_CrcCalculator As CRC32
    Dim m_IncludeCompilationOutput As Boolean = True
    Dim m_ForceOverwrite As Boolean
    Dim m_Logger As Logger = LogManager.GetLogger(Logging.LoggerNameProvider.Synchronization & ".IP")

    ' This list defines which resource type need to be forced overwritten regardless of the CRC calculation.
    ' This occurrs for user extended classes.
    Dim m_ForceOverrideResourceTypes As List(Of Type)
    Public ReadOnly Property ForceOverrideResourceTypes As List(Of Type)
        Get
            ' The list is created on first access, so callers can add types without a null check.
            If m_ForceOverrideResourceTypes Is Nothing Then
                m_ForceOverrideResourceTypes = New List(Of Type)()
            End If

            Return m_ForceOverrideResourceTypes
        End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the target platform.
    ''' </summary>
    Private ReadOnly Property Platform1 As Platforms.Platform Implements Common.Synchronization.IConfigurationAnalyzer.Platform
        Get
            Return Platform
        End Get
    End Property

    Public ReadOnly Property Platform As IPPlatform
        Get
            Return m_Platform
        End Get
    End Property

    Public ReadOnly Property Project As Project Implements Common.Synchronization.IConfigurationAnalyzer.Project
        Get
            Return m_Project
        End Get
    End Property

    ''' <summary>
    ''' Gets the compilation output.
    ''' </summary>
    Private ReadOnly Property CompilationOutput1 As Compilation.CompilationOutput Implements Common.Synchronization.IConfigurationWriteAnalyzer.CompilationOutput
        Get
            Return CompilationOutput
        End Get
    End Property

    Public ReadOnly Property CompilationOutput As IPOutput
        Get
            Return m_CompilationOutput
        End Get
    End Property

    ''' <summary>
    ''' flag controlling the inclusion of compiled code with the files to send.
    ''' </summary>
    ''' <remarks>
    ''' Default value is True.
    ''' </remarks>
    Public Property IncludeCompilationOutput As Boolean
        Get
            Return m_IncludeCompilationOutput
        End Get
        Set(value As Boolean)
            m_IncludeCompilationOutput = value
        End Set
    End Property

    ''' <summary>
    ''' Flag controlling the skipping of the checksum validation.
    ''' </summary>
    Public Property ForceOverwrite As Boolean
        Get
            Return m_ForceOverwrite
        End Get
        Set(value As Boolean)
            m_ForceOverwrite = value
        End Set
    End Property

    ''' <summary>
    ''' List of file entries to update.
    ''' </summary>
    Public ReadOnly Property ConfigurationEntriesToUpdate As List(Of IDeviceFileEntry)
        Get
            Return m_ConfigurationEntriesToUpdate
        End Get
    End Property

    ''' <summary>
    ''' List of code and code descriptor file entries to update.
    ''' </summary>
    Public ReadOnly Property ProgramEntriesToUpdate As List(Of IDeviceFileEntry)
        Get
            Return m_ProgramEntriesToUpdate
        End Get
    End Property

    ''' <summary>
    ''' List of resource infos to delete.
    ''' </summary>
    Public ReadOnly Property ResourcesToDelete As List(Of ResourceInfo)
        Get
            Return m_ResourcesToDelete
        End Get
    End Property

#End Region

#Region "Ctor"
    ''' <summary>
    ''' Creates an instance of the write analyzer.
    ''' </summary>
    ''' <param name="platform">Target platform.</param>
    Public Sub New(platform As IPPlatform, project As Project)
        Me.New(platform, project, Nothing)
    End Sub

    ''' <summary>
    ''' Creates an instance of the write analyzer.
    ''' </summary>
    ''' <param name="platform">Target platform.</param>
    ''' <param name="compilationOutput">The output of a compilation.</param>
    Public Sub New(platform As IPPlatform, project As Project, compilationOutput As IPOutput)
        Me.m_Platform = platform
        Me.m_Project = project
        Me.m_CompilationOutput = compilationOutput
    End Sub

#End Region

#Region "Private members"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Analyzes the project configuration for data synchronization.
    ''' </summary>
    Public Sub AnalyzeConfiguration() Implements Common.Synchronization.IConfigurationWriteAnalyzer.AnalyzeConfiguration
        ' m_ProgramEntriesToUpdate is not cleared here. AnalyzeProgramCode fills it separately.
        m_ConfigurationEntriesToUpdate.Clear()
        m_ResourcesToDelete.Clear()

        Try
            ' IsCrcMatch uses this calculator, so it must exist before any resource is analyzed.
            ' The Finally block disposes it, so it is valid only during this call.
            m_CrcCalculator = New CRC32()
            ' The hash bytes take the platform's byte order before BinaryConverter.ToUInt32 turns
            ' them into the value compared with the device CRC.
            m_CrcCalculator.OutputEndianness = Platform.DefaultEndianness

            Dim deviceResourceList As List(Of ResourceInfo) = Platform.GetDeviceResourceList(Me.Project)

            ' This must run before the project resources are matched, because matching removes
            ' entries from deviceResourceList and this step looks up device files in that list.
            AnalyseRenumberedResourceDeletion(deviceResourceList)

            Dim projectResources As List(Of IPResource) = Me.Project.ResourceManager.GetResources(Of IPResource)(True)

            m_Logger.Info($"Comparing {projectResources.Count} project resources with {deviceResourceList.Count} device files...")

            ' Find resources to update.
            For Each resource In projectResources
                AnalyzeProjectResource(resource, deviceResourceList)
            Next

            ' Find orphan resources to delete from the device.
            For Each deviceResource In deviceResourceList

                ' Project resources matched above were removed from deviceResourceList, so only
                ' unmatched device files reach this point. Renumbered entries stay in the list, so
                ' Contains keeps them from being added twice.
                If Not m_ResourcesToDelete.Contains(deviceResource) AndAlso
                   Platform.CanDeleteResourceDeviceFile(deviceResource.GetObjectType(Platform), deviceResource.ResourceNumber - 1) Then

                    m_ResourcesToDelete.Add(deviceResource)
                End If
            Next

        Finally
            m_CrcCalculator.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Analyzes a user resource for synchronization.
    ''' </summary>
    ''' <param name="resource">The resource to analyze.</param>
    ''' <param name="deviceResourceList">List of resources in the device.</param>
    Private Sub AnalyzeProjectResource(resource As IPResource, deviceResourceList As List(Of ResourceInfo))
        Dim projectResourceInfo As ResourceInfo = deviceResourceList.Find(
            Function(info As ResourceInfo)
                ' Device resource numbers are one-based and project indexes are zero-based. For
                ' example, index 0 matches ResourceNumber 1. The runtime type must match exactly.
                Return info.GetObjectType(Me.Platform) Is resource.GetType() AndAlso
                       info.ResourceNumber = resource.Index + 1
            End Function)

        Dim projectResourceEntries As List(Of IDeviceFileEntry) = resource.ProvideDeviceFileEntriesToWrite()

        ' A resource with no file entries returns here without taking its device match off the
        ' list, so that device file can still be deleted as an orphan.
        If projectResourceEntries.Count = 0 Then
            Return
        End If

        m_Logger.Trace($"Searching existing configuration file for resource '{resource.Name}'...")

        ' If device configuration resource was found, compare CRC and analyze
        ' configuration version.
        If projectResourceInfo Is Nothing Then
            ' No matching resource in the device, send the project resource.
            m_Logger.Trace($"Resource '{resource.Name}' has no match in the device. Added to the list of resources to send.")
            m_ConfigurationEntriesToUpdate.AddRange(projectResourceEntries)
        ElseIf ForceSpecificallyOverwrite(resource) OrElse Not IsCrcMatch(resource, projectResourceEntries(0), projectResourceInfo) Then
            m_Logger.Trace($"Resource '{resource.Name}' DOESN'T have the same CRC than the device resource. Added to the list of resources to send.")
            m_ConfigurationEntriesToUpdate.AddRange(projectResourceEntries)
            ' The matched device file is taken off the list so the orphan pass does not delete it.
            deviceResourceList.Remove(projectResourceInfo)
        Else
            m_Logger.Trace($"Resource '{resource.Name}' has the same CRC than the device resource. Nothing to update.")
            deviceResourceList.Remove(projectResourceInfo)
        End If

    End Sub

    ''' <summary>
    ''' Compares the CRC of a project resource and a device resource.
    ''' </summary>
    ''' <param name="resource">The resource to compare with the device.</param>
    ''' <param name="projectResourceEntry">The entry in the configuration file corresponding to the resource.</param>
    ''' <param name="deviceResourceInfo">The devicec resource info to compare.</param>
    ''' <returns></returns>
    Private Function IsCrcMatch(resource As IPResource, projectResourceEntry As IDeviceFileEntry, deviceResourceInfo As ResourceInfo) As Boolean
        If TypeOf resource Is IDeviceDataCrcProtection Then
            ' Let the resource tells if they want to resend themselves.
            m_Logger.Trace($"Comparing CRC for resource '{resource.Name}'. Device={deviceResourceInfo.Crc}")
            Try
                DirectCast(resource, IDeviceDataCrcProtection).CrcTest(deviceResourceInfo.Crc, resource.DevicePlatform)
                Return False
            Catch opEx As OperationCanceledException ' Thrown when the crc test have determined the resource should transfer itself
                Return True
            Catch ex As Exception
                m_Logger.Warn(ex.Message)
                Return True
            End Try
        Else
            Dim projectResourceCrc As UInt32 = BinaryConverter.ToUInt32(m_CrcCalculator.ComputeHash(projectResourceEntry.GetData))
            m_Logger.Trace($"Comparing CRC for resource '{resource.Name}'. Project={projectResourceCrc}, Device={deviceResourceInfo.Crc}")

            Return projectResourceCrc = deviceResourceInfo.Crc
        End If
    End Function

    ''' <summary>
    ''' Tells if a resource is to be sent regardless of the CRC check.
    ''' </summary>
    ''' <param name="resource">The resource to check for forced send.</param>
    ''' <returns>
    ''' True if the resource is to be sent.
    ''' </returns>
    Private Function ForceSpecificallyOverwrite(resource As IPResource) As Boolean
        ' if we force the overwrite, then it has to be sent.
        If ForceOverwrite Then
            Return True
        Else
            ' Contains compares exact runtime types, so a subclass of a listed type is not forced.
            Return ForceOverrideResourceTypes.Contains(resource.GetType())
        End If
    End Function

    ''' <summary>
    ''' Analyses if a renumbered resource needs to be deleted.
    ''' </summary>
    ''' <param name="deviceResourceList">The list of resources in the device.</param>
    ''' <remarks>
    ''' Since alot can happen with renumbering, we consider that if any resource was renumbered to a lower number,
    ''' it's previous lower indexed resource is therefor considered DELETED and should be deleted.
    ''' </remarks>
    Private Sub AnalyseRenumberedResourceDeletion(deviceResourceList As List(Of ResourceInfo))
        Dim uniqueResourceList = Project.ResourceManager.ResourceRenumberMonitor.GetRenumebringDestinationResourceTypesAndIndexes()
        For Each typeAndIndices In uniqueResourceList
            For Each index In typeAndIndices.Value
                ' Only destination indexes still in use by the project are checked. The device
                ' file at that index is added for deletion and is not removed from
                ' deviceResourceList.
                If Project.ResourceManager.IsResourceIndexUsed(typeAndIndices.Key, index, True) Then
                    ' Add each resource to the list of removed resources.
                    TryAddResourceToDeleteList(deviceResourceList, Project.ResourceManager.GetResourceInfo(typeAndIndices.Key, index, True))
                End If
            Next
        Next
    End Sub

    Private Sub TryAddResourceToDeleteList(deviceResourceList As List(Of ResourceInfo), resource As ResourceUsageInfo)
        ' GetResourceInfo may return Nothing. Nothing is added in that case.
        If resource Is Nothing Then
            Return
        End If

        ' This uses the same one-based match as AnalyzeProjectResource: ResourceNumber = Index +
        ' 1.
        Dim deviceResourceInfo As ResourceInfo = deviceResourceList.Find(
            Function(info As ResourceInfo)
                Return info.GetObjectType(Me.Platform) Is resource.GetType() AndAlso
                       info.ResourceNumber = resource.Index + 1
            End Function)
        If deviceResourceInfo IsNot Nothing Then
            m_ResourcesToDelete.Add(deviceResourceInfo)
        End If
    End Sub

    ''' <summary>
    ''' Analyzes the project code.
    ''' </summary>
    Public Sub AnalyzeProgramCode() Implements Common.Synchronization.IConfigurationWriteAnalyzer.AnalyzeProgramCode
        m_ProgramEntriesToUpdate.Clear()

        ProcessCompilation()
    End Sub

    ''' <summary>
    ''' Analyses the project program file for synchronization.
    ''' </summary>
    Private Sub ProcessCompilation()
        ' Do the compilation only if programs needs to be synchronized.
        If IncludeCompilationOutput AndAlso CompilationOutput Is Nothing Then
            m_Logger.Trace("Performing compilation of the project...")
            ' Compile the code.
            Dim compiler As IPProjectCodeCompiler = CreateCompiler()
            compiler.CompileProject(Project)
            m_CompilationOutput = compiler.Output
        End If

        If IncludeCompilationOutput AndAlso CompilationOutput.CompilationSucceeded Then
            m_Logger.Trace($"Including compiled code of {CompilationOutput.TotalCodeSize} bytes with the list of files to send.")
            ' This object and the program output below both use ProgramObjectInstanceId.
            Dim sgProgramGo = New GfxBinaryStackBasedProgram(ProgramObjectInstanceId, Platform, Project, CompilationOutput)
            ' The date, user and machine are stamped at analysis time. These entries are not CRC
            ' compared and are always sent when included.
            sgProgramGo.ProgramInformation.CompilationDate = DateTime.Now
            sgProgramGo.ProgramInformation.CompilationUser = Environment.UserName
            sgProgramGo.ProgramInformation.CompilationComputerName = Environment.MachineName

            Dim programOutput As New IPProgramOutput(ProgramObjectInstanceId, Platform, CompilationOutput)

            ' Send program output.
            m_ProgramEntriesToUpdate.AddRange(sgProgramGo.ProvideDeviceFileEntriesToWrite())
            m_ProgramEntriesToUpdate.AddRange(programOutput.ProvideDeviceFileEntriesToWrite())

        ElseIf IncludeCompilationOutput AndAlso CompilationOutput IsNot Nothing Then
            ' A failed compilation stops the download. The exception carries the output for
            ' reporting errors.
            Throw New CompilationException("Some errors occurred during compilation.", CompilationOutput)
        End If
    End Sub

    ''' <summary>
    ''' Creates an instance of the compiler setup for a MSE
    ''' download process.
    ''' </summary>
    ''' <returns>An instance of a MSE project code compiler.</returns>
    Private Function CreateCompiler() As IPProjectCodeCompiler
        Dim compiler As IPProjectCodeCompiler = DirectCast(Platform.CreateCompiler(), IPProjectCodeCompiler)

        ' Each IP platform extension can configure the compiler before CompileProject runs.
        For Each ipExtension As IPPlatformExtension In Platform.GetPlatformExtensions().OfType(Of IPPlatformExtension)()
            ipExtension.OnConfigurationAnalyserCompilerCreated(Me, compiler)
        Next

        Return compiler
    End Function

#End Region

End Class
End Namespace
