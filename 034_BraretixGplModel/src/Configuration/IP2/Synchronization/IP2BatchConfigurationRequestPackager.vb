Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates

Imports Braretix.Network.Data.Rest.Enumerations
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Shared.Tools

Imports Newtonsoft.Json.Linq

Imports RestSharp
Imports System.IO.Compression
Imports System.Runtime.CompilerServices
Imports System.Text

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' A class used to package several <see cref="IP2ConfigurationRequest"/> for submission as a batch request in a ZIP Archive. 
    ''' </summary>
    Public Class IP2BatchConfigurationRequestPackager
        Inherits object

#Region "Public properties"

        ''' <summary>
        ''' Gets the <see cref="Model.Platforms.IP2.IP2Platform"/> associated to this packager.
        ''' </summary>
        Public ReadOnly Property Platform As Model.Platforms.IP2.IP2Platform

#End Region

#Region "ctor"

        ''' <summary>
        ''' Creates a new instance of <see cref="IP2BatchConfigurationRequestPackager"/>
        ''' </summary>
        ''' <param name="platform">The <see cref="Model.Platforms.IP2.IP2Platform"/> owning the packager.</param>
        Public Sub New(platform As Model.Platforms.IP2.IP2Platform)
            MyBase.New()

            Me.Platform = platform
        End Sub

