#Region "Imports"

Imports System.Diagnostics
Imports System.Net
Imports System.Security.Cryptography
Imports System.Threading
Imports Braretix.Gpl.Model.Compilation.IP2
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Enumerations
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Shared.Json
Imports Braretix.Shared.Tools
Imports Newtonsoft.Json.Linq
Imports RestSharp

#End Region

#Region "Namespace(s)"

Namespace Platforms.IP2

#End Region

    ''' <summary>
    ''' Interacts with the program of an IP2 platform.
    ''' </summary>
    <ResourceConfigurationInfo("Program")>
    Public Class IP2Program
        Implements IIP2ConfigurationRequestProvider, IComponentFormatParameterProvider

#Region "Constants"

        Public Const DefaultProgramId As Integer = 1

        ''' <summary>
        ''' Stores the default wait interval of the program state.
        ''' </summary>
        Private Const DefaultProgramStateEvaluationInterval As Integer = 500

        ''' <summary>
        ''' Stores the default wait timeout of the program state.
        ''' </summary>
        Private Const DefaultProgramStateWaitTimeout As Integer = 10000

#End Region

#Region "Fields"

        ''' <summary>
        ''' Stores the platform that this program info is attached to.
        ''' </summary>
        Private m_Platform As IP2Platform

        ''' <summary>
        ''' Stores the project of the program.
        ''' </summary>
        Private m_Project As Project

        ''' <summary>
        ''' Stores the program instance Id used to interact with this program.
        ''' </summary>
        Private m_ProgramInstanceId As Integer

        ''' <summary>
        ''' Stores the output of the compilation of the program.
        ''' </summary>
        Private m_CompilationOutput As IP2Output

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the platform that this program object info is attached to.
        ''' </summary>
        Public ReadOnly Property Platform As IP2Platform
            Get
                Return m_Platform
            End Get
        End Property

        ''' <summary>
        ''' Gets the project of the program.
        ''' </summary>
        Public ReadOnly Property Project As Project
            Get
                Return m_Project
            End Get
        End Property

        ''' <summary>
        ''' Gets the program instance Id used to interact with this program.
        ''' </summary>
        ''' <remarks>This property returns the value that was provided to the constructor of this class.</remarks>
        Public ReadOnly Property ProgramInstanceId As Integer
            Get
                Return m_ProgramInstanceId
            End Get
        End Property

        ''' <summary>
        ''' Gets the name to use for accessing the program in configuration files such as: '/conf/MainProgram'.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                ' The same name is written as "name" in the JSON body sent to the device.
                Return "MainProgram"
            End Get
        End Property

        ''' <summary>
        ''' Gets the output of the compilation of the program.
        ''' </summary>
        Public ReadOnly Property CompilationOutput As IP2Output
            Get
                Return m_CompilationOutput
            End Get
        End Property

#End Region

