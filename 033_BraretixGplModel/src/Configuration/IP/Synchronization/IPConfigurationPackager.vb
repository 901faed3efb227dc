Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Platforms.IP

Namespace Configuration.IP.Synchronization
    Public Class IPConfigurationPackager

#Region "Constants"

        ''' <summary>
        ''' Both the program object and its output entries are built with this same instance id, 1.
        ''' </summary>
        Private Const ProgramObjectInstanceId As Integer = 1

#End Region

#Region "Attributes"

        Private m_Platform As Platforms.IP.IPPlatform
        Private m_Project As Project
        ''' <summary>
        ''' Defaults to True. Setting it to False skips compilation completely, so the package holds
        ''' only configuration, data store and project file entries.
        ''' </summary>
        Private m_IncludeCompilationOutput As Boolean = True

#End Region

#Region "Constructor and others"

        Public Sub New(ByVal platform As Platforms.IP.IPPlatform, ByVal project As Project)
            m_Platform = platform
            m_Project = project
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Platform As Platforms.IP.IPPlatform
            Get
                Return m_Platform
            End Get
        End Property

        Public ReadOnly Property Project As Project
            Get
                Return m_Project
            End Get
        End Property

        Public Property IncludeCompilationOutput As Boolean
            Get
                Return m_IncludeCompilationOutput
            End Get
            Set(value As Boolean)
                m_IncludeCompilationOutput = value
            End Set
        End Property

#End Region


        Public Function BuildPackage(ByVal projectFilename As String) As Byte()
            Dim entriesToPackage As List(Of IDeviceFileEntry) = New List(Of IDeviceFileEntry)
            ProcessCompilation(entriesToPackage)

            'Get entries from project (configuration) using dependency injection (elements having IPDeviceFileEntryProvider)
            For Each resource As IPResource In Project.ResourceManager.GetResources(Of IPResource)(True)
                ' DirectCast throws InvalidCastException for any IP resource that does not
                ' implement IDeviceFileEntryProvider.
                entriesToPackage.AddRange(DirectCast(resource, IDeviceFileEntryProvider).ProvideDeviceFileEntriesToWrite)
            Next

            'Add data store (network info, trends info, etc)
            ProcessControllerSpecificDataStore(entriesToPackage)

            'Add project file
            If Not String.IsNullOrEmpty(projectFilename) Then
                ' FileMode.Open requires the file to exist and throws otherwise. A Nothing or
                ' empty filename skips this entry entirely.
                Dim projectStream As IO.FileStream = New IO.FileStream(projectFilename, IO.FileMode.Open)
                entriesToPackage.Add(New DeviceFileEntry(Platform.GetProjectDeviceFilePath, projectStream))
            End If

            ' Entries are handed over in the order they were added: compilation, resources, data
            ' store, project file.
            Return IPDeviceFileEntryWriter.CompressEntries(entriesToPackage)
        End Function

        Public Sub BuildPackage(ByVal projectFilename As String, ByVal outputFilename As String)
            ' File.WriteAllBytes creates the output file or overwrites an existing one.
            IO.File.WriteAllBytes(outputFilename, BuildPackage(projectFilename))
        End Sub

        Private Sub ProcessCompilation(ByVal entriesToPackage As List(Of IDeviceFileEntry))
            If IncludeCompilationOutput Then
                Dim compiler As IPProjectCodeCompiler = CType(Platform.CreateCompiler, IPProjectCodeCompiler)
                compiler.CompileProject(Project)

                If compiler.Output.CompilationSucceeded Then
                    Dim eventProgram As GfxBinaryStackBasedProgram = New GfxBinaryStackBasedProgram(ProgramObjectInstanceId, Platform, Project, compiler.Output)
                    ' Stamps the build time, Windows user and machine name into the program, so
                    ' two builds of the same project do not give identical packages.
                    eventProgram.ProgramInformation.CompilationDate = Date.Now
                    eventProgram.ProgramInformation.CompilationUser = Environment.UserName
                    eventProgram.ProgramInformation.CompilationComputerName = Environment.MachineName

                    Dim programOutput As IPProgramOutput = New IPProgramOutput(ProgramObjectInstanceId, Platform, compiler.Output)
                    entriesToPackage.AddRange(eventProgram.ProvideDeviceFileEntriesToWrite)
                    entriesToPackage.AddRange(programOutput.ProvideDeviceFileEntriesToWrite)
                Else
                    ' The compiler output travels with the exception, so callers can inspect the
                    ' individual errors.
                    Throw New CompilationException("Some errors occured during compilation.", compiler.Output)
                End If
            End If
        End Sub

        Private Sub ProcessControllerSpecificDataStore(ByVal entriesToPackage As List(Of IDeviceFileEntry))
            If IPControllerSpecificDataStoreReadWriteHelper.IsControllerSpecificDataStoreSupported(Platform) Then
                Dim dataStore As IPControllerSpecificDataStore = New IPControllerSpecificDataStore(Project.Identifier)
                IPControllerSpecificDataHelper.GatherProjectControllerSpecificData(Project, dataStore)

                Dim writer As IPControllerSpecificDataStoreWriter = New IPControllerSpecificDataStoreWriter(dataStore)
                ' The store is serialised to an XML string and encoded as UTF-8 bytes, which the
                ' entry then carries as an in-memory stream.
                Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(writer.ToXml)
                Dim stream As IO.MemoryStream = New IO.MemoryStream
                stream.Write(bytes, 0, bytes.Length)

                ' The file name inside the package comes from the platform, matching the support
                ' check above.
                entriesToPackage.Add(New DeviceFileEntry(IPControllerSpecificDataStoreReadWriteHelper.GetDataStoreFilename(Platform), stream))
            End If
        End Sub

    End Class
End Namespace
