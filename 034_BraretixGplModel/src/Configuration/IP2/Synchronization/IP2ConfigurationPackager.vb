Imports System.Collections.Generic
Imports System.Text
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.IP2
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Network.Data.Rest.Requests

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Helper class responsible for configuration package creation.
    ''' </summary>
    Public Class IP2ConfigurationPackager
        ''' <summary>
        ''' A file name is inserted between this endpoint and GfxFileApiParameters to form the
        ''' upload URL.
        ''' </summary>
        Public Const GfxFileApiEndpoint As String = "services/gfx/files/"
        Public Const GfxFileApiParameters As String = "?content=media&overwrite=true"

        Private _Platform As IP2Platform
        Private _Project As Project


#Region "Public properties"

        ''' <summary>
        ''' Gets the connected controller platform.
        ''' </summary>
        Public ReadOnly Property Platform As IP2Platform
            Get
                Return _Platform
            End Get
        End Property

        ''' <summary>
        ''' Gets the project associated with the controller platform.
        ''' </summary>
        Public ReadOnly Property Project As Project
            Get
                Return _Project
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating if the compilation output must be included in the package or not.
        ''' </summary>
        Public Property IncludeCompilationOutput As Boolean = True

#End Region


#Region "Default constructor"

        ''' <summary>
        ''' Creates a new configuration data packager.
        ''' </summary>
        ''' <param name="platform">The connected platform to package data for.</param>
        ''' <param name="project">The project associated to the platform to package.</param>
        Public Sub New(ByVal platform As IP2Platform, ByVal project As Project)
            _Platform = platform
            _Project = project
        End Sub

#End Region


#Region "Helpers"

        ''' <summary>
        ''' Process the data of the project.
        ''' </summary>
        ''' <param name="requestsToPackage">The list that serves as a receptacle for the requests to package.</param>
        Private Sub GatherRequestsToPackage(ByVal requestsToPackage As List(Of IP2ConfigurationRequest))
            ' Process compilation.
            ProcessCompilation(requestsToPackage)

            ' Process resources.
            ProcessResources(requestsToPackage)

            ' Process controller-specific data.
            ProcessControllerSpecificDataStore(requestsToPackage)

            ' Process measurement system.
            ProcessMeasurementSystem(requestsToPackage)
        End Sub

        ''' <summary>
        ''' Uses the specified additional requests to build a valid configuration package.
        ''' </summary>
        ''' <param name="extraRequests">The extra requests.</param>
        ''' <returns>An array of bytes containing the configuration data package.</returns>
        Public Function BuildPackage(ByVal extraRequests As List(Of IP2ConfigurationRequest)) As Byte()
            Dim requestsToPack As New List(Of IP2ConfigurationRequest)

            ' Process the data of the project.
            GatherRequestsToPackage(requestsToPack)

            ' Are there any extra requests
            If extraRequests IsNot Nothing AndAlso extraRequests.Count > 0 Then
                requestsToPack.AddRange(extraRequests)
            End If

            ' Package the project data.
            Dim packager As New IP2BatchConfigurationRequestPackager(Platform)

            Return packager.PackageRequestsToArchive(requestsToPack)
        End Function

        ''' <summary>
        ''' Builds a valid configuration package.
        ''' </summary>
        ''' <returns>An array of bytes containing the configuration data package.</returns>
        ''' <exception cref="CompilationException">If compilation failed with critical errors.</exception>
        Public Function BuildPackage() As Byte()
            Return BuildPackage(Nothing)
        End Function

        ''' <summary>
        ''' Gets the batch entries info for the project.
        ''' </summary>
        ''' <param name="extraRequests">The extra requests.</param>
        ''' <returns>An array of byte containing the batch entries data.</returns>
        ''' <exception cref="CompilationException">If compilation failed with critical errors.</exception>
        Public Function GetBatchEntriesToPackage(ByVal extraRequests As List(Of IP2ConfigurationRequest)) As IEnumerable(Of BatchEntryInfo)

            Dim requestsToPack As New List(Of IP2ConfigurationRequest)

            ' Process the data of the project.
            GatherRequestsToPackage(requestsToPack)

            ' Are there any extra requests
            If extraRequests IsNot Nothing AndAlso extraRequests.Count > 0 Then
                requestsToPack.AddRange(extraRequests)
            End If

            ' Build batch entries
            Dim packager As New IP2BatchConfigurationRequestPackager(Platform)

            Return packager.PrepareRequestsForPackaging(requestsToPack)
        End Function

        ''' <summary>
        ''' Processes compilation.
        ''' </summary>
        ''' <param name="requestsToPack">The list of requests to pack.</param>
        Private Sub ProcessCompilation(ByVal requestsToPack As List(Of IP2ConfigurationRequest))
            ' When this is False, nothing is compiled, so this step can raise no
            ' CompilationException.
            If Me.IncludeCompilationOutput Then
                ' Compile the project.
                Dim compiler As IP2ProjectCodeCompiler = Me.Platform.CreateCompiler
                compiler.CompileProject(Me.Project)

                ' Can we even create some configuration data.
                If Not compiler.Output.CompilationSucceeded Then
                    ' Throwing here aborts the whole package, so no archive is built from a
                    ' partial request list.
                    Throw New CompilationException("Some errors occurred during compilation.", compiler.Output)
                Else
                    Dim program As New IP2Program(1, Me.Platform, Me.Project, compiler.Output)

                    requestsToPack.AddRange(program.ProvideWriteRequests)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Processes resources.
        ''' </summary>
        ''' <param name="requestsToPack">The list of requests to pack.</param>
        Private Sub ProcessResources(ByVal requestsToPack As List(Of IP2ConfigurationRequest))
            For Each res As IIP2Resource In Project.ResourceManager.GetResources(Of IIP2Resource)(True)
                requestsToPack.AddRange(res.ProvideWriteRequests)
            Next
        End Sub

        ''' <summary>
        ''' Processes controller-specific data.
        ''' </summary>
        ''' <param name="requestsToPack">The list of requests to pack.</param>
        Private Sub ProcessControllerSpecificDataStore(ByVal requestsToPack As List(Of IP2ConfigurationRequest))
            ' Platforms without data store support get no file request at all.
            If IPControllerSpecificDataStoreReadWriteHelper.IsControllerSpecificDataStoreSupported(Me.Platform) Then
                ' Fill the controller specific data store with all the objects having specific data.
                Dim csds As New IPControllerSpecificDataStore(Me.Project.Identifier)

                IPControllerSpecificDataHelper.GatherProjectControllerSpecificData(Me.Project, csds)

                Dim writer As New IPControllerSpecificDataStoreWriter(csds)
                ' Encoding.UTF8.GetBytes writes no byte order mark, so the file starts directly
                ' with the XML text.
                Dim data As Byte() = Encoding.UTF8.GetBytes(writer.ToXml)
                Dim filename As String = IPControllerSpecificDataStoreReadWriteHelper.GetDataStoreFilename(Me.Platform)

                ' The upload URL is the endpoint, then the file name, then the query. For example,
                ' a name "x.xml" gives "services/gfx/files/x.xml?content=media&overwrite=true".
                requestsToPack.Add(CreateIP2ConfigurationRequestWithFileEntry(GfxFileApiEndpoint & filename & GfxFileApiParameters, filename, data))
            End If
        End Sub

        ''' <summary>
        ''' Processes the measurement system.
        ''' </summary>
        ''' <param name="requestsToPack">The list of requests to pack.</param>
        Private Sub ProcessMeasurementSystem(ByVal requestsToPack As List(Of IP2ConfigurationRequest))
            ' The measurement system is always added, whether or not compilation output or
            ' controller-specific data were included.
            requestsToPack.Add(New IP2ConfigurationRequest(IP2MeasurementSystemSynchronizer.CreateMeasurementSystemWriteRequestCreationInfo(Me.Project.MeasurementSystem)))
        End Sub

        ''' <summary>
        ''' Creates an IP2 configuration request with hardcoded file entry containing the specified data.
        ''' </summary>
        ''' <param name="url">The url.</param>
        ''' <param name="filePath">The file path</param>
        ''' <param name="data">The bytes of the file.</param>
        ''' <returns>The IP2 configuration request creation info.</returns>
        Public Shared Function CreateIP2ConfigurationRequestWithFileEntry(ByVal url As String, ByVal filePath As String, ByVal data As Byte()) As IP2ConfigurationRequest
            Dim requestInfo As New Network.Data.Rest.Requests.GenericRequestCreationInfo(RestSharp.Method.POST, 2, url)

            ' Prepare the body
            Dim bodyPart As New BodyPartCreationInfo(filePath, data)

            ' The body holds a single multipart part, named by filePath, that carries the raw
            ' bytes.
            requestInfo.Body = New MultiPartBodyCreationInfo(New BodyPartCreationInfo() {bodyPart})

            Return New IP2ConfigurationRequest(requestInfo)
        End Function

#End Region
    End Class
End Namespace