#Region "IComponentFormatParameterProvider interface"

        ''' <summary>
        ''' Gets a collection that maps named format parameters to actual format values.
        ''' </summary>
        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                ' The dictionary is rebuilt on every read. The single "id" entry carries the
                ' instance id as text; for example, instance 1 gives "1".
                Return GetComponentFormatParameters()
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a new <see cref="IP2Program"/> instance.
        ''' </summary>
        ''' <param name="programInstanceId">The program instance Id to uniquely identify the program of the IP2.</param>
        ''' <param name="platform">The platform to create the <see cref="IP2Program"/> instance with.</param>
        Public Sub New(programInstanceId As Integer, platform As IP2Platform)
            ' With no project and no compilation output, ToJson leaves out the binary, hash and
            ' project nodes, and ComputeByteCodeHash throws.
            Me.New(programInstanceId, platform, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Creates a new <see cref="IP2Program"/> instance.
        ''' </summary>
        ''' <param name="programInstanceId">The program instance Id to uniquely identify the program of the IP2.</param>
        ''' <param name="platform">The platform to create the <see cref="IP2Program"/> instance with.</param>
        Public Sub New(programInstanceId As Integer, platform As IP2Platform, project As Project, compilationOutput As IP2Output)
            m_Platform = platform
            m_Project = project
            m_ProgramInstanceId = programInstanceId
            m_CompilationOutput = compilationOutput
        End Sub

#End Region

#Region "IIP2ConfigurationRequestProvider interface"

        ''' <summary>
        ''' Provides a set of <see cref="IP2ConfigurationRequest"/> instances to write this configuration resource to the device.
        ''' </summary>
        ''' <returns>The set of <see cref="IP2ConfigurationRequest"/> instance for this configuration resource or Nothing if it cannot be written to the device.</returns>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideWriteRequests
            ' The "Write" definition is looked up by name on the platform. Only POST is accepted;
            ' any other method throws before a request is built.
            Dim programComponent = DeviceRestComponent.GetComponentRequestFromObject(m_Platform, Me, "Write")
            If programComponent Is Nothing Then
                Throw New InvalidOperationException("Expecting definition of program write request")
            End If

            If programComponent.Method <> Method.POST Then
                Throw New InvalidOperationException($"HTTP {programComponent.Method.ToString()} method cannot be used to write program configuration to device.")
            End If

            ' Set the body of the request
            Dim creationInfo = programComponent.GetCreationInfo(Me)
            ' The body is built when the requests are provided, so the user and machine name are
            ' those of the process at that moment.
            creationInfo.Body = New SimpleBodyCreationInfo(ToJson(), BodyType.JsonString)

            ' Create the request.
            Dim context = New IP2ProgramConfigurationContext(Me)
            Return New List(Of IP2ConfigurationRequest) From {
                New IP2ConfigurationRequest(creationInfo, context)
            }
        End Function

        ''' <summary>
        ''' Provides a set of <see cref="IP2ConfigurationRequest"/> instances to read this configuration resource from the device.
        ''' </summary>
        ''' <returns>The set of <see cref="IP2ConfigurationRequest"/> instance for this configuration resource or Nothing if it cannot be read from the device.</returns>
        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideReadRequests
            Dim programComponent = DeviceRestComponent.GetComponentRequestFromObject(m_Platform, Me, "Read")
            If programComponent Is Nothing Then
                Throw New InvalidOperationException("Expecting definition of program read request")
            End If

            If programComponent.Method <> Method.GET Then
                Throw New InvalidOperationException($"HTTP {programComponent.Method} method cannot be used to read program configuration from device.")
            End If

            ' Set the body of the request
            Dim creationInfo = programComponent.GetCreationInfo(Me)
            ' Reads send no body.
            creationInfo.Body = New SimpleBodyCreationInfo(Nothing, BodyType.NotDefined)

            ' Create the request.
            Dim context = New IP2ProgramConfigurationContext(Me)
            Return New List(Of IP2ConfigurationRequest) From {
                New IP2ConfigurationRequest(creationInfo, context)
            }
        End Function

        ''' <summary>
        ''' Provides a set of <see cref="IP2ConfigurationRequest"/> instances to delete this configuration resource from the device.
        ''' </summary>
        ''' <returns>The set of <see cref="IP2ConfigurationRequest"/> instance for this configuration resource or Nothing if it cannot be deleted from the device.</returns>
        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideDeleteRequests
            ' Returns an empty list, not Nothing, so the program is never deleted through this
            ' provider.
            Return New List(Of IP2ConfigurationRequest)()
        End Function

        ''' <summary>
        ''' Gets a collection mapping named format parameters to actual values.
        ''' </summary>
        ''' <returns>The computed collection mapping named format parameters to actual values defined for this program.</returns>
        Private Function GetComponentFormatParameters() As Dictionary(Of String, ComponentFormatParameter)
            ' Index the format parameters of the program resource.
            Return New Dictionary(Of String, ComponentFormatParameter) From {
                {"id", New ComponentFormatParameter(CStr(ProgramInstanceId))}
            }
        End Function

#End Region

#Region "JSON serialization"

        ''' <summary>
        ''' Serializes this object to JSON.
        ''' </summary>
        ''' <exception cref="JsonSerializationException">The serialization failed.</exception>
        Protected Overridable Function ToJson() As String
            Dim container = New JObject()

            ' The key is written as text, for example "1", not as a JSON number.
            JsonTools.WriteElementValueFromPath(container, "key", ProgramInstanceId.ToString())
            JsonTools.WriteElementValueFromPath(container, "name", Name)

            Dim senderNode = JsonTools.CreatePropertyFromPath(container, "sent-by")
            ' These are the same fields that IP2ProgramCompilationInfo reads back from "sent-by".
            JsonTools.WriteElementValueFromPath(senderNode, "computer-user", Environment.UserName)
            JsonTools.WriteElementValueFromPath(senderNode, "computer-name", Environment.MachineName)

            If CompilationOutput IsNot Nothing Then
                ' The hash is written only together with the binary. It is the SHA-256 of the same
                ' bytes, and its text form must stay readable by ConvertStringToByteArray in
                ' ReadDeviceByteCodeHash.
                JsonTools.WriteElementValueFromPath(container, "binary", Convert.ToBase64String(CompilationOutput.ByteCode))
                JsonTools.WriteElementValueFromPath(container, "binary-hash", ArrayTools.ConvertByteArrayToString(ComputeByteCodeHash()))
            End If

            If Project IsNot Nothing Then
                Dim projectNode = JsonTools.CreatePropertyFromPath(container, "project")
                JsonTools.WriteElementValueFromPath(projectNode, "name", Project.Name)
                JsonTools.WriteElementValueFromPath(projectNode, "identifier", Project.Identifier)
                ' A missing version is sent as an empty string. Name and identifier are sent as
                ' they are.
                JsonTools.WriteElementValueFromPath(projectNode, "version", If(Project.Version, String.Empty))
            End If

            Return container.ToString()
        End Function

#End Region

#Region "Methods"

        ''' <summary>
        ''' Downloads the byte code of the program.
        ''' </summary>
        ''' <returns>The byte code of the program.</returns>
        ''' <exception cref="Braretix.Network.Data.Rest.Requests.RestRequestException">The request failed.</exception>
        Public Function DownloadByteCode() As Byte()
            Dim result = SendProgramBodylessRestRequest("Download")
            ' Only the base64 "binary" field is decoded; the other fields of the response are
            ' ignored.
            Return Convert.FromBase64String(CType(JObject.Parse(result.Content), JToken).SelectToken("binary").ToString())
        End Function

        ''' <summary>
        ''' Computes the byte code hash of the program.
        ''' </summary>
        ''' <returns>The byte code hash of the program.</returns>
        ''' <exception cref="InvalidOperationException">No byte code as been assigned to the program.</exception>
        ''' <remarks>This operation computes the SHA256 hash.</remarks>
        Public Function ComputeByteCodeHash() As Byte()
            If CompilationOutput Is Nothing Then
                Throw New InvalidOperationException("The program doesn't have a byte code to compute the hash from.")
            End If

            ' SHA-256 always yields 32 bytes, the length a device hash must have to match.
            Using hr = SHA256.Create()
                Return hr.ComputeHash(CompilationOutput.ByteCode)
            End Using
        End Function

        ''' <summary>
        ''' Reads the byte code hash of the program from the device.
        ''' </summary>
        ''' <returns>An array containing the byte code hash of the program.</returns>
        ''' <exception cref="Braretix.Network.Data.Rest.Requests.RestRequestException">The request failed.</exception>
        Public Function ReadDeviceByteCodeHash() As Byte()
            Try
                Dim result = SendProgramBodylessRestRequest("Read")

                ' Passing True makes a missing "binary-hash" throw a JsonException instead of
                ' returning Nothing.
                Return ArrayTools.ConvertStringToByteArray(CType(JObject.Parse(result.Content), JToken).SelectToken("binary-hash", True).ToString())
            Catch ex As RestRequestException When ex.Response.StatusCode = HttpStatusCode.NotFound
                ' Not Found gives an empty array, which never equals a 32-byte hash. Other request
                ' failures propagate.
                Return New Byte() {}
            End Try
        End Function

        ''' <summary>
        ''' Reads the name of the project used to generate the program on the device.
        ''' </summary>
        ''' <returns>The name of the project.</returns>
        Public Function ReadDeviceProjectIdentifier() As String
            Try
                Dim result = SendProgramBodylessRestRequest("Read")
                ' A response without "project.identifier" throws. Only Not Found yields Nothing.
                Return CType(JObject.Parse(result.Content), JToken).SelectToken("project.identifier", True).ToString()
            Catch ex As RestRequestException When ex.Response.StatusCode = HttpStatusCode.NotFound
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Stops the main program on the device.
        ''' </summary>
        ''' <exception cref="Braretix.Network.Data.Rest.Requests.RestRequestException">The request to stop the program failed.</exception>
        ''' <exception cref="IP2ProgramStateException">The program did not reach the expected state in time.</exception>
        Public Sub [Stop]()
            ' A completed request does not mean the state is reached, so each command polls
            ' afterwards.
            SendProgramBodylessRestRequest("Stop")
            WaitForProgramState(IP2ProgramState.Stopped)
        End Sub

        ''' <summary>
        ''' Runs the main program on the device.
        ''' </summary>
        ''' <exception cref="Braretix.Network.Data.Rest.Requests.RestRequestException">The request to run the program failed.</exception>
        ''' <exception cref="IP2ProgramStateException">The program did not reach the expected state in time.</exception>
        Public Sub Run()
            SendProgramBodylessRestRequest("Run")
            WaitForProgramState(IP2ProgramState.Running)
        End Sub

        ''' <summary>
        ''' Pauses the main program on the device.
        ''' </summary>
        ''' <exception cref="Braretix.Network.Data.Rest.Requests.RestRequestException">The request to pause the program failed.</exception>
        ''' <exception cref="IP2ProgramStateException">The program did not reach the expected state in time.</exception>
        Public Sub Pause()
            SendProgramBodylessRestRequest("Pause")
            WaitForProgramState(IP2ProgramState.Paused)
        End Sub

        ''' <summary>
        ''' Restarts the main program on the device.
        ''' </summary>
        ''' <exception cref="Braretix.Network.Data.Rest.Requests.RestRequestException">The request to restart the program failed.</exception>
        ''' <exception cref="IP2ProgramStateException">The program did not reach the expected state in time.</exception>
        Public Sub Restart()
            SendProgramBodylessRestRequest("Restart")
            ' A restart is complete once the program is Running again. A Stopped state seen in
            ' between does not end the wait.
            WaitForProgramState(IP2ProgramState.Running)
        End Sub

        ''' <summary>
        ''' Gets the current state of the main program on the device.
        ''' </summary>
        ''' <returns>The current state or <see cref="IP2ProgramState.Unknown"/> if an error was encountered when retrieving the state of the program from the device (for instance, when the device is being connected, not yet fully online).</returns>
        Public Function GetProgramState() As IP2ProgramState
            ' The last error is read but discarded here.
            Dim [error] As String = Nothing

            Return GetProgramStateAndLastError([error])
        End Function

        ''' <summary>
        ''' Gets the current state of the main program on the device.
        ''' </summary>
        ''' <param name="lastError">The last error encountered by the program returned by reference.</param>
        ''' <returns>The current state or <see cref="IP2ProgramState.Unknown"/> if an error was encountered when retrieving the state of the program from the device (for instance, when the device is being connected, not yet fully online).</returns>
        Public Function GetProgramStateAndLastError(ByRef lastError As String) As IP2ProgramState
            ' In: value="{\"state\":\"Running\",\"active-threads\":2,\"mainProgramStatistics\":{\"dispatcherCPUUsage\":0.7,\"dispatcherPeakCPU\":2.445,\"dispatcherPeakDuration\":4.166,\"dispatcherStartTime\":1382987936,\"lastDispatcherStartTime\":1384554663,\"memoryUsage\":0.0,\"lastMemoryUsage\":760320.0,\"numberOfDispatcherEntries\":30218,\"frameworkCPUUsage\":0.5,\"frameworkPeakCPU\":1.992,\"frameworkPeakDuration\":4.079,\"frameworkStartTime\":1382987936,\"lastFrameworkStartTime\":1384551672,\"numberOfFrameworkEntries\":11091,\"bacnetCPUUsage\":2.9,\"bacnetPeakCPU\":11.5,\"bacnetPeakDuration\":5.929,\"bacnetStartTime\":1382987936,\"lastBacnetStartTime\":1384551682,\"numberOfBacnetEntries\":30531}}" type="string"
            ' In:  value="{\"state\":\"Paused\",\"active-threads\":0,\"mainProgramStatistics\":{\"dispatcherCPUUsage\":0.8,\"dispatcherPeakCPU\":2.5,\"dispatcherPeakDuration\":4.258,\"dispatcherStartTime\":1382987936,\"lastDispatcherStartTime\":1384566982,\"memoryUsage\":0.0,\"lastMemoryUsage\":760320.0,\"numberOfDispatcherEntries\":446,\"frameworkCPUUsage\":1.1,\"frameworkPeakCPU\":2.301,\"frameworkPeakDuration\":4.286,\"frameworkStartTime\":1382987936,\"lastFrameworkStartTime\":1384560991,\"numberOfFrameworkEntries\":363,\"bacnetCPUUsage\":16.4,\"bacnetPeakCPU\":41.0,\"bacnetPeakDuration\":8.975,\"bacnetStartTime\":1382987936,\"lastBacnetStartTime\":1384566982,\"numberOfBacnetEntries\":447}}" type="string"

            Dim state = IP2ProgramState.Unknown

            ' Every exception is swallowed, including the offline InvalidOperationException and
            ' JSON parse errors, so callers see Unknown and an unchanged lastError.
            Try
                Dim result = SendProgramBodylessRestRequest("Read")

                Dim jsonResource = JObject.Parse(result.Content)
                Dim jsonLastError = CType(jsonResource, JToken).SelectToken("last-error")?.ToString()
                Dim jsonState = CType(jsonResource, JToken).SelectToken("state")?.ToString()

                ' This overwrites the caller's value on every parsed response, with Nothing when
                ' "last-error" is absent.
                lastError = jsonLastError

                ' The parse is case-sensitive and also accepts numeric text. On failure TryParse
                ' sets state to the enum's zero value, which replaces Unknown unless Unknown is
                ' that value.
                [Enum].TryParse(jsonState, state)
            Catch ex As Exception
                ' [!] Handle errors of GET requests when the program is not deployed on the device.
            End Try

            Return state
        End Function

        ''' <summary>
        ''' Waits for the program to be in a specific state.
        ''' </summary>
        ''' <param name="state">The state to check.</param>
        Private Sub WaitForProgramState(state As IP2ProgramState)
            ' Polls every 500 ms for up to 10 s, which is about 20 reads plus request time.
            WaitForProgramState(state, TimeSpan.FromMilliseconds(DefaultProgramStateEvaluationInterval), TimeSpan.FromMilliseconds(DefaultProgramStateWaitTimeout))
        End Sub

        ''' <summary>
        ''' Waits for the program to be in a specific state.
        ''' </summary>
        ''' <param name="state">The state to check.</param>
        ''' <param name="interval">The evaluation interval.</param>
        ''' <param name="timeout">The maximum evaluation interval to wait for the state.</param>
        Private Sub WaitForProgramState(state As IP2ProgramState, interval As TimeSpan, timeout As TimeSpan)
            ' Starts a stop watch to wait for the state to be reached.
            Dim actualState As IP2ProgramState
            Dim stopWatch As New Stopwatch()
            stopWatch.Start()

            Dim firstIteration = True
            Dim lastError As String = Nothing
            While True
                ' The first pass always sleeps and then reads, so the state is never read right
                ' after the command, and at least one read happens even with a zero timeout. This
                ' also sets actualState and lastError before the exception below.
                If firstIteration OrElse stopWatch.Elapsed < timeout Then
                    Thread.Sleep(interval)
                End If

                ' The last sleep can overrun the timeout by up to one interval. The loop then
                ' exits without a further read, so the reported state is the one from the previous
                ' poll.
                If Not firstIteration AndAlso stopWatch.Elapsed >= timeout Then
                    Exit While
                End If

                actualState = GetProgramStateAndLastError(lastError)
                If actualState = state Then
                    Exit Sub
                End If

                firstIteration = False
            End While

            stopWatch.Stop()

            Dim details As String = FormatProgramStateDetails(actualState, lastError)
            ' Example with the defaults: "The program failed to reach the 'Running' state within
            ' the expected delay of 10s. [ProgramState=Paused]".
            Throw New IP2ProgramStateException(Me, state, $"The program failed to reach the '{state}' state within the expected delay of {timeout.TotalSeconds}s. {details}")
        End Sub

        ''' <summary>
        ''' Formats details about a program state for a fault message.
        ''' </summary>
        ''' <param name="state">The <see cref="IP2ProgramState"/> value to format.</param>
        ''' <param name="lastError">The last error to ensure that it is outputed.</param>
        ''' <returns>The formatted details of the <paramref name="state"/>.</returns>
        Public Function FormatProgramStateDetails(state As IP2ProgramState, lastError As String) As String
            Dim detailsBuilder = New System.Text.StringBuilder()
            detailsBuilder.Append("[")
            detailsBuilder.Append($"ProgramState={state}")
            ' An empty or Nothing error is left out, giving "[ProgramState=Stopped]" instead of
            ' "[ProgramState=Stopped, LastError=...]".
            If Not String.IsNullOrEmpty(lastError) Then
                detailsBuilder.Append(", ")
                detailsBuilder.Append($"LastError={lastError}")
            End If
            detailsBuilder.Append("]")

            Return detailsBuilder.ToString()
        End Function

        ''' <summary>
        ''' Starts debugging of the main program of the device and the breakpoint server.
        ''' </summary>
        ''' <exception cref="Braretix.Network.Data.Rest.Requests.RestRequestException">The request to start debugging failed, possibly because the program has no associated debug data.</exception>
        Public Sub StartDebugging()
            ' Unlike the state commands, debugging commands do not wait for any state.
            SendProgramBodylessRestRequest("StartDebug")
        End Sub

        ''' <summary>
        ''' Stops debugging of the main program of the device and the breakpoint server.
        ''' </summary>
        ''' <exception cref="Braretix.Network.Data.Rest.Requests.RestRequestException">The request to stop debugging failed.</exception>
        Public Sub StopDebuging()
            SendProgramBodylessRestRequest("StopDebug")
        End Sub

        ''' <summary>
        ''' Gets the debug data associated with the program.
        ''' </summary>
        ''' <returns>The array of byte containing the debug data.</returns>
        ''' <exception cref="Braretix.Network.Data.Rest.Requests.RestRequestException">A request failed.</exception>
        Public Function GetDebugData() As Byte()
            ' Returns the raw response bytes without any JSON parsing.
            Return SendProgramBodylessRestRequest("DebugData").RawBytes
        End Function

        ''' <summary>
        ''' Sends a program REST request that doesn't have a body and returns the result.
        ''' </summary>
        ''' <param name="requestName">The name of the request to send.</param>
        ''' <returns>The response or Nothing the REST request has no response.</returns>
        ''' <exception cref="Braretix.Network.Data.Rest.Requests.RestRequestException">The request failed.</exception>
        Private Function SendProgramBodylessRestRequest(requestName As String) As IRestResponse
            ' This InvalidOperationException is not a RestRequestException, so the Not Found
            ' handlers in the read methods do not catch it.
            If Not Platform.DeviceIsOnline Then
                Throw New InvalidOperationException("Cannot interact with the program of an offline device")
            End If

            ' Gets the definition of the state component.
            Dim componentData = DeviceRestComponent.GetComponentRequestFromObject(m_Platform, Me, requestName)
            ' Each name used in this class (Read, Write, Download, Stop, Run, Pause, Restart,
            ' StartDebug, StopDebug, DebugData) must have a definition on the platform.
            If componentData Is Nothing Then
                Throw New InvalidOperationException($"Expecting definition of program {requestName} request")
            End If

            ' Create a request and the creation information.
            Dim request = GenericRequestFactory.CreateRequest(componentData.GetCreationInfo(Me))

            ' Send the request and return the result if any.
            Return Platform.Device.GetService(Of IRestCommunicationService)().SendRequest(request)
        End Function

        ''' <summary>
        ''' Gets the compilation information of a program on the device.
        ''' </summary>
        ''' <returns>The compilation information.</returns>
        Public Function GetCompilationInformation() As IP2ProgramCompilationInfo
            ' Send the request to the device.
            Dim result = SendProgramBodylessRestRequest("Read")

            ' Create the object based on the result.
            Return New IP2ProgramCompilationInfo(JObject.Parse(result.Content))
        End Function

#End Region

    End Class

End Namespace
