' Builds REST requests that write configuration, upload files, read and delete configuration for
' IP2 resources, and supplies the ids, URI placeholder values and runtime objects those requests
' use. Each named request builder looks up a request description in the device template through
' DeviceRestComponent. It then fills a creation info from format parameters taken from the
' resource, and for some overloads from a second object. Finally it attaches a body, or none, and
' wraps the result with an IP2ResourceConfigurationContext in an IP2ConfigurationRequest. The
' unnamed read and delete builders hand the work to IP2GfxConfigurationRequestPackager instead.
' Most methods cast the resource to AdvancedConfigurableResource, so a resource of another type
' ends in an InvalidCastException.
Imports System.Runtime.CompilerServices
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates.Extensions
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Resource.Extensions
    ''' <summary>
    ''' Defines extension methods for <see cref="IIP2Resource"/>.
    ''' </summary>
    Public Module IP2ResourceExtensions

#Region " Configuration-Related Methods "

        ''' <summary>
        ''' Creates a new device configuration REST request for writing this <see cref="IIP2Resource"/> object.
        ''' </summary>
        ''' <returns>An <see cref="IP2ConfigurationRequest"/> instance.</returns>
        <Extension()>
        Public Function CreateDeviceConfigurationWriteRequest(ByVal thisResource As IIP2Resource) As IP2ConfigurationRequest

            ' Unlike the named overloads, this one looks the request up by component and request
            ' name ("Configuration", "Write") rather than from the resource object. It also passes
            ' the resource itself to GetCreationInfo instead of a merged parameter dictionary.
            Dim requestInfo = DeviceRestComponent.GetComponentRequestFromName(DirectCast(thisResource, AdvancedConfigurableResource).DevicePlatform,
                                                                              "Configuration",
                                                                              "Write")
            ' A Nothing return tells the caller that the device template defines no such request;
            ' no exception is raised.
            If requestInfo Is Nothing Then
                Return Nothing
            End If

            ' Create the request creation info
            Dim requestCreationInfo = requestInfo.GetCreationInfo(thisResource)
            ' The body here is always JSON, written without a writer resolver, whatever encoding
            ' the request description declares. The named overloads honour the declared encoding
            ' through CreateDeviceConfigurationWriteRequestBody.
            requestCreationInfo.Body = New SimpleBodyCreationInfo(ObjectJsonHelper.WriteToJson(thisResource), Braretix.Network.Data.Rest.Enumerations.BodyType.JsonString)

            ' Create the request context
            Dim requestContext As New IP2ResourceConfigurationContext(thisResource)

            ' Create the request itself
            Return New IP2ConfigurationRequest(requestCreationInfo, requestContext)
        End Function

        ''' <summary>
        ''' Creates a new device configuration REST request for writing this <see cref="IIP2Resource"/> object.
        ''' </summary>
        ''' <returns>An <see cref="IP2ConfigurationRequest"/> instance.</returns>
        <Extension()>
        Public Function CreateDeviceConfigurationWriteRequest(ByVal thisResource As IIP2Resource,
                                                              ByVal requestName As String,
                                                              ByVal writerResolver As Braretix.Shared.ObjectWrite.ObjectWriterResolver) As IP2ConfigurationRequest

            ' Writes the resource itself, so the parameter merge in the next overload is skipped,
            ' because objectToWrite Is thisResource.
            Return CreateDeviceConfigurationWriteRequest(thisResource, requestName, thisResource, writerResolver)
        End Function

        ''' <summary>
        ''' Creates a new device configuration REST request for writing the specified object using the specified request name.
        ''' </summary>
        ''' <returns>An <see cref="IP2ConfigurationRequest"/> instance.</returns>
        <Extension()>
        Public Function CreateDeviceConfigurationWriteRequest(ByVal thisResource As IIP2Resource,
                                                              ByVal requestName As String,
                                                              ByVal objectToWrite As Object,
                                                              ByVal writerResolver As Braretix.Shared.ObjectWrite.ObjectWriterResolver) As IP2ConfigurationRequest

            ' Checked first, so a null object fails before any template lookup; the three-argument
            ' read overload, by contrast, accepts Nothing.
            If objectToWrite Is Nothing Then Throw New ArgumentNullException("objectToWrite", $"{NameOf(objectToWrite)} can't be null")

            ' Build Request Info
            Dim requestInfo = DeviceRestComponent.GetComponentRequestFromObject(DirectCast(thisResource, AdvancedConfigurableResource).DevicePlatform, thisResource, requestName)
            ' No request with this name exists for the resource in the device template: return
            ' Nothing rather than throw.
            If requestInfo Is Nothing Then
                Return Nothing
            End If

            ' Obtain creation info
            Dim formatParameters As New Dictionary(Of String, ComponentFormatParameter)(thisResource.FormatParameters)
            ' Copying into a new dictionary leaves thisResource.FormatParameters unchanged. On a
            ' clash the resource's parameters win: a key from objectToWrite is added only when
            ' absent, so if both supply "id", the resource's "id" is kept. The merge runs only
            ' when objectToWrite is a separate object that provides format parameters.
            If Not objectToWrite Is thisResource AndAlso TypeOf objectToWrite Is IComponentFormatParameterProvider Then
                For Each param As KeyValuePair(Of String, ComponentFormatParameter) In DirectCast(objectToWrite, IComponentFormatParameterProvider).FormatParameters
                    If Not formatParameters.ContainsKey(param.Key) Then formatParameters.Add(param.Key, param.Value)
                Next
            End If
            ' GetCreationInfo receives the merged parameters, so values from either the resource
            ' or the written object reach the request creation info.
            Dim requestCreationInfo = requestInfo.GetCreationInfo(formatParameters)

            ' Set the request information
            requestCreationInfo.Body = CreateDeviceConfigurationWriteRequestBody(objectToWrite, requestInfo, writerResolver)

            ' Create the request context
            Dim requestContext As New IP2ResourceConfigurationContext(thisResource)

            ' Create the request
            Return New IP2ConfigurationRequest(requestCreationInfo, requestContext)
        End Function

        ''' <summary>
        ''' Chooses the body serializer from the encoding declared on the request description. The
        ''' resolver is passed through to the XML or JSON helper that writes objectToWrite.
        ''' </summary>
        Private Function CreateDeviceConfigurationWriteRequestBody(ByVal objectToWrite As Object,
                                                                   ByVal writeRequestInfo As DeviceRestComponentRequestInfo,
                                                                   ByVal writerResolver As Braretix.Shared.ObjectWrite.ObjectWriterResolver) As SimpleBodyCreationInfo

            Select Case writeRequestInfo.Encoding
                Case Network.Data.Rest.Enumerations.BodyType.EncodeObjectInXml
                    Return New SimpleBodyCreationInfo(ObjectXmlHelper.WriteToXml(objectToWrite, writerResolver),
                                                      Network.Data.Rest.Enumerations.BodyType.XmlString)

                Case Network.Data.Rest.Enumerations.BodyType.EncodeObjectInJson
                    Return New SimpleBodyCreationInfo(ObjectJsonHelper.WriteToJson(objectToWrite, writerResolver),
                                                      Network.Data.Rest.Enumerations.BodyType.JsonString)

                Case Else
                    ' Any encoding other than the two object-encoding values throws here, so a
                    ' write request is never returned with a body of an unsupported kind.
                    Throw New InvalidOperationException($"{writeRequestInfo.Encoding} is not a supported encoding for resource configuration.")
            End Select
        End Function

        ''' <summary>
        ''' Uses the template request named "WriteFile"; call the four-argument overload when the
        ''' upload request has another name.
        ''' </summary>
        <Extension()>
        Public Function CreateDeviceConfigurationWriteFileRequest(ByVal thisResource As IIP2Resource,
                                                                  ByVal filename As String,
                                                                  ByVal data As Byte()) As IP2ConfigurationRequest
            Return CreateDeviceConfigurationWriteFileRequest(thisResource, filename, data, "WriteFile")
        End Function

        <Extension()>
        Public Function CreateDeviceConfigurationWriteFileRequest(ByVal thisResource As IIP2Resource,
                                                                  ByVal filename As String,
                                                                  ByVal data As Byte(),
                                                                  ByVal requestName As String) As IP2ConfigurationRequest

            ' Build Request Info
            Dim requestInfo = DeviceRestComponent.GetComponentRequestFromObject(DirectCast(thisResource, AdvancedConfigurableResource).DevicePlatform, thisResource, requestName)
            ' Returns Nothing when the template has no such request for this resource.
            If requestInfo Is Nothing Then
                Return Nothing
            End If

            ' Set Request Creation Info
            Dim formatParameters As New Dictionary(Of String, ComponentFormatParameter)(thisResource.FormatParameters)
            ' Dictionary.Add throws ArgumentException if the resource's own parameters already
            ' contain "filename", so they must not use that key. Otherwise the file name becomes
            ' available to GetCreationInfo as the "filename" parameter.
            formatParameters.Add("filename", New ComponentFormatParameter(filename))
            Dim requestCreationInfo = requestInfo.GetCreationInfo(formatParameters)
            ' The body is multipart with exactly one part, which holds the file bytes.
            requestCreationInfo.Body = New MultiPartBodyCreationInfo({GetBodyPartCreationInfo(filename, data, requestInfo)})

            ' Create the request context
            Dim requestContext As New IP2ResourceConfigurationContext(thisResource)

            ' Create the request
            Return New IP2ConfigurationRequest(requestCreationInfo, requestContext)
        End Function

        ''' <summary>
        ''' Builds the single multipart part, named "path", which carries the file name and the raw
        ''' bytes.
        ''' </summary>
        Private Function GetBodyPartCreationInfo(ByVal filename As String,
                                                 ByVal data As Byte(),
                                                 ByVal writeRequestInfo As DeviceRestComponentRequestInfo) As BodyPartCreationInfo
            Dim contentType As String = Nothing

            ' When the request description declares a Content-Type header, its value is given to
            ' the part. Otherwise the constructor without a content type is used.
            If writeRequestInfo.Headers.TryGetValue("Content-Type", contentType) Then
                Return New BodyPartCreationInfo("path", filename, data, contentType)
            Else
                Return New BodyPartCreationInfo("path", filename, data)
            End If
        End Function

        ''' <summary>
        ''' Creates a new device configuration REST request for reading this <see cref="IIP2Resource"/> object.
        ''' </summary>
        ''' <returns>An <see cref="IP2ConfigurationRequest"/> instance.</returns>
        <Extension()>
        Public Function CreateDeviceConfigurationReadRequest(ByVal thisResource As IIP2Resource) As IP2ConfigurationRequest

            ' An unnamed read is packaged by IP2GfxConfigurationRequestPackager for the resource's
            ' platform, not by the template lookup that the named overloads use.
            Dim packager As New IP2GfxConfigurationRequestPackager(DirectCast(thisResource, AdvancedConfigurableResource).DevicePlatform)
            Return packager.PackageReadRequest(thisResource)
        End Function


        ''' <summary>
        ''' Creates a new device configuration REST request for reading this <see cref="IIP2Resource"/> object.
        ''' </summary>
        ''' <param name="thisResource">This resource.</param>
        ''' <returns>An <see cref="IP2ConfigurationRequest"/> instance.</returns>
        <Extension()>
        Public Function CreateDeviceConfigurationReadRequest(ByVal thisResource As IIP2Resource, ByVal requestName As String) As IP2ConfigurationRequest
            ' Passing Nothing as objectToRead means only the resource's own format parameters are
            ' used.
            Return CreateDeviceConfigurationReadRequest(thisResource, requestName, Nothing)
        End Function

        ''' <summary>
        ''' Creates a new device configuration REST request for reading this <see cref="IIP2Resource"/> object.
        ''' </summary>
        ''' <param name="thisResource">This resource.</param>
        ''' <param name="objectToRead">The object to read.</param>
        ''' <returns>An <see cref="IP2ConfigurationRequest"/> instance.</returns>
        <Extension()>
        Public Function CreateDeviceConfigurationReadRequest(ByVal thisResource As IIP2Resource, ByVal requestName As String, ByVal objectToRead As Object) As IP2ConfigurationRequest

            ' Build Request Info
            Dim requestInfo = DeviceRestComponent.GetComponentRequestFromObject(DirectCast(thisResource, AdvancedConfigurableResource).DevicePlatform, thisResource, requestName)
            If requestInfo Is Nothing Then
                Return Nothing
            End If

            ' Obtain creation info
            Dim formatParameters As New Dictionary(Of String, ComponentFormatParameter)(thisResource.FormatParameters)
            ' Same merge rule as for writes: the resource's parameters come first, and extra keys
            ' from objectToRead are added only when not already present. Here objectToRead may be
            ' Nothing, in which case the merge is skipped.
            If Not objectToRead Is Nothing AndAlso Not objectToRead Is thisResource AndAlso TypeOf objectToRead Is IComponentFormatParameterProvider Then
                For Each param As KeyValuePair(Of String, ComponentFormatParameter) In DirectCast(objectToRead, IComponentFormatParameterProvider).FormatParameters
                    If Not formatParameters.ContainsKey(param.Key) Then formatParameters.Add(param.Key, param.Value)
                Next
            End If
            Dim requestCreationInfo = requestInfo.GetCreationInfo(formatParameters)

            ' Set the request information
            requestCreationInfo.Body = Nothing

            ' Create the request context
            Dim requestContext As New IP2ResourceConfigurationContext(thisResource)

            ' Create the request
            Return New IP2ConfigurationRequest(requestCreationInfo, requestContext)
        End Function

        ''' <summary>
        ''' Creates a new device configuration REST request for deleting this <see cref="IIP2Resource"/> object.
        ''' </summary>
        ''' <returns>An <see cref="IP2ConfigurationRequest"/> instance.</returns>
        <Extension()>
        Public Function CreateDeviceConfigurationDeleteRequest(ByVal thisResource As IIP2Resource) As IP2ConfigurationRequest

            ' An unnamed delete, like an unnamed read, goes through the packager for the
            ' resource's platform.
            Dim packager As New IP2GfxConfigurationRequestPackager(DirectCast(thisResource, AdvancedConfigurableResource).DevicePlatform)
            Return packager.PackageDeleteRequest(thisResource)
        End Function

        ''' <summary>
        ''' Creates a new device configuration REST request for deleting this <see cref="IIP2Resource"/> object.
        ''' </summary>
        ''' <returns>An <see cref="IP2ConfigurationRequest"/> instance.</returns>
        <Extension()>
        Public Function CreateDeviceConfigurationDeleteRequest(ByVal thisResource As IIP2Resource, ByVal requestName As String) As IP2ConfigurationRequest

            ' Build Request Info
            Dim requestInfo = DeviceRestComponent.GetComponentRequestFromObject(DirectCast(thisResource, AdvancedConfigurableResource).DevicePlatform, thisResource, requestName)
            ' Returns Nothing when the named delete request is not defined for this resource.
            If requestInfo Is Nothing Then
                Return Nothing
            End If

            ' Create the request creation info
            Dim requestCreationInfo = requestInfo.GetCreationInfo(thisResource)

            ' Set the request information
            requestCreationInfo.Body = Nothing

            ' Create the request context
            Dim requestContext As New IP2ResourceConfigurationContext(thisResource)

            ' Create the request
            Return New IP2ConfigurationRequest(requestCreationInfo, requestContext)
        End Function

        ''' <summary>
        ''' Joins the device resource name and the display index with a hyphen, the shape that
        ''' TryParseResourceConfigurationId splits at its last hyphen. For example, a name "Zone"
        ''' with display index 3 gives "Zone-3".
        ''' </summary>
        <Extension()>
        Public Function GetResourceConfigurationId(ByVal thisResource As IIP2Resource) As String
            Dim resource = DirectCast(thisResource, AdvancedConfigurableResource)
            Return resource.GetDeviceResourceName() & "-" & resource.GetIndexToDisplay()
        End Function

        ''' <summary>
        ''' Splits the id into a name and an optional number. It then searches the platform's device
        ''' template for a REST component whose device resource name matches that name, ignoring
        ''' case, and which has an associated resource type. The platform must be an IP2Platform, or
        ''' the cast throws InvalidCastException.
        ''' </summary>
        <Extension()>
        Public Function TryParseResourceConfigurationId(ByVal platform As Platforms.Platform,
                                                        ByVal id As String,
                                                        ByRef resourceType As Type,
                                                        ByRef resourceIndex As Integer) As Boolean

            ' The outputs are reset first, so every False return leaves resourceType as Nothing
            ' and resourceIndex as -1.
            resourceType = Nothing
            resourceIndex = -1
            ' Both alternatives are anchored at the start and at the end of the id. The greedy
            ' name group takes everything up to the last hyphen that is followed by digits and
            ' nothing else. For example, "Zone-A-12" gives name "Zone-A" and number
            ' 12, "Schedule-3" gives "Schedule" and 3, and "Schedule" gives only a name. An empty
            ' id matches neither alternative, so the method returns False. A null id is not caught
            ' here, because Regex.Match throws before the Try block.
            Dim match As Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(id, "^(?:(?<ResourceName>.+)-(?<ResourceNumber>\d+)|(?<ResourceName>.+))$")
            ' Besides the empty id, this fails when a line feed appears anywhere but at the very
            ' end of the id, because "." does not match a newline.
            If Not match.Success Then
                Return False
            End If
            Dim resourceName As String = Nothing
            ' Stays 0 when the id has no numeric suffix, which later gives index -1.
            Dim resourceNumber As Integer = 0
            Try
                resourceName = match.Groups("ResourceName").Value
                If match.Groups("ResourceNumber").Success Then
                    ' CInt throws OverflowException for a digit run above Integer.MaxValue, for
                    ' example "Zone-99999999999"; the Catch turns that into a False result.
                    resourceNumber = CInt(match.Groups("ResourceNumber").Value)
                End If
            Catch ex As Exception
                Return False
            End Try

            ' The first component that matches and has a resource type wins. A component whose
            ' name matches but which has no associated resource type is skipped, and the search
            ' goes on.
            For Each component As DeviceTemplates.DeviceRestComponent In DirectCast(platform, IP2Platform).DeviceTemplate.Components.OfType(Of DeviceTemplates.DeviceRestComponent)()
                If String.Equals(component.DeviceResourceName, resourceName, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim componentResourceType = component.GetAssociatedResourceType(platform)
                    If Not componentResourceType Is Nothing Then
                        resourceType = componentResourceType
                        ' The number is one-based and the index zero-based: "Zone-A-12" gives
                        ' index 11, and an id without a number gives -1.
                        resourceIndex = resourceNumber - 1
                        Return True
                    End If
                End If
            Next

            ' No component matched the name with a resource type, so the outputs keep their reset
            ' values.
            Return False
        End Function

#End Region

#Region " Identity-Related Methods "

        ''' <summary>
        ''' Gets this <see cref="IIP2Resource"/>'s identity key.
        ''' </summary>
        ''' <returns>This <see cref="IIP2Resource"/>'s identity key.</returns>
        <Extension()>
        Public Function GetResourceIdentityKey(ByVal thisResource As IIP2Resource) As String

            ' The interface check decides whether the call is allowed, but the key is read from
            ' the Name property of AdvancedConfigurableResource, so the resource must be both.
            If TypeOf thisResource Is [Shared].Identity.IIdentityKeyProvider Then
                Return DirectCast(thisResource, AdvancedConfigurableResource).Name
            Else
                Throw New ArgumentException($"{thisResource.GetType().FullName} does not implement {NameOf([Shared].Identity.IIdentityKeyProvider)}", "thisResource")
            End If
        End Function

        ''' <summary>
        ''' Sets this <see cref="IIP2Resource"/>'s identity key to the desired value.
        ''' </summary>
        ''' <param name="key">The desired identity key.</param>
        <Extension()>
        Public Sub SetResourceIdentityKey(ByVal thisResource As IIP2Resource, ByVal key As String)

            ' Same pattern: IIdentityKeyAware gates the call and the key is written to Name; any
            ' other resource throws ArgumentException.
            If TypeOf thisResource Is [Shared].Identity.IIdentityKeyAware Then
                DirectCast(thisResource, AdvancedConfigurableResource).Name = key
            Else
                Throw New ArgumentException($"{thisResource.GetType().FullName} does not implement {NameOf([Shared].Identity.IIdentityKeyAware)}", "thisResource")
            End If
        End Sub

        ''' <summary>
        ''' Validates this <see cref="IIP2Resource"/>'s identity key.
        ''' </summary>
        <Extension()>
        Public Sub ValidateResourceIdentityKey(ByVal thisResource As IIP2Resource)

            Try
                ' Only IdentityException is translated into InvalidConfigurationException, with
                ' the original kept as the inner exception; any other exception propagates
                ' unchanged.
                Braretix.Shared.Identity.IdentityKeyValidationHelper.ValidateIdentityKey(thisResource)

            Catch ex As [Shared].Identity.IdentityException
                Throw New InvalidConfigurationException(ex.Message, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Gets this <see cref="IIP2Resource"/>'s identity key siblings.
        ''' <para>
        ''' Returns the objects from the same identity family that belong to the same resource manager,
        ''' <paramref name="thisResource"/> itself included: the uniqueness check counts it.
        ''' </para>
        ''' </summary>
        ''' <param name="thisResource">This <see cref="IIP2Resource"/>.</param>
        ''' <returns>A list of <see cref="[Shared].Identity.IIdentityKeyDriven"/> objects.</returns>
        <Extension()>
        Public Function GetResourceIdentityKeySiblings(ByVal thisResource As IIP2Resource) As List(Of [Shared].Identity.IIdentityKeyDriven)

            ' Siblings are the resources from the same manager whose IdentityFamily equals this
            ' resource's.
            If TypeOf thisResource Is [Shared].Identity.IIdentityKeyDriven Then
                Dim identityFamily = DirectCast(thisResource, [Shared].Identity.IIdentityKeyDriven).IdentityFamily
                Dim result As New List(Of [Shared].Identity.IIdentityKeyDriven)
                Dim manager = DirectCast(thisResource, AdvancedConfigurableResource).ResourceManager
                ' A resource with no manager gets an empty list rather than an exception.
                If Not manager Is Nothing Then
                    result = manager.GetResources(Of [Shared].Identity.IIdentityKeyDriven)(True).Where(
                            Function(k) k.IdentityFamily = identityFamily).ToList()
                End If
                Return result

            Else
                Throw New ArgumentException($"{thisResource.GetType().FullName} does not implement {NameOf([Shared].Identity.IIdentityKeyDriven)}", "thisResource")
            End If
        End Function

        ''' <summary>
        ''' Gets this <see cref="IIP2Resource"/>'s properties which are tagged with 
        ''' <see cref="[Shared].Properties.IdentityKeyRelatedPropertyAttribute"/>.
        ''' </summary>
        ''' <param name="thisResource">This <see cref="IIP2Resource"/>.</param>
        ''' <returns>This <see cref="IIP2Resource"/>'s related properties.</returns>
        ''' <exception cref="ArgumentException">If this object is not an object property container.</exception>
        <Extension()>
        Public Function GetResourceIdentityKeyRelatedProperties(ByVal thisResource As IIP2Resource) As List(Of [Shared].Properties.ObjectProperty)

            ' The interface check gates the call. The properties come from
            ' AdvancedConfigurableResource.Properties and are filtered to those carrying
            ' IdentityKeyRelatedPropertyAttribute, keeping the collection's order.
            If TypeOf thisResource Is [Shared].Properties.IObjectPropertyContainerIdentityKeyDriven Then
                Dim properties As ObjectPropertyCollection(Of ObjectProperty) = DirectCast(thisResource, AdvancedConfigurableResource).Properties

                Return properties.Where(Function(p)
                                            Return p.HasAttribute(Of [Shared].Properties.IdentityKeyRelatedPropertyAttribute)()
                                        End Function).ToList()
            Else
                Throw New ArgumentException($"{thisResource.GetType().FullName} does not implement {NameOf([Shared].Properties.IObjectPropertyContainerIdentityKeyDriven)}", "thisResource")
            End If
        End Function

#End Region

#Region " REST-Related Methods "

        ''' <summary>
        ''' Looks up the named request, substitutes the resource's format parameters into its URI
        ''' and makes the result absolute. The lookup result is used without a Nothing check, so a
        ''' request name the template does not define ends in an exception;
        ''' TryGetComponentRequestAbsoluteUri turns that into False.
        ''' </summary>
        <Extension()>
        Public Function GetComponentRequestAbsoluteUri(ByVal thisResource As IIP2Resource, ByVal requestName As String) As String
            Return DeviceRestComponent.MakeAbsoluteUri(
                DeviceRestComponent.FormatParameters(
                    DeviceRestComponent.GetComponentRequestFromObject(DirectCast(thisResource, AdvancedConfigurableResource).DevicePlatform, thisResource, requestName).Uri, thisResource.FormatParameters))
        End Function

        <Extension()>
        Public Function TryGetComponentRequestAbsoluteUri(ByVal thisResource As IIP2Resource, ByVal requestName As String, ByRef absoluteUri As String) As Boolean
            ' Any exception from the lookup, the substitution or a cast gives False, and
            ' absoluteUri then keeps whatever value the caller passed in.
            Try
                absoluteUri = thisResource.GetComponentRequestAbsoluteUri(requestName)
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        <Extension()>
        Public Function GetComponentFormatParameters(ByVal thisResource As IIP2Resource) As Dictionary(Of String, Platforms.IP2.DeviceTemplates.ComponentFormatParameter)
            ' Builds the placeholder values: "id" for every resource, plus "key" and "encodedKey"
            ' only for resources that implement IObjectPropertyContainerIdentityKeyDriven.
            Dim componentFormatParameters As New Dictionary(Of String, Platforms.IP2.DeviceTemplates.ComponentFormatParameter)()

            ' Example: a resource at Index 0 gets "id" = "1", because GetComponentId converts to
            ' one-based.
            componentFormatParameters.Add("id", New Platforms.IP2.DeviceTemplates.ComponentFormatParameter(GetComponentId(thisResource)))
            If TypeOf thisResource Is IObjectPropertyContainerIdentityKeyDriven Then
                ' The second argument is a pattern with a named group of the same name as the
                ' parameter, matching any text.
                componentFormatParameters.Add("key", New Platforms.IP2.DeviceTemplates.ComponentFormatParameter(GetComponentKey(DirectCast(thisResource, IObjectPropertyContainerIdentityKeyDriven)), "(?<key>.*)"))
                ' encodedKey is the key after Uri.EscapeDataString, so a key such as "Room 1/A"
                ' becomes "Room%201%2FA".
                componentFormatParameters.Add("encodedKey", New Platforms.IP2.DeviceTemplates.ComponentFormatParameter(GetComponentEncodedKey(DirectCast(thisResource, IObjectPropertyContainerIdentityKeyDriven)), "(?<encodedKey>.*)"))
            End If

            Return componentFormatParameters
        End Function

        ''' <summary>
        ''' Index is zero-based and the id is one-based, so Index 4 becomes "5".
        ''' </summary>
        Private Function GetComponentId(ByVal resource As IIP2Resource) As String
            Dim resource_ = DirectCast(resource, AdvancedConfigurableResource)
            Return CStr(resource_.Index + 1)
        End Function

        ''' <summary>
        ''' The resource must also implement IIdentityKeyProvider, or the DirectCast throws
        ''' InvalidCastException.
        ''' </summary>
        Private Function GetComponentKey(ByVal resource As [Shared].Properties.IObjectPropertyContainerIdentityKeyDriven) As String
            Return DirectCast(resource, [Shared].Identity.IIdentityKeyProvider).GetKey()
        End Function

        Private Function GetComponentEncodedKey(ByVal resource As [Shared].Properties.IObjectPropertyContainerIdentityKeyDriven) As String
            Return GetEncodedKey(GetComponentKey(resource))
        End Function

        <Extension()>
        Public Function GetEncodedKey(ByVal key As String) As String

            ' Percent-encodes every character outside the unreserved set; a Nothing key throws
            ' ArgumentNullException.
            Return Uri.EscapeDataString(key)
        End Function

#End Region

#Region " GFX (Runtime) Methods "

        ''' <summary>
        ''' The identifier pairs runtimeType with the resource's zero-based Index, not the one-based
        ''' "id" parameter. The path is the absolute URI of the named request.
        ''' </summary>
        <Extension()>
        Public Function CreateRuntimeObjectFromRequest(ByVal thisResource As IIP2Resource,
                                                       ByVal runtimeType As IP2RuntimeObjectType,
                                                       ByVal requestName As String) As IP2RuntimeObject
            ' Create Identifier
            Dim resource_ = DirectCast(thisResource, AdvancedConfigurableResource)
            Dim identifier As New IP2RuntimeObjectSimpleIdentifier(runtimeType, resource_.Index)

            ' Create GFX PATH
            Dim absoluteUri = GetRuntimeObjectPathFromRequest(thisResource, requestName)

            ' Create a new runtime object
            Return CreateRuntimeObject(thisResource, identifier, absoluteUri)
        End Function

        ''' <summary>
        ''' Same as the previous overload, but the caller supplies the identifier.
        ''' </summary>
        <Extension()>
        Public Function CreateRuntimeObjectFromRequest(ByVal thisResource As IIP2Resource,
                                                       ByVal identifier As IIP2RuntimeObjectIdentifier,
                                                       ByVal requestName As String) As IP2RuntimeObject
            ' Create GFX PATH
            Dim absoluteUri = GetRuntimeObjectPathFromRequest(thisResource, requestName)

            ' Create a new runtime object
            Return CreateRuntimeObject(thisResource, identifier, absoluteUri)
        End Function

        ''' <summary>
        ''' The identifier and path are stored through the Value of the new object's Identifier and
        ''' Path members.
        ''' </summary>
        <Extension()>
        Public Function CreateRuntimeObject(ByVal thisResource As IIP2Resource,
                                            ByVal identifier As IIP2RuntimeObjectIdentifier,
                                            ByVal path As String) As IP2RuntimeObject
            ' Create a new runtime object
            Dim runtimeObject As New IP2RuntimeObject()
            runtimeObject.Identifier.Value = identifier
            runtimeObject.Path.Value = path

            Return runtimeObject
        End Function

        ''' <summary>
        ''' Returns just the absolute URI of the named request, so it throws in the same cases as
        ''' GetComponentRequestAbsoluteUri.
        ''' </summary>
        <Extension()>
        Public Function GetRuntimeObjectPathFromRequest(ByVal thisResource As IIP2Resource,
                                                        ByVal requestName As String) As String
            Return thisResource.GetComponentRequestAbsoluteUri(requestName)
        End Function

#End Region

    End Module

End Namespace
