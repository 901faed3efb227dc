' Moves an IP2 resource's configuration between the device and the project, and predicts whether
' write requests would change the device. Reading sends the resource's read requests through one
' request handler, wraps each REST response as JSON, XML or binary configuration data, and tags
' each item with a context string. Writing applies the Gfx JSON data to the resource and may then
' save it. Change analysis matches each write request's body to the device data with the same
' context and passes both to an analyzer that the subclass creates. The Gfx part is found by
' comparing a request's Uri and method with signatures built from the resource's "Configuration"
' component.
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP2.Rest
Imports Braretix.Network.Data.Rest
Imports Braretix.Network.Data.Rest.Enumerations
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports RestSharp


Namespace Configuration.IP2

    ''' <summary>
    ''' Subclasses must supply the Gfx analyzer, and can override the analysis, assignment and Gfx
    ''' extraction hooks to handle requests other than Gfx.
    ''' </summary>
    Public MustInherit Class IP2ResourceConfigurationDataHandler
        Implements IIP2ConfigurationRequestAnalysisHandler


#Region "Fields and properties"

        ''' <summary>
        ''' One context key shared by data read from the device, data taken from write requests and
        ''' data built from a supplied Gfx configuration, so that project and device items can be
        ''' paired.
        ''' </summary>
        Protected Const GfxConfigurationContext As String = "Gfx"
        ''' <summary>
        ''' Lazily built request signatures, cached for the handler's lifetime because Resource
        ''' never changes after construction.
        ''' </summary>
        Private m_GfxReadRequestSignature As ResourceRequestSignature
        Private m_GfxWriteRequestSignature As ResourceRequestSignature

        ''' <summary>
        ''' When True, write requests that cannot be analyzed count as changes and get a failure
        ''' description; when False, they count as no change.
        ''' </summary>
        Public Property StrictWriteRequestChangeDetection As Boolean = False

        Public ReadOnly Property Resource As IIP2Resource

        Private ReadOnly Property GfxReadRequestSignature As ResourceRequestSignature
            Get
                ' The If coalesce builds the signature on first access only; later calls reuse the
                ' cached instance.
                Me.m_GfxReadRequestSignature = If(Me.m_GfxReadRequestSignature, New ResourceRequestSignature(Me.Resource, "Configuration", "Read"))
                Return Me.m_GfxReadRequestSignature
            End Get
        End Property

        Private ReadOnly Property GfxWriteRequestSignature As ResourceRequestSignature
            Get
                Me.m_GfxWriteRequestSignature = If(Me.m_GfxWriteRequestSignature, New ResourceRequestSignature(Me.Resource, "Configuration", "Write"))
                Return Me.m_GfxWriteRequestSignature
            End Get
        End Property

#End Region

        ''' <summary>
        ''' The resource is fixed here; every signature, read request list and assignment targets
        ''' it.
        ''' </summary>
        Public Sub New(res As IIP2Resource)
            Me.Resource = res
        End Sub

#Region "Data reading from device"

        ''' <summary>
        ''' Retrieve the resource configuration data from the device.
        ''' </summary>
        ''' <param name="platform">IP2 platform used to communicate with the device</param>
        ''' <param name="deviceGfxConfiguration">Device Gfx configuration. If null (default), the Gfx will be queried from the device.</param>
        ''' <returns>The resource configuration data read from the device</returns>
        Public Function ReadConfigurationDataFromDevice(platform As IP2Platform, Optional deviceGfxConfiguration As GfxServiceDeviceConfigurationInfo = Nothing) As IResourceConfigurationData
            ' The result is Nothing, a single data item, or a collection, depending on how many
            ' reads succeed.
            Dim result As IResourceConfigurationData
            Dim configData As New ResourceConfigurationDataCollection
            ' One request handler serves the Gfx read and every other read, so all of them go
            ' through the same platform.
            Dim reqHandler As New IP2ConfigurationRequestHandler(platform)
            ' Read requests come from the resource itself; only the first one that matches the Gfx
            ' read signature is treated as Gfx.
            Dim readRequests = Me.Resource.ProvideReadRequests

            '\\ Request Gfx if available !
            Dim gfxReadRequest = readRequests.FirstOrDefault(Function(r As IP2ConfigurationRequest) IsGfxReadRequest(r))

            ' With no Gfx read request, any supplied Gfx configuration is ignored.
            If (gfxReadRequest IsNot Nothing) Then
                ' A caller that already holds the Gfx configuration avoids a device round trip;
                ' the data is still tagged with the "Gfx" context.
                If (deviceGfxConfiguration IsNot Nothing) Then
                    '\\ Create config data from Gfx configuration !
                    configData.Data.Add(CreateConfigurationDataFromGfxConfiguration(deviceGfxConfiguration))
                Else
                    '\\ Query the Gfx configuration !
                    Try
                        ' A failed Gfx read is swallowed so the non-Gfx reads below still run, and
                        ' the result then has no Gfx item.
                        Dim gfxReadResponse = reqHandler.SendRequest(gfxReadRequest).Response
                        configData.Data.Add(CreateConfigurationDataFromReadRequestResponse(gfxReadRequest, gfxReadResponse))
                    Catch ex As Exception
                        ' Continue to look for other requests ...
                    End Try
                End If
            End If

            '\\ Collect additional config data from read requests, other than gfx
            Dim otherReadRequests = readRequests.Where(Function(r) r IsNot gfxReadRequest AndAlso TryCast(r.Context, IP2ResourceConfigurationContext)?.Resource Is Me.Resource).ToList

            ' Only the requests whose context is an IP2ResourceConfigurationContext for this exact
            ' resource are sent; the Gfx request is excluded so it is not read twice.
            For Each readRequest In otherReadRequests
                Try
                    Dim readRequestResponse = reqHandler.SendRequest(readRequest).Response
                    Dim data = CreateConfigurationDataFromReadRequestResponse(readRequest, readRequestResponse)
                    configData.Data.Add(data)
                Catch ex As Exception
                    '\\ Continue to look for other requests ...
                End Try
            Next

            ' Unwraps the collection for callers: no item gives Nothing, one item gives that item,
            ' and two or more give the whole collection, which GetConfigurationDataFromContext can
            ' later search by context.
            If (configData.Data.Count = 0) Then
                result = Nothing
            ElseIf (configData.Data.Count = 1) Then
                result = configData.Data(0)
            Else
                result = configData
            End If

            Return result
        End Function

#End Region

#Region "Data writing to device"

        ''' <summary>
        ''' By default only the Gfx part of the data is applied; overrides can apply other contexts
        ''' as well.
        ''' </summary>
        Public Overridable Sub AssignConfigurationData(data As IResourceConfigurationData, saveAfter As Boolean)
            AssignGfxConfigurationData(data, saveAfter)
        End Sub

        ''' <summary>
        ''' Data with no "Gfx" context is silently skipped, while a Gfx item of a type other than
        ''' JSON raises ArgumentException before anything is written.
        ''' </summary>
        Private Sub AssignGfxConfigurationData(data As IResourceConfigurationData, saveAfter As Boolean)
            Dim gfxData = GetGfxConfigurationData(data)

            If (gfxData IsNot Nothing) Then
                Dim actualGfxData = TryCast(gfxData, JsonResourceConfigurationData)

                If (actualGfxData Is Nothing) Then
                    Throw New ArgumentException($"Incompatible configuration data type. Expected: {GetType(JsonResourceConfigurationData).Name}, Actual: {gfxData.GetType.Name}.")
                End If

                AssignJsonConfigurationData(actualGfxData, saveAfter)
            End If
        End Sub

        Protected Sub AssignJsonConfigurationData(jsonConfiguration As JsonResourceConfigurationData, saveAfter As Boolean)
            ' Empty JSON leaves the resource untouched and skips the save, even when saveAfter is
            ' True.
            If (jsonConfiguration.IsEmpty = False) Then

                '\\ Deserialize json data to object with its setters
                ObjectJsonHelper.ReadFromJson(Me.Resource, jsonConfiguration.Data)

                '\\ Save the configured object
                If (saveAfter) Then
                    ' Requires the resource to be an AdvancedConfigurableResource, or the cast
                    ' throws after the properties have already been set.
                    DirectCast(Me.Resource, AdvancedConfigurableResource).Save()
                End If
            End If
        End Sub

#End Region

#Region "Configuration changes and write requests analysis"

        ''' <summary>
        ''' Analyze the device configuration, according to the project configuration data, to determine if
        ''' change will be generated by the provided write requests.
        ''' </summary>
        ''' <param name="writeRequests">Write requests to analyze</param>
        ''' <param name="deviceData">Device configuration data</param>
        ''' <returns>True if changes will be generated on the device, false otherwise</returns>
        Public Function WouldWriteRequestsGenerateConfigurationChanges(writeRequests As List(Of IP2ConfigurationRequest), deviceData As IResourceConfigurationData) As Dictionary(Of IP2ConfigurationRequest, Boolean) Implements IIP2ConfigurationRequestAnalysisHandler.WouldWriteRequestsGenerateConfigurationChanges
            Dim detailedInfo As ChangeInfo = Nothing
            ' Brief mode does not assign the info, so the caller's dummy variable stays Nothing
            ' and is dropped.
            Return WouldWriteRequestsGenerateConfigurationChanges(writeRequests, deviceData, ChangeDetectionMode.Brief, detailedInfo)
        End Function

        ''' <summary>
        ''' Analyze the device configuration, according to the project configuration data, to determine if
        ''' change will be generated by the provided write requests.
        ''' </summary>
        ''' <param name="writeRequests">Write requests to analyze</param>
        ''' <param name="deviceData">Device configuration data</param>
        ''' <param name="info">A summary of the differences detected on the device</param>
        ''' <returns>True if changes will be generated on the device, false otherwise</returns>
        Public Function WouldWriteRequestsGenerateConfigurationChanges(writeRequests As List(Of IP2ConfigurationRequest), deviceData As IResourceConfigurationData, ByRef info As ChangeInfo) As Dictionary(Of IP2ConfigurationRequest, Boolean) Implements IIP2ConfigurationRequestAnalysisHandler.WouldWriteRequestsGenerateConfigurationChanges
            ' Detailed mode, so the returned info describes the differences found across all
            ' requests.
            Return WouldWriteRequestsGenerateConfigurationChanges(writeRequests, deviceData, ChangeDetectionMode.Detailed, info)
        End Function

        ''' <summary>
        ''' Each write request gets its own true/false entry; info summarizes only the requests
        ''' judged to change the device.
        ''' </summary>
        Private Function WouldWriteRequestsGenerateConfigurationChanges(writeRequests As List(Of IP2ConfigurationRequest), deviceData As IResourceConfigurationData, mode As ChangeDetectionMode, ByRef info As ChangeInfo) As Dictionary(Of IP2ConfigurationRequest, Boolean)
            Dim result As New Dictionary(Of IP2ConfigurationRequest, Boolean)
            Dim infoList As New List(Of ChangeInfo)

            For Each writeRequest In writeRequests
                Dim wouldGenerateConfiguration As Boolean
                Dim requestInfo As ChangeInfo = Nothing

                Try
                    ' requestInfo starts as Nothing for each request, so a handler that leaves it
                    ' unset adds nothing to the summary.
                    wouldGenerateConfiguration = WouldWriteRequestGenerateConfigurationChanges(writeRequest, deviceData, mode, requestInfo)
                Catch ex As Exception
                    '\\ Assume that changes are made to prevent any mistakes ...
                    wouldGenerateConfiguration = True
                    ' Any exception during analysis counts as a change, so an uncertain request is
                    ' never skipped as already applied.
                    requestInfo = New ChangeInfo("Failed to evaluate differences")
                End Try

                ' Dictionary.Add throws if the same request object appears twice in writeRequests,
                ' and that exception is not caught here.
                result.Add(writeRequest, wouldGenerateConfiguration)

                ' Requests judged unchanged, or changed with no description, are left out of the
                ' summary.
                If (wouldGenerateConfiguration AndAlso requestInfo IsNot Nothing) Then
                    infoList.Add(requestInfo)
                End If
            Next

            ' For example, three changed requests with descriptions give a merged ChangeInfo
            ' titled with the first one's description; none gives the fixed "No differences found"
            ' text.
            Select Case infoList.Count
                Case 0
                    info = New ChangeInfo("No differences found")
                Case 1
                    info = infoList(0)
                Case Else
                    info = ChangeInfo.Merge(infoList(0).Description, infoList)
            End Select

            Return result
        End Function

        ''' <summary>
        ''' Dispatch point: only the Gfx write request is analyzed here; every other request goes to
        ''' HandleUnanalyzedWriteRequest, which overrides can replace.
        ''' </summary>
        Protected Overridable Function WouldWriteRequestGenerateConfigurationChanges(writeRequest As IP2ConfigurationRequest, deviceData As IResourceConfigurationData, mode As ChangeDetectionMode, ByRef info As ChangeInfo) As Boolean
            Dim wouldGenerateConfiguration As Boolean

            If (IsGfxWriteRequest(writeRequest)) Then
                wouldGenerateConfiguration = WouldGfxWriteRequestGenerateConfigurationChanges(writeRequest, deviceData, mode, info)
            Else
                wouldGenerateConfiguration = HandleUnanalyzedWriteRequest(writeRequest, info)
            End If

            Return wouldGenerateConfiguration
        End Function

        ''' <summary>
        ''' info is assigned only in strict mode; otherwise the caller's value is left unchanged.
        ''' </summary>
        Protected Overridable Function HandleUnanalyzedWriteRequest(writeRequest As IP2ConfigurationRequest, ByRef info As ChangeInfo) As Boolean

            If (Me.StrictWriteRequestChangeDetection) Then
                info = New ChangeInfo("Failed to evaluate differences")
            End If

            '\\ Because we cannot analyze the write request, will it create changes on the device if executed ?
            Return Me.StrictWriteRequestChangeDetection
        End Function

        ''' <summary>
        ''' Brief mode asks only whether a change exists and leaves info untouched; Detailed mode
        ''' also returns the analysis description through info. Other enum values throw.
        ''' </summary>
        Protected Function PerformChangeAnalysis(analyzer As IIP2ResourceConfigurationAnalyzer, projectData As IResourceConfigurationData, deviceData As IResourceConfigurationData, mode As ChangeDetectionMode, ByRef info As ChangeInfo) As Boolean
            Dim result As Boolean

            Select Case mode
                Case ChangeDetectionMode.Brief
                    '\\ Perform the analysis in one pass
                    result = analyzer.PerformBriefAnalysis(Me.Resource, projectData, deviceData).ChangeDetected
                Case ChangeDetectionMode.Detailed
                    '\\ Perform the detailed analysis
                    Dim analysis = analyzer.PerformDetailedAnalysis(Me.Resource, projectData, deviceData)

                    info = analysis.Info
                    result = analysis.ChangeDetected
                Case Else
                    Throw New InvalidOperationException($"Unsupported {NameOf(ChangeDetectionMode)} of {mode}")
            End Select

            Return result
        End Function

#Region "Gfx request analysis"

        ''' <summary>
        ''' Both sides must reduce to JSON data: the project side from the request body, the device
        ''' side from the "Gfx" context. Otherwise InvalidOperationException is thrown, which the
        ''' caller turns into a reported change.
        ''' </summary>
        Protected Function WouldGfxWriteRequestGenerateConfigurationChanges(writeRequest As IP2ConfigurationRequest,
                                                                            deviceData As IResourceConfigurationData,
                                                                            mode As ChangeDetectionMode,
                                                                            ByRef info As ChangeInfo) As Boolean
            ' A null or unsupported body yields Nothing here, which fails the type test below; the
            ' message then shows an empty actual type.
            Dim projectData As IResourceConfigurationData = GetConfigurationDataFromWriteRequest(writeRequest)

            If (Not (TypeOf (projectData) Is JsonResourceConfigurationData)) Then
                Throw New InvalidOperationException($"Incompatible project configuration data type. Expected: {NameOf(JsonResourceConfigurationData)}, Actual: {projectData?.GetType.Name}.")
            End If

            ' Narrows a device collection to its Gfx item, so the analyzer never sees data from
            ' other contexts.
            deviceData = GetGfxConfigurationData(deviceData)

            If (Not (TypeOf (deviceData) Is JsonResourceConfigurationData)) Then
                Throw New InvalidOperationException($"Incompatible device configuration data type. Expected: {NameOf(JsonResourceConfigurationData)}, Actual: {deviceData?.GetType.Name}.")
            End If

            Return PerformGfxChangeAnalysis(projectData, deviceData, mode, info)
        End Function

        Private Function PerformGfxChangeAnalysis(projectData As IResourceConfigurationData, deviceData As IResourceConfigurationData, mode As ChangeDetectionMode, ByRef info As ChangeInfo) As Boolean
            ' A fresh analyzer is created for each analysis through the MustOverride factory.
            Dim analyzer = CreateGfxAnalyzer()

            Return PerformChangeAnalysis(analyzer, projectData, deviceData, mode, info)
        End Function

        ''' <summary>
        '''     Creates a specific resource Gfx analyzer instance.
        ''' </summary>
        Protected MustOverride Function CreateGfxAnalyzer() As IP2ResourceGfxConfigurationAnalyzer

#End Region
        ''' <summary>
        ''' Overridable so a subclass can locate its Gfx data under a different rule than the "Gfx"
        ''' context.
        ''' </summary>
        Protected Overridable Function GetGfxConfigurationData(data As IResourceConfigurationData) As IResourceConfigurationData
            Return GetConfigurationDataFromContext(data, GfxConfigurationContext)
        End Function

        ''' <summary>
        ''' Try pattern: returns False and sets res to Nothing when the context is of neither known
        ''' type or does not hold an IIP2Resource.
        ''' </summary>
        Private Function TryGetResourceFromRequestContext(request As IP2ConfigurationRequest, ByRef res As IIP2Resource) As Boolean
            Dim resource As IIP2Resource = Nothing

            '\\ Find the resource from the request context
            Select Case True
                ' Select Case True runs the first branch whose type test passes; a null Context
                ' matches neither branch.
                Case TypeOf (request.Context) Is IP2ResourceConfigurationContext
                    resource = TryCast(DirectCast(request.Context, IP2ResourceConfigurationContext).Resource, IIP2Resource)
                Case TypeOf (request.Context) Is IP2GfxConfigurationContext
                    resource = TryCast(DirectCast(request.Context, IP2GfxConfigurationContext).GfxObject, IIP2Resource)
            End Select

            If (resource Is Nothing) Then
                res = Nothing
                Return False
            Else
                res = resource
                Return True
            End If
        End Function

#Region "Configuration data extraction from IP2 configuration request."

        ''' <summary>
        ''' Retrieve configuration data from a read request, from its name to the context
        ''' used to identify the configuration data.
        ''' </summary>
        ''' <param name="data">Configuration data from which a sub set must be extracted</param>
        ''' <param name="context">Configuration context</param>
        ''' <returns>Resource configuration data matching the specified context</returns>
        Protected Function GetConfigurationDataFromContext(data As IResourceConfigurationData, context As Object) As IResourceConfigurationData
            Return GetConfigurationDataFromContext(Of IResourceConfigurationData)(data, context)
        End Function

        ''' <summary>
        ''' Retrieve configuration data from a read request, from its name to the context
        ''' used to identify the configuration data.
        ''' </summary>
        ''' <typeparam name="T">The specific type of configuration data to return</typeparam>
        ''' <param name="data">Configuration data from which a sub set must be extracted</param>
        ''' <param name="context">Configuration context</param>
        ''' <returns>Resource configuration data matching the specified context</returns>
        Protected Function GetConfigurationDataFromContext(Of T As IResourceConfigurationData)(data As IResourceConfigurationData, context As Object) As T
            '\\ In case of a configuration data collection, explore its items and find only those with the specified context
            Dim collection = TryCast(data, ResourceConfigurationDataCollection)

            ' For a collection, the search by type and context is delegated to
            ' ResourceConfigurationDataCollection.GetData. A single item is returned only if it is
            ' a T and its Context equals the requested one by Object.Equals, so a null context
            ' matches only a null context.
            If (collection IsNot Nothing) Then
                Return ResourceConfigurationDataCollection.GetData(Of T)(collection, context)
            Else
                '\\ If the configuration data is already formated for the specified context, handle it
                If (TypeOf (data) Is T AndAlso Object.Equals(data.Context, context)) Then
                    Return data
                Else
                    Return Nothing
                End If
            End If
        End Function

        ''' <summary>
        ''' Case-insensitive prefix strip, for example "ReadSchedule" or "readSchedule" with prefix
        ''' "Read" gives "Schedule". A name without the prefix, or an empty name or prefix, comes
        ''' back unchanged.
        ''' </summary>
        Private Function TrimRequestNamePrefix(requestName As String, prefix As String) As String
            If (String.IsNullOrEmpty(requestName)) Then
                Return requestName
            ElseIf (String.IsNullOrEmpty(prefix)) Then
                Return requestName
            ElseIf (requestName.StartsWith(prefix, StringComparison.OrdinalIgnoreCase)) Then
                Return requestName.Substring(prefix.Length, requestName.Length - prefix.Length)
            Else
                Return requestName
            End If
        End Function

#End Region

#Region "Configuration data extraction from read REST response."
        ''' <summary>
        ''' Every successful result is stamped with the context derived from the read request, "Gfx"
        ''' or the name without "Read", so it can later be paired with write request data in the
        ''' same context.
        ''' </summary>
        Public Function CreateConfigurationDataFromReadRequestResponse(readRequest As IP2ConfigurationRequest, response As IRestResponse) As IResourceConfigurationData
            Dim data As IResourceConfigurationData

            If (IsGfxReadRequest(readRequest)) Then
                data = CreateConfigurationDataFromGfxReadRequestResponse(readRequest, response)
            Else
                data = CreateConfigurationDataFromReadRequestResponseContent(readRequest, response)
            End If

            If (data Is Nothing) Then
                Throw New InvalidOperationException("Cannot create resource configuration data from REST response")
            Else
                data.Context = FormatConfigurationContextFromReadRequest(readRequest)

                Return data
            End If
        End Function

        ''' <summary>
        ''' The Gfx response is a JSON object keyed by resource Id; only this resource's entry is
        ''' kept.
        ''' </summary>
        Private Function CreateConfigurationDataFromGfxReadRequestResponse(readRequest As IP2ConfigurationRequest, response As IRestResponse) As IResourceConfigurationData
            '\\ Find the resource from the request context
            Dim resource As IIP2Resource = Nothing

            If (Not TryGetResourceFromRequestContext(readRequest, resource)) Then
                Throw New ArgumentException("A resource cannot be identified from the specified request context", NameOf(readRequest))
            End If

            ' The property named after resource.Id is serialized back to text, so the stored data
            ' holds just this resource's subtree.
            Return New JsonResourceConfigurationData(JObject.Parse(response.Content).GetValue(resource.Id).ToString)
        End Function

        ''' <summary>
        ''' Content type is matched case-insensitively with Contains, so "application/json;
        ''' charset=utf-8" still matches. JSON and XML use the text Content, while octet-stream, zip
        ''' and PNG keep the raw bytes.
        ''' </summary>
        Private Function CreateConfigurationDataFromReadRequestResponseContent(readRequest As IP2ConfigurationRequest, response As IRestResponse) As IResourceConfigurationData
            Select Case True
                Case response.ContentType.ToLower.Contains("application/json")
                    Return New JsonResourceConfigurationData(response.Content)

                Case response.ContentType.ToLower.Contains("application/xml")
                    Return New XmlResourceConfigurationData(response.Content)

                Case response.ContentType.ToLower.Contains("application/octet-stream")
                    Return New BinaryResourceConfigurationData(response.RawBytes)

                Case response.ContentType.ToLower.Contains("application/zip")
                    Return New BinaryResourceConfigurationData(response.RawBytes)

                Case response.ContentType.ToLower.Contains("image/png")
                    Return New BinaryResourceConfigurationData(response.RawBytes)

                Case Else

                    ' Unknown content types throw, and ReadConfigurationDataFromDevice catches
                    ' this and skips that request.
                    Throw New InvalidOperationException($"A valid configuration data type cannot be identified from content type '{response.ContentType}' of '{readRequest.Data.RequestName}' request")

            End Select
        End Function
#End Region

#Region "Configuration data extraction from Gfx device configuration."
        ''' <summary>
        ''' Shared because it needs no resource: it wraps the supplied data as JSON under the "Gfx"
        ''' context, like a Gfx read response would be.
        ''' </summary>
        Public Shared Function CreateConfigurationDataFromGfxConfiguration(gfxConfiguration As GfxServiceDeviceConfigurationInfo) As IResourceConfigurationData
            Return New JsonResourceConfigurationData(gfxConfiguration.Data) With {.Context = GfxConfigurationContext}
        End Function

#End Region

#Region "Gfx read request analysis"

        ''' <summary>
        ''' For example, a Gfx read gives "Gfx", and a request named "ReadSchedule" gives
        ''' "Schedule", matching the context FormatConfigurationContextFromWriteRequest gives
        ''' "WriteSchedule".
        ''' </summary>
        Public Function FormatConfigurationContextFromReadRequest(readRequest As IP2ConfigurationRequest) As String
            If (IsGfxReadRequest(readRequest)) Then
                Return GfxConfigurationContext
            Else
                Return TrimRequestNamePrefix(readRequest.Data.RequestName, "Read")
            End If
        End Function

        ''' <summary>
        ''' Matching is by Uri and HTTP method, not by request name.
        ''' </summary>
        Public Function IsGfxReadRequest(readRequest As IP2ConfigurationRequest) As Boolean
            Return Me.GfxReadRequestSignature.DoesRequestMatch(readRequest)
        End Function

        ''' <summary>
        ''' Captures the Uri and method a given component request would produce for a resource, so
        ''' incoming requests can be recognized by comparison.
        ''' </summary>
        Protected Class ResourceRequestSignature
            Private ReadOnly RequestCreationInfo As GenericRequestCreationInfo

            ''' <summary>
            ''' Locates the component request from the resource object itself, with the resource's
            ''' device platform.
            ''' </summary>
            Public Sub New(res As IIP2Resource, requestName As String)
                Dim component = DeviceTemplates.DeviceRestComponent.GetComponentRequestFromObject(DirectCast(res, AdvancedConfigurableResource).DevicePlatform, res, requestName)

                Me.RequestCreationInfo = component?.GetCreationInfo(DirectCast(res, IComponentFormatParameterProvider))
            End Sub

            ''' <summary>
            ''' Locates the component request by component name and request name on the resource's
            ''' device platform; the Gfx signatures use "Configuration" with "Read" or "Write".
            ''' </summary>
            Public Sub New(res As IIP2Resource, componentName As String, requestName As String)
                Dim component = DeviceTemplates.DeviceRestComponent.GetComponentRequestFromName(DirectCast(res, AdvancedConfigurableResource).DevicePlatform, componentName, requestName)

                Me.RequestCreationInfo = component?.GetCreationInfo(DirectCast(res, IComponentFormatParameterProvider))
            End Sub

            Public Function DoesRequestMatch(request As IP2ConfigurationRequest) As Boolean
                ' Uri uses ordinal, case-sensitive String.Equals; methods are compared as their
                ' integer values.
                Return String.Equals(request.Data.Uri, Me.RequestCreationInfo?.Uri) AndAlso (CInt(request.Data.Method) = CInt(Me.RequestCreationInfo?.Method))
            End Function
        End Class

#End Region

#End Region

#Region "Write request analysis"

        ''' <summary>
        ''' Convert a REST configuration write request to its associated configuration data within a context.
        ''' </summary>
        ''' <param name="writeRequest">The write request</param>
        ''' <returns>The configuration data and its context extracted from the configuration request.</returns>
        Protected Function GetConfigurationDataFromWriteRequest(writeRequest As IP2ConfigurationRequest) As IResourceConfigurationData
            ' Builds project-side data from the request body: each non-empty byte part of a
            ' multipart body becomes binary data, and a simple body becomes XML or JSON data. The
            ' result is unwrapped the same way ReadConfigurationDataFromDevice unwraps its result.
            Dim configData As New ResourceConfigurationDataCollection

            Select Case True
                Case TypeOf writeRequest.Data?.Body Is MultiPartBodyCreationInfo
                    '\\ Handle each part
                    Dim multiPartData = DirectCast(writeRequest.Data.Body, MultiPartBodyCreationInfo)
                    ' Counts every part, empty ones included; for example, two parts where only
                    ' "B" has bytes give one item with context "Schedule/B".
                    Dim isMultiPart = multiPartData.Parts.Count > 1

                    For Each part In multiPartData.Parts

                        Dim partData = TryCast(part.Data, Byte())

                        ' Parts whose data is not a byte array, or is empty, add nothing.
                        If partData Is Nothing OrElse partData.Length = 0 Then
                            Continue For
                        End If

                        Dim context As String =
                            FormatConfigurationContextFromWriteRequest(writeRequest)

                        If (isMultiPart) Then
                            ' The part name is appended only when the body has more than one part,
                            ' so a single-part body keeps the plain request context.
                            context = $"{context}/{part.Name}"
                        End If

                        configData.Data.Add(New BinaryResourceConfigurationData(partData) With {.Context = context})
                    Next

                Case TypeOf writeRequest.Data?.Body Is SimpleBodyCreationInfo
                    '\\ Handle simple body
                    Dim simpleData = DirectCast(writeRequest.Data.Body, SimpleBodyCreationInfo)
                    Dim data As String = simpleData.Data

                    ' Empty text bodies, and encodings other than XmlString and JsonString, add
                    ' nothing, and then Nothing is returned.
                    If Not String.IsNullOrEmpty(data) Then
                        Select Case simpleData.Encoding

                            Case BodyType.XmlString
                                configData.Data.Add(New XmlResourceConfigurationData(data) With {.Context = FormatConfigurationContextFromWriteRequest(writeRequest)})

                            Case BodyType.JsonString
                                configData.Data.Add(New JsonResourceConfigurationData(data) With {.Context = FormatConfigurationContextFromWriteRequest(writeRequest)})

                            Case Else
                                '\\ Not supported !!

                        End Select
                    End If
            End Select

            ' Nothing signals that no comparable data was found, which
            ' WouldGfxWriteRequestGenerateConfigurationChanges turns into an exception.
            If configData.Data.Count = 0 Then
                Return Nothing
            ElseIf configData.Data.Count = 1 Then
                Return configData.Data.First
            Else
                Return configData
            End If
        End Function

        ''' <summary>
        ''' Format the configuration associated to a write request.
        ''' If the write request is not Gfx-dedicated, the context will be formated like:
        ''' WriteSchedule/PriorityArray. Otherwise, the context will be "Gfx".
        ''' </summary>
        ''' <param name="writeRequest">The write request</param>
        ''' <returns>The context associated to the request</returns>
        Protected Function FormatConfigurationContextFromWriteRequest(writeRequest As IP2ConfigurationRequest) As String
            ' Uses the same "Gfx" key as the read side, so Gfx write data pairs with Gfx device
            ' data.
            If (IsGfxWriteRequest(writeRequest)) Then
                Return GfxConfigurationContext
            Else
                Return TrimRequestNamePrefix(writeRequest.Data.RequestName, "Write")
            End If
        End Function

        ''' <summary>
        ''' Compared with the signature of the "Configuration" component's "Write" request, by Uri
        ''' and method.
        ''' </summary>
        Public Function IsGfxWriteRequest(writeRequest As IP2ConfigurationRequest) As Boolean
            Return Me.GfxWriteRequestSignature.DoesRequestMatch(writeRequest)
        End Function

#End Region

        ''' <summary>
        ''' Brief only decides whether something changed; Detailed also asks the analyzer for a
        ''' description of the differences.
        ''' </summary>
        Protected Enum ChangeDetectionMode As Integer
            Brief = 0
            Detailed = 1
        End Enum

    End Class

End Namespace
