Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP2.Rest

Imports Braretix.Network.Data.Bacnet

Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions

Imports Newtonsoft.Json.Linq

Namespace Configuration.Import.IP2
    ''' <summary>
    ''' Represents a generic <see cref="ImportHandler">import handler</see> that is able to import a unique instance of an IP2 resource.
    ''' </summary>
    Public MustInherit Class IP2ResourceImportHandler
        Inherits ImportHandler

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property CanCheckIfObjectIsInProject As Boolean
            Get
                Return True
            End Get
        End Property

#Region "Construction helpers"


        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2ResourceImportHandler"/> class.
        ''' </summary>
        ''' <param name="project">The project into which the resource is to be imported.</param>
        Public Sub New(project As Project)
            MyBase.New(project)
        End Sub
#End Region

        ''' <summary>
        ''' Gets the format parameters that replace the parameters of a request of the resource.
        ''' </summary>
        ''' <param name="requestName">The name of the request of the resource that will get parameters values.</param>
        ''' <returns>A <see cref="Dictionary(Of String, ComponentFormatParameter)"/> that contains request format parameters (keys) and values.</returns>
        ''' <remarks>
        ''' The returned dictionary does NOT contain the most basic format parameters.
        ''' If there aren't any format parameters that override the basic format parameters this operation does not need to be overriden.
        '''</remarks>
        Protected Overridable Function GetRequestFormatParameters(requestName As String) As Dictionary(Of String, ComponentFormatParameter)
            ' Default adds nothing. Only the list request is built with these parameters in this
            ' class.
            Return New Dictionary(Of String, ComponentFormatParameter)
        End Function

        ''' <summary>
        ''' Sends a request to the device.
        ''' </summary>
        ''' <param name="request">The request to send to the device. Supports the following request types:
        ''' <list type="bullet">
        ''' <item><see cref="IRoutedRestRequest"/></item>
        ''' </list>
        ''' </param>
        ''' <returns>An <see cref="IRestResponse"/> that contains the response received from the device or Nothing when an error occurs.</returns>
        Protected Function SendRequestToDevice(request As Object) As RestSharp.IRestResponse
            ' Platform.Device must be an INetworkObject that provides a REST communication
            ' service, otherwise the cast or call fails.
            Return DirectCast(Platform.Device, Braretix.Network.Data.INetworkObject).GetService(Of Braretix.Network.Data.Rest.Services.IRestCommunicationService)().SendRequest(request)
        End Function

        ''' <inheritdoc/>
        Public Overrides Function ListObjects() As System.Collections.Generic.List(Of IObjectImportInfo)
            Dim listRequest As Object = GetListRequest()

            Dim response As RestSharp.IRestResponse = SendRequestToDevice(listRequest)

            Return ReadImportInfoFromListRequestResponse(response)
        End Function

        ''' <summary>
        ''' Gets the request that shall enable the <see cref="ListObjects">listing</see> of resources of the type <see cref="ImportHandler.ImportedObjectType">imported</see> by this handler.
        ''' </summary>
        ''' <returns>An <see cref="Object"/> that represents the request from which requests to send to the device can be created using a <see cref="Network.Data.Rest.Requests.GenericRequestFactory"/>.</returns>
        ''' <remarks>This operation assembles the request based on <see cref="GetRequestFormatParameters"/>.</remarks>
        Protected Function GetListRequest() As Object
            Dim listRequestInfo As DeviceRestComponentRequestInfo = DeviceRestComponent.GetComponentRequestFromObjectType(Me.Platform, Me.ImportedObjectType, Me.ListRequestName)
            ' The platform must define a request with ListRequestName for the imported type.
            If listRequestInfo Is Nothing Then _
                Throw New InvalidOperationException(String.Format("No '{0}' request found for {1}", Me.ListRequestName, Me.ImportedObjectType.FullName))

            Dim requestFormatParameters As Dictionary(Of String, ComponentFormatParameter) = Me.GetRequestFormatParameters(Me.ListRequestName)
            Return Network.Data.Rest.Requests.GenericRequestFactory.CreateRequest(listRequestInfo.GetCreationInfo(requestFormatParameters))
        End Function

        Protected MustOverride ReadOnly Property ListRequestName As String

        Protected MustOverride ReadOnly Property ReadRequestName As String

        ''' <summary>
        ''' Reads the <see cref="Configuration.ImportInfo">import info</see> of the resources of the type <see cref="ImportedObjectType">imported</see> by this handler from the response to a <see cref="GetListRequest">list request</see>.
        ''' </summary>
        ''' <param name="response">The response to the list request</param>
        ''' <returns>The <see cref="List(Of ImportInfo)">list of import info</see> found in the <paramref name="response"/></returns>
        Protected Overridable Function ReadImportInfoFromListRequestResponse(response As RestSharp.IRestResponse) As List(Of IObjectImportInfo)
            Dim result As New List(Of IObjectImportInfo)

            ' The list reply must be a JSON object whose property names are device identifiers.
            ' Content that is not a JSON object makes Parse throw, so a bad reply surfaces as an
            ' exception, not as an empty list.
            Dim json As JObject = JObject.Parse(response.Content)

            For Each jprop As JProperty In json.Properties()
                Dim importInfo As IResourceImportInfo = CreateResourceImportInfo(jprop.Name)
                ' Each property value fills the import info created from its name.
                Braretix.Shared.Properties.ObjectJsonHelper.ReadFromJToken(importInfo, jprop.Value, True)

                result.Add(importInfo)
            Next

            ' Key-based infos are ordered by name with the numeric text comparer; number-based
            ' infos by Number. Other schemes keep the device order.
            Select Case True
                Case GetType(Braretix.Shared.Identity.IKeyBasedIdentification).IsAssignableFrom(Me.ImportInfoType)
                    Dim textComparer As New Braretix.Shared.Tools.NumericTextComparer()
                    result.Sort(Function(x As IResourceImportInfo, y As IResourceImportInfo) textComparer.Compare(x.Name, y.Name))

                Case GetType(Braretix.Shared.Identity.INumberBasedIdentification).IsAssignableFrom(Me.ImportInfoType)
                    result.Sort(Function(x As IResourceImportInfo, y As IResourceImportInfo) Collections.Comparer.Default.Compare(DirectCast(x, Braretix.Shared.Identity.INumberBasedIdentification).Number, DirectCast(y, Braretix.Shared.Identity.INumberBasedIdentification).Number))
            End Select

            Return result
        End Function

        ''' <summary>
        ''' Creates a new <see cref="ImportInfo">import info</see> for the resource identified by the specified device resource identifier.
        ''' </summary>
        ''' <param name="deviceResourceIdentifier">A <see cref="String"/> that contains the identifier of the resource in the device.</param>
        ''' <returns>The <see cref="IResourceImportInfo"/> of the specified device resource.</returns>
        Public Function CreateResourceImportInfo(deviceResourceIdentifier As String) As IResourceImportInfo
            Select Case True
                Case GetType(Braretix.Shared.Identity.IKeyBasedIdentification).IsAssignableFrom(Me.ImportInfoType)
                    Dim name As String = deviceResourceIdentifier

                    ' Key-based import info types need a constructor taking the identifier String.
                    Return Activator.CreateInstance(Me.ImportInfoType, {name})

                Case GetType(Braretix.Shared.Identity.INumberBasedIdentification).IsAssignableFrom(Me.ImportInfoType)
                    ' Throws FormatException when the device lists a non-numeric identifier for a
                    ' number-based type.
                    Dim index As Integer = Integer.Parse(deviceResourceIdentifier)

                    Return Activator.CreateInstance(Me.ImportInfoType, {index})

                Case Else
                    ' Types with neither identification interface cannot be imported by this
                    ' handler.
                    Throw New InvalidOperationException(String.Format("Unable to identify {0} identification scheme.", Me.ImportInfoType.FullName))
            End Select
        End Function

        ''' <inheritdoc/>
        Public Overrides Function IsObjectInProject(importInfo As IObjectImportInfo) As Boolean
            Dim result As Boolean = False

            Select Case True
                ' The case order matters only for a type implementing both identification
                ' interfaces. Here number-based wins, while CreateResourceImportInfo and the list
                ' sort test key-based first.
                Case GetType(Braretix.Shared.Identity.INumberBasedIdentification).IsAssignableFrom(Me.ImportInfoType)
                    result = Me.GetResourceByNumber(DirectCast(importInfo, Braretix.Shared.Identity.INumberBasedIdentification)) IsNot Nothing

                Case GetType(Braretix.Shared.Identity.IKeyBasedIdentification).IsAssignableFrom(Me.ImportInfoType)
                    result = Me.GetResourceByKey(DirectCast(importInfo, Braretix.Shared.Identity.IKeyBasedIdentification)) IsNot Nothing
                    ' Project not found by key but maybe the device project is different so we have to look for the project key in the device
                    If Not result Then
                        ' Fallback by index works only when the device runs this project, because
                        ' the device's stored configuration must refer to this project's
                        ' resources.
                        If MyClass.IsCurrentProjectRunningInDevice() Then
                            Dim resIndex As Integer = -1
                            If MyClass.TryGetResourceIndexFromDevice(importInfo, resIndex) Then
                                result = Me.Project.ResourceManager.GetResourceInfo(Me.ImportedObjectType, resIndex) IsNot Nothing
                            End If
                        End If
                    End If

            End Select

            Return result
        End Function

        ''' <summary>
        ''' Gets the <see cref="ResourceUsageInfo">resource</see> of the type <see cref="ImportHandler.ImportedObjectType">imported</see> by this handler.
        ''' </summary>
        ''' <param name="identification">The <see cref="Braretix.Shared.Identity.INumberBasedIdentification">number-based</see> identification of the resource.</param>
        ''' <returns>The resource identified by the <paramref name="identification"/>, or <b>Nothing</b> if not found.</returns>
        Protected Overridable Function GetResourceByNumber(identification As Braretix.Shared.Identity.INumberBasedIdentification) As ResourceUsageInfo
            Return Me.Project.ResourceManager.GetResourceInfo(Me.ImportedObjectType, identification.Index, True)
        End Function

        ''' <summary>
        ''' Gets the <see cref="ResourceUsageInfo">resource</see> of the type <see cref="ImportHandler.ImportedObjectType">imported</see> by this handler.
        ''' </summary>
        ''' <param name="identification">The <see cref="Braretix.Shared.Identity.IKeyBasedIdentification">key-based</see> identification of the resource.</param>
        ''' <returns>The resource identified by the <paramref name="identification"/>, or <b>Nothing</b> if not found.</returns>
        Protected Overridable Function GetResourceByKey(identification As Braretix.Shared.Identity.IKeyBasedIdentification) As ResourceUsageInfo
            ' Returns the first key match only. GetResourcesByKey returns all of them, so
            ' GetResourceIndexToImport can detect ambiguity.
            Return Me.Project.ResourceManager.GetResources(AddressOf Me.IsResourceSupported, True).FirstOrDefault(Function(r) Me.IsResourceKeyEqualTo(r, identification.Key))
        End Function

        ''' <summary>
        ''' Gets the resources of the type <see cref="ImportHandler.ImportedObjectType">imported</see> by this handler.
        ''' </summary>
        ''' <param name="identification">The <see cref="Braretix.Shared.Identity.IKeyBasedIdentification">key-based</see> identification of the resource.</param>
        ''' <returns>A <see cref="List(Of ResourceUsageInfo)">list of resources</see> identified by the <paramref name="identification"/>.</returns>
        Protected Overridable Function GetResourcesByKey(identification As Braretix.Shared.Identity.IKeyBasedIdentification) As List(Of ResourceUsageInfo)
            Return Me.Project.ResourceManager.GetResources(AddressOf Me.IsResourceSupported, True).Where(Function(r) Me.IsResourceKeyEqualTo(r, identification.Key)).ToList()
        End Function

        ''' <summary>
        ''' When overridden in a descendant, indicates if the specified resource type is supported by this handler.
        ''' </summary>
        ''' <param name="res">The resource instance to test.</param>
        ''' <returns><b>True</b> if the resource type is supported, <b>False</b> otherwise.</returns>
        Protected Overridable Function IsResourceSupported(res As ResourceUsageInfo) As Boolean
            Return Me.ImportedObjectType.IsAssignableFrom(res.GetType)
        End Function

        ''' <summary>
        ''' Tests if a resource has a specific key.
        ''' </summary>
        ''' <param name="res">The resource to test.</param>
        ''' <param name="key">The key to compare to the <paramref name="res">resource</paramref> key.</param>
        ''' <returns><b>True</b> if the <paramref name="res">resource</paramref> key is equal to the <paramref name="key"/>, <b>False</b> otherwise.</returns>
        Protected Function IsResourceKeyEqualTo(res As ResourceUsageInfo, key As String) As Boolean
            Dim resKey As String = Nothing
            If Not MyClass.TryGetResourceKey(res, resKey) Then Return False

            ' A resource whose key cannot be obtained never matches any key.
            Return KeyBasedResourceImportInfo.AreKeysEqual(resKey, key)
        End Function

        ''' <summary>
        ''' When overridden in a descendant, tries to get the key of a resource.
        ''' </summary>
        ''' <param name="res">The resource from which to get the key.</param>
        ''' <param name="key">A <see cref="String"/> that represents the resource key.</param>
        ''' <returns><b>True</b> if the <paramref name="res">resource</paramref> key was identified, <b>False</b> otherwise.</returns>
        Public Overridable Function TryGetResourceKey(res As ResourceUsageInfo, ByRef key As String) As Boolean
            Return KeyBasedResourceImportInfo.TryGetResourceKey(res, key)
        End Function

        ''' <summary>
        ''' Sets the key of a resource.
        ''' </summary>
        ''' <param name="res">The resource to set the key.</param>
        ''' <param name="key">The key to set to the resource.</param>
        Protected Overridable Sub SetResourceKey(res As ResourceUsageInfo, key As String)
            ' TypeOf is False for Nothing, so a missing resource also throws here. The
            ' null-conditional only keeps the message from failing.
            If Not TypeOf (res) Is Braretix.Shared.Identity.IIdentityKeyAware Then _
                Throw New InvalidOperationException(String.Format("Resource of type '{0}' cannot have its key changed", res?.GetType.FullName))

            DirectCast(res, Braretix.Shared.Identity.IIdentityKeyAware).SetKey(key)
        End Sub

        ''' <inheritdoc/>
        Public Overrides Sub ImportObject(importInfo As IObjectImportInfo, cancellationToken As System.Threading.CancellationToken)
            ' Check if importing this resource is possible
            If Not Me.ImportInfoType.IsInstanceOfType(importInfo) Then _
                Throw New ArgumentException(String.Format("Object of type '{0}' cannot be imported using an handler of type '{1}'", importInfo?.GetType().FullName, Me.GetType().FullName))

            ' Reached only for non-null infos of ImportInfoType, since IsInstanceOfType is False
            ' for Nothing.
            Me.ImportResourceFromDevice(DirectCast(importInfo, IResourceImportInfo))
        End Sub

        ''' <summary>
        ''' Imports a resource from device.
        ''' </summary>
        ''' <param name="importInfo">The resource import info that contains information to identify the resource to import.</param>
        Private Sub ImportResourceFromDevice(importInfo As IResourceImportInfo)
            ' Checked first because choosing the index and reading both need the device.
            If Not Me.Project.DevicePlatform.DeviceIsOnline Then _
                Throw New InvalidOperationException("Device unreachable")

            Dim resIndex As Integer = Me.GetResourceIndexToImport(importInfo)
            Dim isNewResource As Boolean = False

            ' The index is settled before the resource is fetched or created, so a new resource is
            ' created directly at the reserved index.
            Dim resToImport As AdvancedConfigurableResource = Me.GetOrCreateResource(resIndex, isNewResource)

            If resToImport Is Nothing Then _
                Throw New InvalidOperationException("Resource could not be created or found")

            Me.ImportIntoResource(importInfo, resToImport, isNewResource)
        End Sub

        ''' <summary>
        ''' Resumes reading of resource from its <paramref name="importInfo"/> in <paramref name="resToImport"/> that already exist or has just been created in project.
        ''' </summary>
        ''' <param name="importInfo">The import info that shall be used to read the resource into the project</param>
        ''' <param name="resToImport">The resource into which the resource shall be read</param>
        ''' <param name="isNewResource"><b>True</b> when datas of the resource has to be read from the database. <b>False</b> to read datas directly from the resource</param>
        Public Sub ImportIntoResource(importInfo As IResourceImportInfo, resToImport As AdvancedConfigurableResource, isNewResource As Boolean)
            Try
                ' Save runs inside the Try, so a failing Save also leads to Cancel. A new resource
                ' is not saved here.
                If Not isNewResource Then resToImport.Save()

                ' Resume importing resource
                Me.InternalImportIntoResource(importInfo, resToImport)
            Catch ex As Exception
                ' Cancel the import
                If isNewResource Then
                    ' A resource created for this import is deleted on failure. An existing one is
                    ' only cancelled.
                    DirectCast(resToImport, ResourceUsageInfo).Delete()
                Else
                    resToImport.Cancel()
                End If

                ' Rethrows with the original stack after rollback.
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Resumes reading of resource from its <paramref name="importInfo"/> in <paramref name="res"/> into the project.
        ''' </summary>
        ''' <param name="importInfo">The import info that shall be used to read the resource into the project.</param>
        ''' <param name="res">The resource into which the resource shall be read.</param>
        Protected Overridable Sub InternalImportIntoResource(importInfo As IResourceImportInfo, res As AdvancedConfigurableResource)
            Me.PrepareResourceForReading(importInfo, res)
            ' Import the resource from device
            Me.ReadResourceFromDevice(importInfo, res)
        End Sub

        ''' <summary>
        ''' Gets or creates an <see cref="AdvancedConfigurableResource"/>.
        ''' </summary>
        ''' <param name="index">The index of the resource to get or to create.</param>
        ''' <param name="isNew"><b>True</b> if the resource was created, <b>False</b> if it already exist.</param>
        ''' <returns>The created <see cref="AdvancedConfigurableResource">resource</see>.</returns>
        Protected Overridable Function GetOrCreateResource(index As Integer, ByRef isNew As Boolean) As AdvancedConfigurableResource
            ' Zero is accepted; only negative indexes are rejected.
            If index < 0 Then _
                Throw New ArgumentException("Resource index must be a positive number")

            Dim result As AdvancedConfigurableResource = Me.Project.ResourceManager.GetResourceInfo(Me.ImportedObjectType, index)

            If result IsNot Nothing Then
                isNew = False
            Else
                isNew = True

                result = Me.Project.ResourceManager.CreateInactiveResource(Me.ImportedObjectType, index)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Gets the number of the resource to import based on the specified import info.
        ''' </summary>
        ''' <param name="importInfo">The resource import info object that contains information to identify the resource to import.</param>
        ''' <returns>The resource index.</returns>
        Protected Overridable Function GetResourceIndexToImport(importInfo As IResourceImportInfo) As Integer
            Select Case True
                Case TypeOf importInfo Is Braretix.Shared.Identity.INumberBasedIdentification
                    ' Number-based indexes are returned unchecked. A negative one is rejected
                    ' later by GetOrCreateResource.
                    Return DirectCast(importInfo, Braretix.Shared.Identity.INumberBasedIdentification).Index

                Case TypeOf importInfo Is Braretix.Shared.Identity.IKeyBasedIdentification
                    Dim keyBased As Braretix.Shared.Identity.IKeyBasedIdentification = DirectCast(importInfo, Braretix.Shared.Identity.IKeyBasedIdentification)
                    Dim resources As List(Of ResourceUsageInfo) = Me.GetResourcesByKey(keyBased)

                    Select Case True
                        Case resources.Count = 1
                            ' Found 1 resource, this is an update
                            Return resources(0).Index

                        ' Several project resources share the key, so no index can be chosen and
                        ' the import is refused. The message uses the key property's display name
                        ' when the resource exposes exactly one key-related property.
                        Case resources.Count > 1
                            Dim keyPropertyDisplayName As String = "key"
                            If TypeOf resources(0) Is Braretix.Shared.Properties.IObjectPropertyContainerIdentityKeyDriven AndAlso
                                TypeOf resources(0) Is Braretix.Shared.Identity.IIdentityKeyAware Then
                                Dim props As List(Of Braretix.Shared.Properties.ObjectProperty) = DirectCast(resources(0), Braretix.Shared.Properties.IObjectPropertyContainerIdentityKeyDriven).GetKeyRelatedProperties()
                                If props.Count = 1 Then
                                    keyPropertyDisplayName = props(0).DisplayName.ToLower
                                End If
                            End If
                            Throw New InvalidOperationException(String.Format("Identification ambiguity. Multiple resources found in the project with {0} '{1}'.", keyPropertyDisplayName, keyBased.Key))

                        Case Else
                            ' No project resource has the key. A device running this same project
                            ' may still map the key to an index through its stored configuration.
                            Dim isRunningInDevice As Boolean = MyClass.IsCurrentProjectRunningInDevice()

                            ' Project not found by key but maybe the device project is different so we have to look for the project key in the device
                            Dim resIndex As Integer = -1
                            ' TryGetResourceIndexFromDevice runs only when the device runs this
                            ' project, because AndAlso short-circuits. The mapped index counts
                            ' only if the project already holds a resource there.
                            If isRunningInDevice AndAlso MyClass.TryGetResourceIndexFromDevice(importInfo, resIndex) AndAlso Me.Project.ResourceManager.GetResourceInfo(Me.ImportedObjectType, resIndex, True) IsNot Nothing Then
                                ' The resource is known by the device with the resource index returned by the try get method
                                ' This is an update
                                Return resIndex
                            Else

                                ' Found 0 resource, this is a creation
                                Return Me.GetNextResourceIndex(isRunningInDevice)
                            End If
                    End Select

                Case Else
                    Throw New ArgumentException("Resource identification scheme not supported")
            End Select
        End Function

        ''' <summary>
        ''' Gets the next resource index to use when importing the resource into this project.
        ''' </summary>
        ''' <param name="mustNotBeKnownByDevice"><b>True</b> to force the index to not be already known by device, <b>False</b> otherwise.</param>
        ''' <returns>The index of the resource.</returns>
        Private Function GetNextResourceIndex(mustNotBeKnownByDevice As Boolean) As Integer
            ' The first candidate only has to be free in the project. Device indexes are checked
            ' only when requested. Example: the project's first free index is 3 and the device
            ' already knows {3, 4}. The inner loop skips to 5, and the helper is asked for the
            ' first available index from 5. If the project also uses 5, the helper returns a later
            ' index, and the outer loop checks that against the device list again.
            Dim autoIncrementer As CodeLibrary.AutoIncrementHelper = GetAutoIncrementHelper()
            Dim nextIndex As Integer = autoIncrementer.AutoIncrement(CodeLibrary.AutoIncrementMode.ToNew, Me.ImportedObjectType, -1)
            If mustNotBeKnownByDevice Then
                Dim deviceIndexes As List(Of Integer) = MyClass.GetKnownDeviceResourceIndexes()
                While deviceIndexes.Contains(nextIndex)
                    Dim nextDeviceIndexTry As Integer = nextIndex + 1
                    While deviceIndexes.Contains(nextDeviceIndexTry)
                        nextDeviceIndexTry += 1
                    End While

                    Try
                        nextIndex = autoIncrementer.AutoIncrement(CodeLibrary.AutoIncrementMode.ToNew, Me.ImportedObjectType, nextDeviceIndexTry)
                    Catch ex As NoMoreResourceAvailableException
                        ' When the project has no free index at or above the device-free
                        ' candidate, the search restarts ignoring the device. The returned index
                        ' is then only free in the project and may be one the device already
                        ' knows.
                        Return Me.GetNextResourceIndex(False)
                    End Try
                End While
            End If

            Return nextIndex
        End Function

        ''' <summary>
        ''' Gets the autoincrement helper for the current project.
        ''' </summary>
        ''' <returns>The current project autoincrement helper</returns>
        Protected Overridable Function GetAutoIncrementHelper() As CodeLibrary.AutoIncrementHelper
            Return Me.Platform.CreateAutoIncrementHelper(Me.Project)
        End Function

        ''' <summary>
        ''' Tries to get a resource index from the device if the device project is the same as this project.
        ''' </summary>
        ''' <param name="importInfo">The resource import info that contains information to identify the resource to import.</param>
        ''' <param name="index">The index of the resource.</param>
        ''' <returns><b>True</b> if the resource was found in the device, <b>False</b> otherwise.</returns>
        Private Function TryGetResourceIndexFromDevice(importInfo As IResourceImportInfo, ByRef index As Integer) As Boolean
            Dim lookupPaths As List(Of String) = Me.GetDeviceGfxConfigurationLookupPaths(importInfo)

            ' Search for Gfx service configurations referencing a lookup path
            Dim deviceGfxConfigurations As List(Of GfxServiceDeviceConfigurationInfo) = Me.GetDeviceGfxConfigurationsReferencingPaths(lookupPaths)

            'If exactly one gfx configuration was found in the device for the resource, an update is being made
            If deviceGfxConfigurations.Count <> 1 Then Return False

            'If we do have a gfx configuration but the resource in project only admit 1 item, don't try to read it's ID and just take the minimum available index for this resource
            If (CInt(Me.Platform.GetResourceMode(Me.ImportedObjectType)) And CInt(DeviceResourceModes.Single Or DeviceResourceModes.SingleFromBoundVariable)) = CInt(DeviceResourceModes.Single Or DeviceResourceModes.SingleFromBoundVariable) Then
                ' For such a type the stored configuration's ID is not parsed. The platform's
                ' minimum index is returned instead.
                index = Me.Platform.GetResourceMinimumIndex(Me.ImportedObjectType)
                Return True
            End If

            Dim importedObjectType As Type = Nothing
            Dim resourceDeviceIndex As Integer = -1

            ' An ID that parses but carries no index (-1) is rejected. The ByRef index is then
            ' left untouched.
            If Me.Platform.TryParseResourceConfigurationId(deviceGfxConfigurations(0).Id, importedObjectType, resourceDeviceIndex) AndAlso resourceDeviceIndex <> -1 Then
                index = resourceDeviceIndex
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Gets the list of valid paths which return a gfx configuration of the resource in the device when requested.
        ''' </summary>
        ''' <param name="importInfo">The resource import info that contains information to identify the resource path.</param>
        ''' <returns>The list of paths referencing fb or gfx configuration of the resource in the device.</returns>
        Protected Overridable Function GetDeviceGfxConfigurationLookupPaths(importInfo As IResourceImportInfo) As List(Of String)
            ' By default a stored configuration matches when it references the absolute URI of
            ' this resource's read request.
            Return New List(Of String)(New String() {Me.GetResourceRequestAbsoluteUri(importInfo, Me.ReadRequestName)})
        End Function

        ''' <summary>
        ''' Gets the list of gfx configuration available in the device which refer to a path in the device.
        ''' </summary>
        ''' <param name="paths">The path of the configuration to get.</param>
        ''' <returns>The list of gfx configuration in the device which refer to a path in the device.</returns>
        Private Function GetDeviceGfxConfigurationsReferencingPaths(paths As List(Of String)) As List(Of GfxServiceDeviceConfigurationInfo)
            Dim result As List(Of GfxServiceDeviceConfigurationInfo) = Me.GetDeviceGfxConfigurations()

            ' Keeps only configurations whose data is a JSON array containing every lookup path,
            ' compared by exact value. An empty path list keeps them all. Data that is not an
            ' array of plain values throws here, and that exception is not caught in this method.
            result.RemoveAll(Function(c As GfxServiceDeviceConfigurationInfo)
                                 Dim array As JArray = JArray.Parse(c.Data)
                                 Dim containsPath As Boolean = True

                                 For Each path As String In paths
                                     If Not array.Any(Function(token As JToken) Object.Equals(DirectCast(token, JValue).Value, path)) Then
                                         containsPath = False
                                         Exit For
                                     End If
                                 Next

                                 Return Not containsPath
                             End Function)

            Return result
        End Function

        ''' <summary>
        ''' Gets the list of gfx configuration available in the device.
        ''' </summary>
        ''' <returns>The list of gfx configuration in the device.</returns>
        Private Function GetDeviceGfxConfigurations() As List(Of GfxServiceDeviceConfigurationInfo)
            Dim result As New List(Of GfxServiceDeviceConfigurationInfo)

            ' Any failure is passed on to the caller: offline device, missing request definition,
            ' or unparsable reply. Callers can thus tell "nothing stored" from "could not ask".
            Dim json As JObject = JObject.Parse(MyClass.ExecuteGfxConfigurationListRequest().Content)
            For Each configToken As JProperty In json.Properties()
                Dim resourceImportedType As Type = Nothing
                Dim resIndex As Integer = -1
                ' Only configurations whose ID parses to this handler's imported type are
                ' kept. Later callers rely on this filtering.
                If Me.Platform.TryParseResourceConfigurationId(configToken.Name, resourceImportedType, resIndex) AndAlso Me.ImportedObjectType Is resourceImportedType Then
                    result.Add(New GfxServiceDeviceConfigurationInfo(configToken.Name, configToken.Value.ToString()))
                End If
            Next

            Return result
        End Function

        ''' <summary>
        ''' Gets the known device resource indexes.
        ''' </summary>
        ''' <returns>The known device resource indexes.</returns>
        Private Function GetKnownDeviceResourceIndexes() As List(Of Integer)
            Dim result As New List(Of Integer)
            ' As above, both MultipleExtended and SingleFromBoundVariable must be set. Each device
            ' configuration then counts as occupying the minimum index of its type, not the index
            ' parsed from its ID.
            Dim mustExtractExtendedDeviceIndex As Boolean = (CInt(Me.Platform.GetResourceMode(Me.ImportedObjectType)) And CInt(DeviceResourceModes.MultipleExtended Or DeviceResourceModes.SingleFromBoundVariable)) = CInt(DeviceResourceModes.MultipleExtended Or DeviceResourceModes.SingleFromBoundVariable)

            For Each deviceConfig As GfxServiceDeviceConfigurationInfo In Me.GetDeviceGfxConfigurations()
                Dim resourceImportedType As Type = Nothing
                Dim resIndex As Integer = -1
                If Me.Platform.TryParseResourceConfigurationId(deviceConfig.Id, resourceImportedType, resIndex) Then
                    If mustExtractExtendedDeviceIndex Then
                        result.Add(Me.Platform.GetResourceMinimumIndex(resourceImportedType))
                    Else
                        result.Add(resIndex)
                    End If
                End If
            Next

            result.Sort()

            Return result
        End Function

        ''' <summary>
        ''' Keeps the configuration list reply for five seconds. The several lookups made while
        ''' importing one resource then share one device round trip.
        ''' </summary>
        Private m_GfxConfigurationListRequestResponse As Braretix.Shared.Runtime.ExpirableInactiveValue(Of RestSharp.IRestResponse) = New Braretix.Shared.Runtime.ExpirableInactiveValue(Of RestSharp.IRestResponse)(TimeSpan.FromSeconds(5))

        ''' <summary>
        ''' Executes the configuration list request.
        ''' </summary>
        ''' <returns>The response to the list request.</returns>
        Private Function ExecuteGfxConfigurationListRequest() As RestSharp.IRestResponse
            If Not Me.Platform.DeviceIsOnline Then
                ' Cleared when offline so that a reply from before a disconnection is not served
                ' after reconnecting.
                m_GfxConfigurationListRequestResponse.Reset()
                Throw New InvalidOperationException("Cannot interact with a device when it is offline")
            End If

            ' Within the lifetime the cached reply is returned without checking whether the device
            ' content changed.
            If m_GfxConfigurationListRequestResponse.IsActive Then Return m_GfxConfigurationListRequestResponse.Value

            ' The platform must define a "List" request for "Configuration". Otherwise this
            ' throws, and GetDeviceGfxConfigurations passes that on to its caller.
            Dim listRequestInfo As DeviceRestComponentRequestInfo = DeviceRestComponent.GetComponentRequestFromName(Me.Platform, "Configuration", "List")
            If listRequestInfo Is Nothing Then _
                Throw New InvalidOperationException("Expecting definition of configuration list request")

            Dim listRequest As Object = Network.Data.Rest.Requests.GenericRequestFactory.CreateRequest(listRequestInfo.GetCreationInfo())

            Dim response As RestSharp.IRestResponse = SendRequestToDevice(listRequest)

            m_GfxConfigurationListRequestResponse.Value = response

            Return response
        End Function

        ''' <summary>
        ''' gets the absolute path of a specific resource request.
        ''' </summary>
        ''' <param name="importInfo">The resource import info which specifies the resource for which to get a request path.</param>
        ''' <param name="requestName">The resource request for which to get the path.</param>
        ''' <returns>The absolute path of the request.</returns>
        Protected Overridable Function GetResourceRequestAbsoluteUri(importInfo As IResourceImportInfo, requestName As String) As String
            Dim resource As Configuration.IP2.IIP2Resource = Nothing

            Select Case True
                Case TypeOf importInfo Is Braretix.Shared.Identity.INumberBasedIdentification
                    Dim numIdentification As Braretix.Shared.Identity.INumberBasedIdentification = DirectCast(importInfo, Braretix.Shared.Identity.INumberBasedIdentification)
                    ' The type needs a constructor taking an Integer and must implement
                    ' IIP2Resource.
                    resource = Activator.CreateInstance(Me.ImportedObjectType, {numIdentification.Index})
                    DirectCast(resource, ResourceUsageInfo).SetResourceManager(Me.Project.ResourceManager, False)

                Case TypeOf importInfo Is Braretix.Shared.Identity.IKeyBasedIdentification
                    Dim keyIdentification As Braretix.Shared.Identity.IKeyBasedIdentification = DirectCast(importInfo, Braretix.Shared.Identity.IKeyBasedIdentification)
                    ' Throwaway instance with index -1 and the imported key, used only to build
                    ' the request URI from the key. The type needs a constructor taking an
                    ' Integer.
                    resource = Activator.CreateInstance(Me.ImportedObjectType, {-1})
                    DirectCast(resource, ResourceUsageInfo).SetResourceManager(Me.Project.ResourceManager, False)
                    MyClass.SetResourceKey(resource, keyIdentification.Key)

                Case Else
                    Throw New ArgumentException("Resource identification scheme not supported")
            End Select

            Return resource.GetComponentRequestAbsoluteUri(requestName)
        End Function

        ''' <summary>
        ''' Same five-second caching as the configuration list, applied to the project comparison
        ''' below.
        ''' </summary>
        Private m_IsCurrentProjectRunningInDevice As Braretix.Shared.Runtime.ExpirableInactiveValue(Of Boolean) = New Braretix.Shared.Runtime.ExpirableInactiveValue(Of Boolean)(TimeSpan.FromSeconds(5))

        Private Function IsCurrentProjectRunningInDevice() As Boolean
            If Not Me.Project.DevicePlatform.DeviceIsOnline Then
                ' Offline always means "not running", and the cached answer is dropped.
                m_IsCurrentProjectRunningInDevice.Reset()
                Return False
            End If

            If m_IsCurrentProjectRunningInDevice.IsActive Then Return m_IsCurrentProjectRunningInDevice.Value

            ' The device project identifier is read through an IP2Program built with number 1.
            Dim deviceProgram As New IP2Program(1, Me.Platform)
            Dim deviceProjectIdentifier As String = deviceProgram.ReadDeviceProjectIdentifier()
            ' Ordinal, case-sensitive comparison of the project identifier with the one stored in
            ' the device.
            Dim result As Boolean = String.Equals(Me.Project.Identifier, deviceProjectIdentifier)
            m_IsCurrentProjectRunningInDevice.Value = result

            Return result
        End Function

        ''' <summary>
        ''' Prepares a resource for it's data to be read during the import operation
        ''' </summary>
        ''' <param name="importInfo">Informations relative to the import of the resource</param>
        ''' <param name="res">The resource on which the informations will be set</param>
        Protected Overridable Sub PrepareResourceForReading(importInfo As IResourceImportInfo, res As AdvancedConfigurableResource)
            ' The key must be on the resource before reading, so that key-based requests address
            ' the right device resource.
            If TypeOf importInfo Is Braretix.Shared.Identity.IKeyBasedIdentification Then
                SetResourceKey(res, DirectCast(importInfo, Braretix.Shared.Identity.IKeyBasedIdentification).Key)
            End If
        End Sub

        ''' <summary>
        ''' Imports resource configuration data from the device into the resource.
        ''' </summary>
        ''' <param name="importInfo">The import info of the resource in the device OR the import info of the item that makes reference to this resource.</param>
        ''' <param name="res">The resource to import from the device.</param>
        Protected Overridable Sub ReadResourceFromDevice(importInfo As IResourceImportInfo, res As AdvancedConfigurableResource)
            Dim config As IResourceConfigurationData = GetResourceConfigurationDataFromDevice(importInfo, res)
            ' A missing or empty configuration aborts the import. ImportIntoResource then deletes
            ' or cancels the resource.
            If config Is Nothing OrElse config.IsEmpty Then _
                Throw New Braretix.Shared.Json.JSonReadException(New JObject(), String.Empty, "No device configuration to read from")

            res.AssignConfigurationData(config, True)
        End Sub

        ''' <summary>
        ''' Gets the data of a resource to import from the device.
        ''' </summary>
        ''' <param name="importInfo">The import info of the resource in the device OR the import info of the item that makes reference to this resource.</param>
        ''' <param name="res">The resource to import</param>
        ''' <returns>A <see cref="IResourceConfigurationData"/> that contains the resource configuration data, or <b>Nothing</b> if not found.</returns>
        Private Function GetResourceConfigurationDataFromDevice(importInfo As IResourceImportInfo, res As AdvancedConfigurableResource) As IResourceConfigurationData
            Dim config As IResourceConfigurationData = Nothing

            ' Prefers the configuration stored in the device. Failing that, the resource's read
            ' requests are sent directly and their replies are packaged as a configuration.
            If Not MyClass.TryReadResourceConfigurationDataFromGfxService(importInfo, res, config) Then
                config = Configuration.IP2.IP2ResourceConfigurationDataHandler.CreateConfigurationDataFromGfxConfiguration(Me.CreateVirtualDeviceGfxConfiguration(DirectCast(res, Configuration.IP2.IIP2Resource)))
            End If

            Return config
        End Function

        ''' <summary>
        ''' Tries to obtain configuration data of a resource from the device by reading from the gfx service.
        ''' </summary>
        ''' <param name="importInfo">The import info of the resource in the device OR the import info of the item that makes reference to this resource.</param>
        ''' <param name="res">The resource to import.</param>
        ''' <param name="data">The resulting device resource configuration data.</param>
        ''' <returns><b>True</b> if the data could be successfully read from the device, otherwise False.</returns>
        Protected Overridable Function TryReadResourceConfigurationDataFromGfxService(importInfo As IResourceImportInfo, res As AdvancedConfigurableResource, ByRef data As IResourceConfigurationData) As Boolean
            Dim resource As AdvancedConfigurableResource = MyClass.GetResourceForReadingFromGfxService(importInfo, res)
            If resource Is Nothing Then Return False

            Dim deviceGfxConfiguration As GfxServiceDeviceConfigurationInfo = Nothing
            If Not MyClass.TryReadResourceConfigurationFromGfxService(DirectCast(resource, Configuration.IP2.IIP2Resource), deviceGfxConfiguration) Then Return False

            data = DirectCast(resource, Configuration.IP2.IIP2Resource).ConfigurationDataHandler.ReadConfigurationDataFromDevice(CType(resource.DevicePlatform, IP2Platform), deviceGfxConfiguration)

            Return True
        End Function

        ''' <summary>
        ''' Gets the resource on which the gfx configuration read operation will take place.
        ''' </summary>
        ''' <param name="importInfo">The resource import info that identifies the resource on which to start the reading.</param>
        ''' <param name="resToImport">The resource that embeds the data to use to find out on which resource the reading will take place.</param>
        ''' <returns>The <see cref="Configuration.Resource">resource</see> identified by the <paramref name="importInfo"/> and the <paramref name="resToImport"/> or <b>Nothing</b> if not found.</returns>
        Private Function GetResourceForReadingFromGfxService(importInfo As Configuration.Import.IResourceImportInfo, resToImport As AdvancedConfigurableResource) As AdvancedConfigurableResource
            Select Case True
                Case TypeOf importInfo Is Braretix.Shared.Identity.INumberBasedIdentification
                    Return resToImport

                ' For key-based imports, the stored configuration belongs to the device index
                ' mapped from the key. This may differ from the index chosen for the import.
                Case TypeOf importInfo Is Braretix.Shared.Identity.IKeyBasedIdentification
                    Dim resIndex As Integer
                    ' Nothing here makes the caller fall back to the direct read requests.
                    If Not Me.TryGetResourceIndexFromDevice(importInfo, resIndex) Then Return Nothing

                    If resIndex = resToImport.Index Then Return resToImport

                    ' Reading uses the project's resource at the device index, or a throwaway
                    ' instance when the project has none. Either way, the data is later assigned
                    ' to resToImport.
                    Dim res As Configuration.IP2.IIP2Resource = Me.Project.ResourceManager.GetResourceInfo(Me.ImportedObjectType, resIndex)
                    If res Is Nothing Then _
                        res = Me.CreateTemporaryResourceForReading(importInfo, resIndex)

                    Return res

                Case Else
                    Throw New InvalidOperationException("Resource identification scheme not supported")
            End Select
        End Function

        ''' <summary>
        ''' Creates a temporary version of a <paramref name="resIndex">resource</paramref> for reading purposes.
        ''' </summary>
        ''' <param name="importInfo">The resource import info that identifies the resource.</param>
        ''' <param name="resIndex">The index of the resource to create.</param>
        ''' <returns>The temporary <see cref="AdvancedConfigurableResource">resource</see></returns>
        Protected Overridable Function CreateTemporaryResourceForReading(importInfo As IResourceImportInfo, resIndex As Integer) As AdvancedConfigurableResource
            Dim res As AdvancedConfigurableResource = Activator.CreateInstance(Me.ImportedObjectType, {resIndex})
            DirectCast(res, ResourceUsageInfo).SetResourceManager(Me.Project.ResourceManager, False)
            If TypeOf importInfo Is Braretix.Shared.Identity.IKeyBasedIdentification Then
                MyClass.SetResourceKey(res, DirectCast(importInfo, Braretix.Shared.Identity.IKeyBasedIdentification).Key)
            End If

            Return res
        End Function

        ''' <summary>
        ''' Tries to read resource configuration object from gfx config service.
        ''' </summary>
        ''' <param name="res">The resource to read configuration from gfx service.</param>
        ''' <param name="deviceGfxConfiguration">Wil be filled with the gfx configuration using configuration property id as the gfx configuration id</param>
        ''' <returns><b>True</b> if the stored resource configuration read operation was successful, <b>False</b> otherwise.</returns>
        Private Function TryReadResourceConfigurationFromGfxService(res As Configuration.IP2.IIP2Resource, ByRef deviceGfxConfiguration As GfxServiceDeviceConfigurationInfo) As Boolean
            Dim dataHandler As Configuration.IP2.IP2ResourceConfigurationDataHandler = res.ConfigurationDataHandler
            ' Only the first read request recognised as a gfx read is used. No such request means
            ' False.
            Dim readRequest As Configuration.IP2.Synchronization.IP2ConfigurationRequest = res.ProvideReadRequests().FirstOrDefault(Function(r) dataHandler.IsGfxReadRequest(r))
            If readRequest IsNot Nothing Then
                Try
                    ' The reply must be a JSON object with a property named after the resource ID.
                    ' Any exception here is swallowed and reported as False, which triggers the
                    ' fallback read.
                    Dim propJObj As JToken = JObject.Parse(MyClass.SendRequestToDevice(Network.Data.Rest.Requests.GenericRequestFactory.CreateRequest(readRequest.Data)).Content).GetValue(res.Id)
                    If propJObj IsNot Nothing Then
                        deviceGfxConfiguration = New GfxServiceDeviceConfigurationInfo(res.Id, propJObj.ToString)
                        Return True
                    End If

                Catch ex As Exception
                End Try
            End If

            Return False
        End Function

        ''' <summary>
        ''' Creates a virtual gfx configuration with configuration of a resource read from device.
        ''' </summary>
        ''' <param name="res">The resource to read.</param>
        ''' <returns>The virtual gfx configuration.</returns>
        Protected Function CreateVirtualDeviceGfxConfiguration(res As Configuration.IP2.IIP2Resource) As GfxServiceDeviceConfigurationInfo
            Dim gfxConfigurationData As New Dictionary(Of Configuration.IP2.Synchronization.IP2ConfigurationRequest, RestSharp.IRestResponse)

            Me.GatherGfxConfigurationData(res, gfxConfigurationData)

            ' At least one request/response pair is needed to build a configuration.
            If gfxConfigurationData.Count = 0 Then _
                Throw New InvalidOperationException("No data was gathered from the device.")

            Dim requestPackager As New Configuration.IP2.Synchronization.IP2GfxConfigurationRequestPackager(CType(DirectCast(res, AdvancedConfigurableResource).DevicePlatform, IP2Platform))
            ' All gathered replies are packaged under the resource's ID, as if the device had
            ' stored them.
            Return New GfxServiceDeviceConfigurationInfo(res.Id, requestPackager.PackageReadRequestResponses(res.Id, gfxConfigurationData))
        End Function

        ''' <summary>
        ''' Stores the requests which could be used to read the <paramref name="res">resource configuration data</paramref> in the device
        ''' </summary>
        ''' <param name="res">The resource for which the requests configuration will be stored</param>
        ''' <param name="data">A <see cref="Dictionary(Of RouteInfo, RestSharp.IRestResponse)">Dictionary</see> which
        ''' contains the requests and their responses.</param>
        ''' <remarks>This operation uses the <see cref="ReadRequestName"/> to gather the data for the configuration.</remarks>
        Protected Overridable Sub GatherGfxConfigurationData(res As Configuration.IP2.IIP2Resource, data As Dictionary(Of Configuration.IP2.Synchronization.IP2ConfigurationRequest, RestSharp.IRestResponse))
            MyClass.GatherDataFromRequest(res, Me.ReadRequestName, data)
        End Sub

        Protected Sub GatherDataFromRequest(res As Configuration.IP2.IIP2Resource, requestName As String, data As Dictionary(Of Configuration.IP2.Synchronization.IP2ConfigurationRequest, RestSharp.IRestResponse))
            Dim request As Configuration.IP2.Synchronization.IP2ConfigurationRequest = res.CreateDeviceConfigurationReadRequest(requestName)
            Dim response As RestSharp.IRestResponse = MyClass.SendRequestToDevice(Network.Data.Rest.Requests.GenericRequestFactory.CreateRequest(request.Data))

            ' Dictionary.Add throws if an equal request is already present. Overrides gathering
            ' several requests must therefore supply distinct ones.
            data.Add(request, response)
        End Sub

        Protected Sub GatherDataFromRequest(res As Configuration.IP2.IIP2Resource, requestName As String, objectToRead As Object, data As Dictionary(Of Configuration.IP2.Synchronization.IP2ConfigurationRequest, RestSharp.IRestResponse))
            Dim request As Configuration.IP2.Synchronization.IP2ConfigurationRequest = res.CreateDeviceConfigurationReadRequest(requestName, objectToRead)
            Dim response As RestSharp.IRestResponse = MyClass.SendRequestToDevice(Network.Data.Rest.Requests.GenericRequestFactory.CreateRequest(request.Data))

            data.Add(request, response)
        End Sub

    End Class
End Namespace