#End Region

        ''' <summary>
        ''' Determines if a <see cref="IP2ConfigurationRequest"/> is a <see cref="IP2BatchConfigurationRequest"/>
        ''' </summary>
        ''' <param name="request">The <see cref="IP2ConfigurationRequest"/> to check.</param>
        ''' <returns>'True' if the request is a batch request, 'False' otherwise.</returns>
        Public Function IsBatchRequest(request As IP2ConfigurationRequest) As Boolean
            ' A request with no context, or any other context type, is not a batch request.
            Dim result As Boolean = TypeOf request.Context Is IP2BatchConfigurationContext

            Return result
        End Function

        ''' <summary>
        ''' Verifies that a <see cref="IP2ConfigurationRequest"/> can be packaged in a batch request
        ''' </summary>
        ''' <param name="request">The <see cref="IP2ConfigurationRequest"/> to check.</param>
        ''' <returns>True if the request can be packaged, False otherwise.</returns>
        Public Function CanPackageRequest(request As IP2ConfigurationRequest) As Boolean
            Dim result As Boolean = HasSupportedAPIBody(request)

            Return result
        End Function

        ''' <summary>
        ''' Determines if a request can be wrapped inside a batch request.
        ''' </summary>
        ''' <param name="request">The <see cref="IP2ConfigurationRequest"></see> to evaluate.</param>
        ''' <returns>True if 'request' can be packaged, false otherwise.</returns>
        Private Function HasSupportedAPIBody(request As IP2ConfigurationRequest) As Boolean
            Dim result As Boolean = True

            If request.Data.Body Is Nothing Then
                Dim accept As String = Nothing
                ' A missing Accept header keeps the request eligible; only an Accept value other
                ' than application/json, compared ignoring case, rules it out.
                If request.Data.Headers.TryGetValue("Accept", accept) AndAlso Not String.Equals(accept, "application/json", StringComparison.OrdinalIgnoreCase) Then
                    result = False
                End If
                ' N.B: Requests with no body are allowed if the accepted type is a JSON type
                Return result
            End If
            ' Any body other than a simple one (multipart, for example) cannot be inlined in the
            ' JSON batch, so RequiresArchiveOuterFile sends such requests to a file in the
            ' archive.
            If TypeOf request.Data.Body IsNot SimpleBodyCreationInfo Then Return False

            Dim ci As SimpleBodyCreationInfo = DirectCast(request.Data.Body, SimpleBodyCreationInfo)

            Select Case ci.Encoding
                Case BodyType.JsonString
                Case Else
                    Return False
            End Select

            Return result
        End Function

        ''' <summary>
        ''' Calculates the size of a request when included in a batch request entry.
        ''' </summary>
        ''' <param name="request">The request whose size to estimate.</param>
        ''' <returns>The size of the request encoded as a batch request entry.</returns>
        Public Function ComputeRequestEntrySize(request As IP2ConfigurationRequest) As Integer
            ' "N/A" stands in for the real index id, which is 1 to several digits long, so the
            ' size is an estimate. It also ignores the indentation the entry gains once nested in
            ' the requests array.
            Dim batchEntry = Me.CreateJsonRequestEntry(request, "N/A", False)
            ' Counts UTF-8 bytes, not characters, so non-ASCII header values or bodies weigh more
            ' than their length.
            Dim result As Integer = System.Text.Encoding.UTF8.GetBytes(batchEntry.ToString()).Length

            Return result
        End Function

        ''' <summary>
        ''' Packages a list of requests inside a batch request.
        ''' </summary>
        ''' <param name="requests">A collection of requests to package.</param>
        ''' <returns>A <see cref="IP2BatchConfigurationRequest"/> containing 'requests' or Nothing if 'requests' is empty.</returns>
        Public Function PackageRequests(requests As List(Of IP2ConfigurationRequest)) As IP2ConfigurationRequest
            Dim result As IP2ConfigurationRequest

            ' An empty list yields Nothing rather than an empty batch, so callers must check for
            ' it.
            If requests.Count = 0 Then
                result = Nothing

            Else
                Dim restRequest As DeviceRestComponentRequestInfo = DeviceRestComponent.GetComponentRequestFromName(Me.Platform,
                                                                                                                    "Batch",
                                                                                                                    "Execute")
                If restRequest Is Nothing Then
                    Throw New InvalidOperationException("Expecting definition of batch execute request")
                End If

                Dim requestCreationInfo As GenericRequestCreationInfo = restRequest.GetCreationInfo()
                Dim requestEntryIdMap As Dictionary(Of IP2ConfigurationRequest, String) = Nothing

                requestCreationInfo.Body = Me.CreateRequestBody(requests, requestEntryIdMap)

                ' ToList takes a copy, so later changes to the caller's list do not alter which
                ' requests the context matches to responses.
                Dim context As New IP2BatchConfigurationContext(requests.ToList(), requestEntryIdMap)

                result = New IP2ConfigurationRequest(requestCreationInfo, context)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Creates a batch request body from a collection of requests.
        ''' </summary>
        ''' <param name="requests">The collection of requests to batch.</param>
        ''' <param name="requestEntryIdMap">A dictionary which will store the (virtual) link between a request sent to the batch request and its corresponding response entry</param>
        ''' <returns>A <see cref="SimpleBodyCreationInfo"/> containing request batch.</returns>
        Private Function CreateRequestBody(requests As List(Of IP2ConfigurationRequest), ByRef requestEntryIdMap As Dictionary(Of IP2ConfigurationRequest, String)) As SimpleBodyCreationInfo
            requestEntryIdMap = New Dictionary(Of IP2ConfigurationRequest, String)

            Dim rootObject As New JObject
            Dim requestsArray As New JArray()
            Dim requestsProperty As New JProperty("requests", requestsArray)
            rootObject.Add(requestsProperty)

            ' The list index becomes the entry id ("0", "1", ...), and UnpackageResults matches
            ' response ids against it by string equality.
            For i As Integer = 0 To requests.Count - 1
                Dim request As IP2ConfigurationRequest = requests(i)

                ' Entries are always inlined here, so each request must pass CanPackageRequest.
                ' Otherwise CreateJsonRequestEntry throws.
                requestsArray.Add(Me.CreateJsonRequestEntry(request, i, False))
                ' Dictionary.Add throws if the same request appears twice under the request type's
                ' equality.
                requestEntryIdMap.Add(request, i)
            Next

            Dim result As New SimpleBodyCreationInfo(rootObject.ToString(), BodyType.JsonString)

            Return result
        End Function

        ''' <summary>
        ''' Creates a batch entry for a request.
        ''' </summary>
        ''' <param name="request">The request to batch.</param>
        ''' <param name="id">The request id.</param>
        ''' <param name="requestRequiresOuterFile">Defines if request data is going to be included in outer file.</param>
        ''' <returns>The batch entry corresponding to the provided request.</returns>
        Private Function CreateJsonRequestEntry(request As IP2ConfigurationRequest, id As String, requestRequiresOuterFile As Boolean) As JObject
            Dim result As New JObject()

            Dim idProperty As New JProperty("id", id)
            result.Add(idProperty)

            Dim method As New JProperty("method", request.Data.Method.ToString())
            result.Add(method)

            ' An ApiVersion of 2 and a Uri of "services/x" give "/api/rest/v2/services/x".
            Dim url As New JProperty("url", $"/api/rest/v{request.Data.ApiVersion}/{request.Data.Uri}")
            result.Add(url)

            ' The headers object is left out entirely when the request has none.
            If request.Data.Headers.Count <> 0 Then
                Dim headers As New JObject
                Dim headersProperty As New JProperty("headers", headers)
                result.Add(headersProperty)

                For Each header In request.Data.Headers
                    Dim headerProperty As New JProperty(header.Key, header.Value)
                    headers.Add(headerProperty)
                Next
            End If

            ' Entries whose data travels as an archive file, and body-less requests, get no "body"
            ' property.
            If requestRequiresOuterFile OrElse request.Data.Body Is Nothing Then Return result

            Dim body As SimpleBodyCreationInfo = TryCast(request.Data.Body, SimpleBodyCreationInfo)

            If body Is Nothing Then
                Throw New InvalidOperationException($"{request.Data.Body.GetType().FullName} is not a supported body type for batch request operations.")
            End If

            Select Case body.Encoding
                Case BodyType.JsonString
                    ' The text is parsed again so the body is embedded as JSON rather than as a
                    ' quoted string. Invalid JSON throws here.
                    Dim jBody = JToken.Parse(body.Data.ToString())
                    Dim bodyProperty As New JProperty("body", jBody)
                    result.Add(bodyProperty)

                Case Else
                    Throw New InvalidOperationException($"{body.Encoding} is not a supported encoding for batch request operations.")
            End Select

            Return result
        End Function

        ''' <summary>
        ''' Creates a batch entry for a multi-part request.
        ''' </summary>
        ''' <param name="request">The request to batch.</param>
        ''' <param name="id">The request id.</param>
        ''' <param name="zipEntry">The <see cref="ZipEntry"/> matching 'request'.</param>
        ''' <returns>The batch entry corresponding to 'request'.</returns>
        Private Function CreateJsonRequestWithFileEntry(request As IP2ConfigurationRequest, id As String, ByRef zipEntry As IZipEntry) As JObject
            Dim batchEntryInfo As BatchEntryInfo = Me.CreateJsonRequestWithFileEntry(request, id)
            Dim ms As New IO.MemoryStream
            ms.Write(batchEntryInfo.File, 0, batchEntryInfo.File.Length)

            ' The archive path gets a "files/" prefix, while the entry's "file" property holds the
            ' path without it.
            zipEntry = New ZipEntry($"files/{batchEntryInfo.FilePath}", ms)

            Return batchEntryInfo.JsonRequestEntry
        End Function

        ''' <summary>
        ''' Creates a batch entry for a multi-part request.
        ''' </summary>
        ''' <param name="request">The request to batch.</param>
        ''' <param name="id">The request id.</param>
        ''' <returns>The batch entry corresponding to 'request'.</returns>
        Private Function CreateJsonRequestWithFileEntry(request As IP2ConfigurationRequest, id As String) As BatchEntryInfo
            Dim result As JObject = Me.CreateJsonRequestEntry(request, id, True)

            Dim body As MultiPartBodyCreationInfo = TryCast(request.Data.Body, MultiPartBodyCreationInfo)

            ' Exactly one part is required, because only a single file can be referenced per
            ' entry.
            If body Is Nothing OrElse body.Parts.Count <> 1 Then
                Throw New InvalidOperationException("Only 'Multi Part' body type with 1 part is supported for a batch request referring to a file.")
            End If

            ' APIs behave differently if a 'path' or a 'body' part is used.
            ' - Part defined as 'path' points to the directory where 'body' part should be copied and serves as destination (i.e. archiveExtract)
            ' - Part defined as 'body' points to the file to use in the current request (ie. Job.SetInstallationPackage)
            Dim currentPrefix As String = "services/"
            Dim fileNameBuilder As New StringBuilder()

            ' Extract path and file information.
            If String.Equals(body.Parts(0).Name, "path") Then
                ' A Uri of "services/config/dir" with FileName "a.bin" gives "config/dir/a.bin".
                ' The "services/" prefix match is case-sensitive.
                fileNameBuilder.Append(If(request.Data.Uri.StartsWith(currentPrefix), request.Data.Uri.Substring(currentPrefix.Length), request.Data.Uri))
                fileNameBuilder.Append("/")
            End If
            ' For a "body" part, only the file name is used, e.g. "a.bin".
            fileNameBuilder.Append(body.Parts(0).FileName)

            Dim fileProperty As New JProperty("file", fileNameBuilder.ToString())

            result.Add(fileProperty)

            Return New BatchEntryInfo(result, TryCast(body.Parts(0).Data, Byte()), fileNameBuilder.ToString())
        End Function

        ''' <summary>
        ''' Packages a collection of <see cref="IP2ConfigurationRequest"/> as a Batch archive that could be used inside a <see cref="HTTPFileRequestInfo"/>.
        ''' </summary>
        ''' <param name="requests">The collection of requests to package.</param>
        ''' <returns>The batch archive corresponding to 'requests'.</returns>
        Public Function PackageRequestsToArchive(requests As List(Of IP2ConfigurationRequest)) As Byte()
            ' Disposing the archive info ends the lifetime of its entries. The bytes returned are
            ' a copy taken by ToArray before that happens.
            Using requestsToArchive As IP2ConfigurationRequestArchiveInfo = Me.PrepareRequestsForArchivePackaging(requests)

                Dim requestsContent As Byte() = System.Text.Encoding.UTF8.GetBytes(requestsToArchive.Data.ToString())

                Dim requestStream As New IO.MemoryStream
                requestStream.Write(requestsContent, 0, requestsContent.Length)

                Dim requestsDataEntry As New ZipEntry("requests.json", requestStream)
                ' requests.json is added after all file entries, so it is always the last entry
                ' given to the compressor.
                requestsToArchive.ZipEntries.Add(requestsDataEntry)

                Using ms As New IO.MemoryStream
                    ZipCompressionTools.CompressStreams(requestsToArchive.ZipEntries, ms, CompressionLevel.Optimal)

                    Dim result As Byte() = ms.ToArray()

                    Return result
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Prepares the collection of <see cref="IP2ConfigurationRequest"/> to package in the batch request.
        ''' </summary>
        ''' <param name="requests">The collection of requests to prepare.</param>
        ''' <returns>A <see cref="IP2ConfigurationRequestArchiveInfo"/> containing the batch entries for the requests.</returns>
        Private Function PrepareRequestsForArchivePackaging(requests As List(Of IP2ConfigurationRequest)) As IP2ConfigurationRequestArchiveInfo
            Dim rootObject As New JObject
            Dim requestsArray As New JArray()
            Dim requestsProperty As New JProperty("requests", requestsArray)
            rootObject.Add(requestsProperty)

            Dim ziEntries As New List(Of IZipEntry)
            Dim requestEntryIdMap As New Dictionary(Of IP2ConfigurationRequest, String)

            For i As Integer = 0 To requests.Count - 1
                Dim request As IP2ConfigurationRequest = requests(i)

                ' Ids are registered before entries are built, so a duplicate request throws
                ' before any of its entry is created.
                requestEntryIdMap.Add(request, i)
                ' This writes into the request's own header dictionary, so the change persists on
                ' the caller's request. It must run before the entry is built so the header is
                ' included.
                Me.AddContentTypeIfMissing(request)

                ' A body-less request with a non-JSON Accept header also takes this branch.
                ' Because it has no multipart body, CreateJsonRequestWithFileEntry throws for it.
                If Me.RequiresArchiveOuterFile(request) Then
                    Dim ziEntry As IZipEntry = Nothing

                    requestsArray.Add(Me.CreateJsonRequestWithFileEntry(request, i, ziEntry))
                    ziEntries.Add(ziEntry)
                Else
                    requestsArray.Add(Me.CreateJsonRequestEntry(request, i, False))
                End If
            Next

            Dim result As New IP2ConfigurationRequestArchiveInfo(rootObject, ziEntries, requestEntryIdMap)

            Return result
        End Function

        ''' <summary>
        ''' Prepares a collection of <see cref="IP2ConfigurationRequest"/> for packaging in a batch request.
        ''' </summary>
        ''' <param name="requests">The collection of <see cref="IP2ConfigurationRequest"/> to prepare.</param>
        ''' <returns>The collection of <see cref="BatchEntryInfo"/> corresponding to 'requests'.</returns>
        Public Function PrepareRequestsForPackaging(requests As List(Of IP2ConfigurationRequest)) As IEnumerable(Of BatchEntryInfo)
            Dim result As New List(Of BatchEntryInfo)

            For i = 0 To requests.Count - 1

                Dim request As IP2ConfigurationRequest = requests(i)

                Me.AddContentTypeIfMissing(request)

                If Me.RequiresArchiveOuterFile(request) Then
                    ' These entries carry the placeholder id "N/A", since they are not tied to a
                    ' response map here.
                    result.Add(Me.CreateJsonRequestWithFileEntry(request, "N/A"))

                Else
                    Dim urlInfo = Me.CreateJsonRequestEntry(request, "N/A", False)

                    result.Add(New BatchEntryInfo(urlInfo))
                End If

            Next

            Return result
        End Function

        ''' <summary>
        ''' Determines if a request must be wrapped in a file inside the batch request ZIP Archive.
        ''' </summary>
        ''' <param name="request">The request to wrap.</param>
        ''' <returns>True if the request must be wrapped in a file, False otherwise</returns>
        Private Function RequiresArchiveOuterFile(request As IP2ConfigurationRequest) As Boolean
            Dim result As Boolean = Not Me.HasSupportedAPIBody(request)

            Return result
        End Function

        ''' <summary>
        ''' Adds the appropriate content-type header if necessary.
        ''' </summary>
        ''' <param name="request">The request to check for a content-type.</param>
        Private Sub AddContentTypeIfMissing(request As IP2ConfigurationRequest)
            Dim key As String = "content-type"
            Dim headers As Dictionary(Of String, String) = request.Data.Headers

            ' The lookup uses the dictionary's own key comparison. A "Content-Type" key only
            ' counts as present if that comparer ignores case.
            If headers.ContainsKey(key) Then Return

            Dim simpleBody As SimpleBodyCreationInfo = TryCast(request.Data.Body, SimpleBodyCreationInfo)

            If simpleBody IsNot Nothing Then
                Select Case simpleBody.Encoding
                    Case BodyType.JsonString
                        headers.Add(key, "application/json")

                    ' Non-JSON simple bodies are rejected. A missing body adds no header at all.
                    Case Else
                        Throw New InvalidOperationException($"{simpleBody.Encoding} is not a supported encoding for batch request operations.")
                End Select

            ElseIf TypeOf request.Data.Body Is MultiPartBodyCreationInfo Then
                headers.Add(key, "application/octet-stream")
            End If
        End Sub

#Region "Response unpackaging"

        ''' <summary>
        ''' Unpackages the response sent by the device for a batch request.
        ''' </summary>
        ''' <param name="batchResult">The <see cref="IP2ConfigurationResult"/> received from the device.</param>
        ''' <returns>The collection of <see cref="IP2ConfigurationResult"/> to return to callers of <see cref="IP2BatchConfigurationRequest"/></returns>
        ''' <remarks>There is a 1-to-1 relationship between the elements of the resulting collection and the request sent in the batch.</remarks>
        Public Function UnpackageResults(batchResult As IP2ConfigurationResult) As List(Of IP2ConfigurationResult)
            Dim result As New List(Of IP2ConfigurationResult)
            ' Only results of requests built by PackageRequests carry a batch context; any other
            ' result is rejected.
            Dim batchContext As IP2BatchConfigurationContext = TryCast(batchResult.Request.Context, IP2BatchConfigurationContext)
            If batchContext Is Nothing Then
                Throw New ArgumentException($"Configuration result for {batchResult.Request?.Context?.Name} cannot be unpackaged to batch entry results", "batchResult")
            End If

            ' When the whole call failed, every batched request gets the same wrapped failure, one
            ' result per request.
            If batchResult.HasError Then
                For Each request As IP2ConfigurationRequest In batchContext.Requests
                    result.Add(New IP2ConfigurationResult(request, New IP2BatchConfigurationRequestException(batchResult.Request, "Failed to execute batch request", batchResult.Error)))
                Next
            Else
                ' Prepare all responses
                Try
                    ' The content must be a JSON object with a "responses" array of objects.
                    ' Anything else throws and is handled by the catch below.
                    Dim entryResponses As List(Of IP2BatchConfigurationRequestEntryResponse) = DecomposeBatchResponse(batchResult.Response)

                    ' Link requests to responses
                    For Each request As IP2ConfigurationRequest In batchContext.Requests
                        Dim requestId As String = batchContext.RequestEntryIdMap(request)
                        ' If several responses share an id, only the first one is used.
                        Dim entryResponse As IP2BatchConfigurationRequestEntryResponse = entryResponses.FirstOrDefault(Function(r) String.Equals(r.Id, requestId))

                        If entryResponse IsNot Nothing Then
                            ' The entry response takes the request's relative Uri, because the
                            ' batch reply carries no per-entry address.
                            entryResponse.ResponseUri = New Uri(request.Data.Uri, UriKind.Relative)

                            Dim entryResult As New IP2ConfigurationResult(request, entryResponse)
                            result.Add(entryResult)

                            ' This runs after the result is added, so a non-2xx entry ends up in
                            ' the list with its error attached.
                            Me.ManageBatchEntryError(batchResult, entryResult)
                        Else
                            ' A missing response fails only this request; the other requests keep
                            ' their own results.
                            result.Add(New IP2ConfigurationResult(request, New IP2BatchConfigurationRequestException(batchResult.Request, $"Missing response for batch entry {requestId}")))
                        End If
                    Next

                Catch ex As Exception
                    For Each request In batchContext.Requests
                        ' Any decoding failure is reported for every request in the batch.
                        result.Add(New IP2ConfigurationResult(request, New IP2BatchConfigurationRequestException(batchResult.Request, $"Failed decoding batch response", ex)))
                    Next
                End Try
            End If

            Return result
        End Function

        ''' <summary>
        ''' Decomposes the content of the batch response received from the device as a collection of <see cref="IP2BatchConfigurationRequestEntryResponse"/>
        ''' </summary>
        ''' <param name="response">The received <see cref="System.Net.HttpWebResponse"/> received by the package.</param>
        ''' <returns>A collection of <see cref="IP2BatchConfigurationRequestEntryResponse"/> each matching a request in the batch request.</returns>
        Private Function DecomposeBatchResponse(response As RestSharp.IRestResponse) As List(Of IP2BatchConfigurationRequestEntryResponse)
            Dim result As New List(Of IP2BatchConfigurationRequestEntryResponse)

            Dim jContent As JObject = JObject.Parse(response.Content)
            Dim jResponses As JArray = jContent.GetValue("responses")

            For Each jEntryResponse As JObject In jResponses
                Dim entryResponse As IP2BatchConfigurationRequestEntryResponse = Me.DecomposeBatchEntryResponse(jEntryResponse)

                result.Add(entryResponse)

                ' Every entry shares the HTTP request of the single batch call.
                entryResponse.Request = response.Request
            Next

            Return result
        End Function

        ''' <summary>
        ''' Decomposes the content of a response entry in a collection of <see cref="IP2BatchConfigurationRequestEntryResponse"/>
        ''' </summary>
        ''' <param name="entryObject">The JSON object containing the batch response entry.</param>
        ''' <returns>The <see cref="IP2BatchConfigurationRequestEntryResponse"/> corresponding to 'entryObject</returns>
        Private Function DecomposeBatchEntryResponse(entryObject As JObject) As IP2BatchConfigurationRequestEntryResponse
            Dim result As New IP2BatchConfigurationRequestEntryResponse

            ' The order matters. Headers come before the body because the body check relies on the
            ' ContentType taken from headers, and status comes before the error because the error
            ' step only runs for non-2xx codes.
            Try
                ' Entry ID
                Me.ReadBatchEntryResponseId(result, entryObject)

                ' Get status
                Me.ReadBatchEntryResponseStatus(result, entryObject)

                ' Get header
                Me.ReadBatchEntryResponseHeaders(result, entryObject)

                ' Get body
                Me.ReadBatchEntryResponseBody(result, entryObject)

                ' Error
                Me.ReadBatchEntryResponseError(result, entryObject)

            Catch e As Exception
                ' A failure in any step is recorded on the entry instead of thrown. Fields read
                ' before the failure, such as Id, stay set, so the entry can still be matched to
                ' its request.
                DirectCast(result, RestResponseBase).ErrorException = e
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Reads the ID of a batch response entry.
        ''' </summary>
        ''' <param name="response">A <see cref="BatchRequestResponse"/> connected to a batch entry.</param>
        ''' <param name="entryObject">The object containing the response associated to a request sent in the batch.</param>
        ''' <returns>True if an ID was found in entry object, False otherwise.</returns>
        Private Function ReadBatchEntryResponseId(response As IP2BatchConfigurationRequestEntryResponse, entryObject As JObject) As Boolean
            Dim idToken As JToken = Nothing

            If Not entryObject.TryGetValue("id", idToken) Then Return False

            ' A numeric id 0 and a string id "0" both read as "0", so either form matches the ids
            ' that were sent.
            response.Id = idToken.ToString()

            Return True
        End Function

        ''' <summary>
        ''' Reads the status of a batch response entry.
        ''' </summary>
        ''' <param name="response">A <see cref="BatchRequestResponse"/> connected to a batch entry.</param>
        ''' <param name="entryObject">The object containing the response associated to a request sent in the batch.</param>
        ''' <returns>True if a status was found in entry object, False otherwise.</returns>
        Private Function ReadBatchEntryResponseStatus(response As IP2BatchConfigurationRequestEntryResponse, entryObject As JObject) As Boolean
            Dim statusToken As JToken = Nothing

            If Not entryObject.TryGetValue("status", statusToken) Then Return False

            ' Enum.Parse accepts a name such as "NotFound" or a numeric string such as "404". A
            ' numeric code the enum does not define still parses, but an unknown name throws.
            response.StatusCode = CInt([Enum].Parse(GetType(Net.HttpStatusCode), statusToken.ToString()))
            ' For a defined code this gives the enum name, e.g. 404 gives "NotFound"; an undefined
            ' code gives its digits.
            response.StatusDescription = response.StatusCode.ToString()

            Return True
        End Function

        ''' <summary>
        ''' Reads the response headers of a batch response entry.
        ''' </summary>
        ''' <param name="response">A <see cref="BatchRequestResponse"/> connected to a batch entry.</param>
        ''' <param name="entryObject">The object containing the response associated to a request sent in the batch.</param>
        ''' <returns>True if headers were found in entry object, False otherwise.</returns>
        Private Function ReadBatchEntryResponseHeaders(response As IP2BatchConfigurationRequestEntryResponse, entryObject As JObject) As Boolean
            Dim headersToken As JToken = Nothing

            ' The headers value must be a JSON object; any other token makes the cast throw.
            If Not entryObject.TryGetValue("headers", headersToken) Then Return False

            For Each jHeader As JProperty In DirectCast(headersToken, JObject).Properties()
                Dim header As New Parameter(jHeader.Name, jHeader.Value.ToString(), ParameterType.HttpHeader) With {
                    .Name = jHeader.Name,
                    .Value = jHeader.Value.ToString(),
                    .Type = ParameterType.HttpHeader
                }

                response.Headers.Add(header)

                Select Case header.Name.ToLower()
                    Case "content-length"
                        ' A non-numeric content-length throws, and the error is recorded on the
                        ' entry.
                        response.ContentLength = CLng(header.Value)

                    Case "content-type"
                        response.ContentType = CStr(header.Value)

                    Case "content-encoding"
                        response.ContentEncoding = CStr(header.Value)
                End Select
            Next

            Return True
        End Function

        ''' <summary>
        ''' Reads the response body of a batch response entry.
        ''' </summary>
        ''' <param name="response">A <see cref="BatchRequestResponse"/> connected to a batch entry.</param>
        ''' <param name="entryObject">The object containing the response associated to a request sent in the batch.</param>
        ''' <returns>True if body was found in entry object, False otherwise.</returns>
        Private Function ReadBatchEntryResponseBody(response As IP2BatchConfigurationRequestEntryResponse, entryObject As JObject) As Boolean
            Dim bodyToken As JToken = Nothing

            If Not entryObject.TryGetValue("body", bodyToken) Then Return False

            ' The header value only has to contain application/json, so "application/json;
            ' charset=utf-8" is accepted. Any other declared type throws and is recorded on the
            ' entry.
            If Not String.IsNullOrEmpty(response.ContentType) Then
                Select Case response.ContentType.ToLower().Contains("application/json")
                    Case True
                        response.Content = bodyToken.ToString()

                    Case Else
                        Throw New InvalidOperationException($"Unsupported content-type {response.ContentType}")
                End Select
            Else
                ' With no declared content type, only a JSON object body is accepted and it is
                ' then marked as JSON. Arrays, strings and numbers throw.
                Select Case bodyToken.Type
                    Case JTokenType.Object
                        response.ContentType = "application/json"
                        response.Content = bodyToken.ToString()

                    Case Else
                        Throw New InvalidOperationException($"Unsupported body of type {bodyToken.Type}")
                End Select
            End If

            Return True
        End Function

        ''' <summary>
        ''' Reads the response error of a batch response entry.
        ''' </summary>
        ''' <param name="response">A <see cref="BatchRequestResponse"/> connected to a batch entry.</param>
        ''' <param name="entryObject">The object containing the response associated to a request sent in the batch.</param>
        ''' <returns>True if an error was found in entry object, False otherwise.</returns>
        Private Function ReadBatchEntryResponseError(response As IP2BatchConfigurationRequestEntryResponse, entryObject As JObject) As Boolean
            ' When no status was read, StatusCode stays 0, which counts as unsuccessful, so the
            ' body is still searched for an error.
            If Me.IsSuccessfulResponse(response) Then Return False

            Dim bodyToken As JToken = Nothing

            If Not entryObject.TryGetValue("body", bodyToken) Then Return False

            Dim bodyObject As JObject = TryCast(bodyToken, JObject)

            ' A body that is not a JSON object cannot hold an error, so no message is set.
            If bodyObject Is Nothing Then Return False

            Dim errorType As String = Nothing
            Dim errorMessage As String = Nothing

            Me.TryDecomposeError(bodyObject, errorType, errorMessage)

            ' The first true case wins. A type "NotFound" with a message "x" gives "NotFound: x";
            ' if neither is present, no message is set.
            Select Case True
                Case (errorType IsNot Nothing) AndAlso (errorMessage IsNot Nothing)
                    response.ErrorMessage = $"{errorType}: {errorMessage}"

                Case (errorType IsNot Nothing) AndAlso (errorMessage Is Nothing)
                    response.ErrorMessage = errorType

                Case (errorType Is Nothing) AndAlso (errorMessage IsNot Nothing)
                    response.ErrorMessage = errorMessage

                Case Else
                    Return False
            End Select

            Return True
        End Function

        ''' <summary>
        ''' Attempts to decompose an error out of a batch response entry body.
        ''' </summary>
        ''' <param name="objectWithError">The object where to look for the error.</param>
        ''' <param name="errorType">The reference to store an error type into.</param>
        ''' <param name="errorMessage">The reference to store an error message into.</param>
        ''' <returns>True if an error was found and decomposed, False otherwise</returns>
        Private Function TryDecomposeError(objectWithError As JObject, ByRef errorType As String, ByRef errorMessage As String) As Boolean
            errorType = Nothing
            errorMessage = Nothing

            Dim errorToken As JToken = Nothing

            ' Two error shapes are read: a nested {"error": {"type", "message"}} object, or flat
            ' "code" and "message" properties. A flat code of 404 gives the type "Error 404".
            If objectWithError.TryGetValue("error", errorToken) Then
                Dim errorObject As JObject = TryCast(errorToken, JObject)

                If errorObject IsNot Nothing Then
                    errorType = errorObject.SelectToken("type")?.ToString()
                    errorMessage = errorObject.SelectToken("message")?.ToString()
                End If

            Else
                Dim codeToken As JToken = Nothing
                If objectWithError.TryGetValue("code", codeToken) Then
                    errorType = $"Error {codeToken}"
                End If

                Dim messageToken As JToken = Nothing
                If objectWithError.TryGetValue("message", messageToken) Then
                    errorMessage = messageToken.ToString()
                End If
            End If

            Return (errorType IsNot Nothing) OrElse (errorMessage IsNot Nothing)
        End Function

        ''' <summary>
        ''' Manages the error of a batch response entry.
        ''' </summary>
        ''' <param name="batchResult">The result of the batch request.</param>
        ''' <param name="entryResult">The result of the entry request.</param>
        Private Sub ManageBatchEntryError(batchResult As IP2ConfigurationResult, entryResult As IP2ConfigurationResult)
            ' Non-2xx codes listed in the request's SupportedHttpStatusCodes are accepted as they
            ' are, and no error is attached.
            If Me.IsSuccessfulResponse(entryResult.Response) OrElse entryResult.Request.Data.SupportedHttpStatusCodes.Contains(entryResult.Response.StatusCode) Then Return

            Dim ex As New Network.Data.Rest.Requests.RestRequestException(Me.FormatBatchEntryError(entryResult), entryResult.Response, entryResult.Response.ErrorException)
            ' The cast holds because entry results are always built from an
            ' IP2BatchConfigurationRequestEntryResponse.
            Dim wrappedEx As New IP2BatchConfigurationRequestEntryException(batchResult.Request, DirectCast(entryResult.Response, IP2BatchConfigurationRequestEntryResponse).Id, ex.Message, ex)

            entryResult.SetError(wrappedEx)
        End Sub

        ''' <summary>
        ''' Formats a meaningful error message for the currently failed configuration item.
        ''' </summary>
        ''' <param name="entryResult">The <see cref="IP2ConfigurationResult"/> about which to format the message.</param>
        ''' <returns>A formatted message.</returns>
        Private Function FormatBatchEntryError(entryResult As IP2ConfigurationResult) As String
            Dim reason As String

            ' Precedence is the decoded error message, then the exception message, then the status
            ' code name.
            Select Case True
                Case Not String.IsNullOrEmpty(entryResult.Response.ErrorMessage)
                    reason = entryResult.Response.ErrorMessage

                Case Not String.IsNullOrEmpty(entryResult.Response?.ErrorException?.Message)
                    reason = entryResult.Response.ErrorException.Message

                Case Else
                    reason = entryResult.Response.StatusCode.ToString()
            End Select

            Dim result As String = $"An error occurred while processing the request {entryResult.Request.Data.Method} {entryResult.Request.Data.Uri}: {reason}"

            Return result
        End Function

        ''' <summary>
        ''' Determines if a <see cref="RestSharp.IRestResponse"/> has a successful status code.
        ''' </summary>
        ''' <param name="response">The <see cref="RestSharp.IRestResponse"/> to check.</param>
        ''' <returns>True if 'response' has a successful status code, False otherwise.</returns>
        Private Function IsSuccessfulResponse(response As RestSharp.IRestResponse) As Boolean
            ' Only the range 200 to 299 counts as success; 0, 1xx and 3xx do not.
            Return CInt(response.StatusCode) >= 200 AndAlso CInt(response.StatusCode) < 300
        End Function

#End Region

    End Class

End Namespace
