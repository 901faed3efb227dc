Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Network.Data.Rest.Enumerations
Imports Braretix.Network.Data.Rest.Requests
Imports Newtonsoft.Json.Linq
Imports RestSharp

Namespace Configuration.IP2.Synchronization
    Public Class IP2GfxConfigurationRequestPackager

#Region "Variables"

        Private m_Platform As IP2Platform
        Private m_TransientRequests As New List(Of IP2ConfigurationRequest)

#End Region

#Region "Accessors"

        Public ReadOnly Property Platform As IP2Platform
            Get
                Return m_Platform
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New(platform As IP2Platform)
            m_Platform = platform
        End Sub

#End Region

#Region "Methods"

        Public Function CanPackageRequest(request As IP2ConfigurationRequest) As Boolean
            ' Only resource-context requests with no headers and a JSON SimpleBodyCreationInfo body
            ' pass; a request with no body is refused.
            If TypeOf (request.Context) IsNot IP2ResourceConfigurationContext Then Return False
            If Not request.Data.Headers.Count = 0 Then Return False
            If TypeOf request.Data.Body IsNot SimpleBodyCreationInfo Then Return False
            If CType(request.Data.Body, SimpleBodyCreationInfo).Encoding <> BodyType.JsonString Then Return False
            Return True
        End Function

#Region "Transient Requests"

        Public Sub RegisterTransientRequest(request As IP2ConfigurationRequest)
            ' Registering the same request twice keeps a single entry, as decided by the list's
            ' Contains.
            If Not IsRequestTransient(request) Then
                m_TransientRequests.Add(request)
            End If
        End Sub

        Public Function IsRequestTransient(request As Object) As Boolean
            ' Any argument that is not an IP2ConfigurationRequest makes CType throw. Nothing is
            ' simply not found.
            Return m_TransientRequests.Contains(CType(request, IP2ConfigurationRequest))
        End Function

#End Region

#Region "Write"

        ''' <summary>
        '''     Packages the write request so that it can be sent to the IP2
        ''' </summary>
        ''' <param name="gfxObject">    The object handled by this request. </param>
        ''' <param name="writeRequest"> Requests that writes the gfx object in the device configuration. </param>
        ''' <returns>   A request to be sent to the component. </returns>
        Public Function PackageWriteRequest(gfxObject As IGfxConfigurableObject, writeRequest As IP2ConfigurationRequest) As IP2ConfigurationRequest
            Return PackageWriteRequests(gfxObject, {writeRequest}.ToList)
        End Function

        ''' <summary>
        '''     Packages the write request so that it can be sent to the IP2
        ''' </summary>
        ''' <param name="gfxObject">        The object handled by this request. </param>
        ''' <param name="writeRequests">    Requests that writes the gfx object in the device configuration. </param>
        ''' <returns>   A request to be sent to the component. </returns>
        Public Function PackageWriteRequests(gfxObject As IGfxConfigurableObject, writeRequests As List(Of IP2ConfigurationRequest)) As IP2ConfigurationRequest
            ' An empty list returns Nothing before the template lookup, so it never throws, even
            ' when the platform has no write definition.
            If writeRequests.Count = 0 Then Return Nothing
            ' Throws when the platform defines no Configuration/Write request. Read and delete
            ' follow the same rule for their own definitions.
            Dim template = DeviceRestComponent.GetComponentRequestFromName(Platform, "Configuration", "Write")
            If template Is Nothing Then Throw New InvalidOperationException("Expecting definition of configuration write request")

            ' Package the requests
            Dim creation As GenericRequestCreationInfo = template.GetCreationInfo()
            ' The object's Id becomes the "key" that every packaged write is grouped under.
            creation.Body = CreateWriteRequestBody(gfxObject.Id, writeRequests)

            ' Create the request
            Dim context As New IP2GfxConfigurationContext(gfxObject, writeRequests.ToList())
            Return New IP2ConfigurationRequest(creation, context)
        End Function

        ''' <summary>
        '''     Creates the write request body from the requests
        ''' </summary>
        ''' <param name="id">   The id of the object being configured. </param>
        ''' <param name="writeRequests">    The request writing the gfx object in the device configuration. </param>
        ''' <returns>   A SimpleBodyCreationInfo. </returns>
        Private Function CreateWriteRequestBody(id As String, writeRequests As List(Of IP2ConfigurationRequest)) As SimpleBodyCreationInfo

            ' Create the initial JSON body
            Dim data As New JObject
            data.Add("key", id)
            Dim references As New JArray
            Dim referenceProperty As New JProperty("references", references)

            For Each writeRequest In writeRequests
                ' This repeats the header rule from CanPackageRequest. A request that was never
                ' checked still fails here instead of losing its headers.
                If writeRequest.Data.Headers.Count <> 0 Then
                    Throw New InvalidOperationException("The use of specific request headers is not supported by resource configuration.")
                End If

                ' We need to add an element describing how to make the request
                Dim requestItem As New JObject

                ' The URL
                Dim urlProperty As New JProperty("url", DeviceRestComponent.MakeAbsoluteUri(writeRequest.Data.Uri))
                requestItem.Add(urlProperty)

                ' The Transient Property (if required)
                If IsRequestTransient(writeRequest) Then
                    Dim transProp As New JProperty("transient", True)
                    requestItem.Add(transProp)
                End If

                ' Add the request body
                Dim bodyProperty As New JProperty("body")
                requestItem.Add(bodyProperty)
                Dim simpleData As SimpleBodyCreationInfo = TryCast(writeRequest.Data.Body, SimpleBodyCreationInfo)

                If simpleData IsNot Nothing Then
                    Select Case simpleData.Encoding
                        Case BodyType.JsonString
                            ' The body must parse as a JSON object. An array, a scalar or invalid
                            ' JSON makes JObject.Parse throw.
                            bodyProperty.Value = JObject.Parse(simpleData.Data.ToString())
                        Case Else
                            Throw New InvalidOperationException($"{simpleData.Encoding} is not a supported encoding for resource configuration.")
                    End Select
                Else
                    ' A request with no body also ends here, with an empty type name in the
                    ' message. CanPackageRequest rejects such a request, as it cannot be written.
                    Throw New InvalidOperationException($"{writeRequest.Data.Body?.GetType().FullName} is not a supported body type for resource configuration.")
                End If

                ' Add the request into the reference items' array
                references.Add(requestItem)
            Next

            ' Add the array to the main object
            data.Add(referenceProperty)

            Return New SimpleBodyCreationInfo(data.ToString(), BodyType.JsonString)
        End Function

#End Region

#Region "Read"

        ''' <summary>
        '''     Packages the read request so that it can be sent to the IP2
        ''' </summary>
        ''' <param name="gfxObject">The object handled by this request. </param>
        ''' <returns>   A request to be sent to the component. </returns>
        Public Function PackageReadRequest(gfxObject As IGfxConfigurableObject) As IP2ConfigurationRequest
            Dim template = DeviceRestComponent.GetComponentRequestFromName(Platform, "Configuration", "Read")
            If template Is Nothing Then Throw New InvalidOperationException("Expecting definition of configuration read request")

            ' Package the requests
            Dim creation As GenericRequestCreationInfo = template.GetCreationInfo()
            creation.Body = CreateReadRequestBody(gfxObject.Id)

            ' Create the request
            Dim context As New IP2GfxConfigurationContext(gfxObject, New List(Of IP2ConfigurationRequest))
            Return New IP2ConfigurationRequest(creation, context)
        End Function

        ''' <summary>
        '''     Creates the read request body from the requests
        ''' </summary>
        ''' <param name="id">   The id of the object being configured. </param>
        ''' <returns>   A SimpleBodyCreationInfo. </returns>
        Private Function CreateReadRequestBody(id As String) As SimpleBodyCreationInfo
            ' Create the initial JSON body
            Dim data As New JObject
            ' Produces {"keys": ["A1"]} for id "A1". Only one key is ever sent.
            Dim keysProperty As New JProperty("keys")
            data.Add(keysProperty)
            Dim listOfIds As New JArray
            listOfIds.Add(New JValue(id))
            keysProperty.Value = listOfIds
            Return New SimpleBodyCreationInfo(data.ToString(), BodyType.JsonString)
        End Function

        ''' <summary>
        '''     Packages the read request responses filtered in order to be accepted by the configuration server.
        ''' </summary>
        ''' <param name="id">           The id of the object being configured. </param>
        ''' <param name="responses">    The read responses of references to read. </param>
        ''' <returns>   The filtered response. </returns>
        Public Function PackageReadRequestResponses(id As String, responses As Dictionary(Of IP2ConfigurationRequest, IRestResponse)) As String

            ' Create the initial JSON body
            Dim data As New JObject
            data.Add("key", id)
            Dim references As New JArray
            Dim referenceProperty As New JProperty("references", references)

            ' Each entry pairs the URL of the request that was sent with the response body. Unlike
            ' writes, no "transient" flag is added.
            For Each response In responses

                ' We need to add an element describing how to make the request
                Dim requestItem As New JObject

                ' The URL
                Dim urlProperty As New JProperty("url", DeviceRestComponent.MakeAbsoluteUri(response.Key.Data.Uri))
                requestItem.Add(urlProperty)

                ' Add the request body
                Dim bodyProperty As New JProperty("body")
                requestItem.Add(bodyProperty)
                ' Each response's Content must be a JSON object, or Parse throws and no document
                ' is returned.
                bodyProperty.Value = JObject.Parse(response.Value.Content)

                ' Add the request into the reference items' array
                references.Add(requestItem)
            Next

            ' Add the array to the main object
            data.Add(referenceProperty)

            Return data.ToString()
        End Function

#End Region

#Region "Delete"

        ''' <summary>
        '''     Creates the delete request to remove the reference with the device
        ''' </summary>
        ''' <param name="gfxObject">    The object being deleted. </param>
        ''' <returns>   The request. </returns>
        Public Function PackageDeleteRequest(gfxObject As IGfxConfigurableObject) As IP2ConfigurationRequest
            Dim creation As GenericRequestCreationInfo = GetDeleteRequestCreationInfo(gfxObject.Id)
            Dim context As New IP2GfxConfigurationContext(gfxObject, New List(Of IP2ConfigurationRequest))
            Return New IP2ConfigurationRequest(creation, context)
        End Function

        ''' <summary>
        '''     Creates the delete request to remove the reference with the device
        ''' </summary>
        ''' <param name="id">   The id of the object being deleted.  </param>
        ''' <returns>   The request. </returns>
        Public Function PackageDeleteRequest(id As String) As IP2ConfigurationRequest
            Dim creation As GenericRequestCreationInfo = GetDeleteRequestCreationInfo(id)
            ' This overload has no object, so the context holds Nothing for it.
            Dim context As New IP2GfxConfigurationContext(Nothing, New List(Of IP2ConfigurationRequest))
            Return New IP2ConfigurationRequest(creation, context)
        End Function

        Private Function GetDeleteRequestCreationInfo(id As String) As GenericRequestCreationInfo
            Dim template = DeviceRestComponent.GetComponentRequestFromName(Platform, "Configuration", "Delete")
            If template Is Nothing Then Throw New InvalidOperationException("Expecting definition of configuration delete request")

            Dim parameters As New Dictionary(Of String, ComponentFormatParameter)
            ' NameOf(id) yields "id", so the template URI must use a placeholder named id.
            ' Renaming this parameter changes the key.
            parameters.Add(NameOf(id), New ComponentFormatParameter(id))
            Dim uri = DeviceRestComponent.FormatParameters(template.Uri, parameters)
            Return New GenericRequestCreationInfo(RestSharp.Method.DELETE, 2UI,
                                                  uri) With {
                                                      .RequestName = template.Name
                                                  }
        End Function
#End Region

#End Region


    End Class

End Namespace
