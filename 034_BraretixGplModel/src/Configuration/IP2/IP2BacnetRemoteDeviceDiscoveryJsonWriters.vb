' Serializes BACnet remote-device discovery requests to JSON and reads discovery responses back,
' with attribute-provider classes that rename or hide individual properties in that JSON. Each
' writer or reader is bound to its provider through the ObjectAttributeProvider attribute. Each
' provider first runs the base attribute step, then adds visibility and name attributes for
' specific properties of the matching container. The writers and the reader expose a typed
' ObjectToWrite or ObjectToRead that shadows the untyped base property. They claim any type
' assignable to their model type. The discovery-request writer also overrides per-property output:
' it drops the device-instance limits unless UseDeviceInstanceRange is set, and it writes the
' network address as a one-element array.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Problems
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2
    ''' <summary>
    ''' Json writer for <see cref="IP2BacnetRemoteDeviceObjectsDiscoveryRequestParameters"/> objects.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2RemoteDeviceObjectsDiscoveryRequestParametersJsonAttributeProvider))> _
    Public Class IP2RemoteDeviceObjectsDiscoveryRequestParametersBacnetJsonWriter
        Inherits ComponentJsonWriter

#Region "Public properties"

        ''' <summary>
        ''' Gets or sets the object to write into.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2BacnetRemoteDeviceObjectsDiscoveryRequestParameters
            Get
                ' CType passes Nothing through unchanged, and it throws if the base holds an
                ' object of an unrelated type.
                Return CType(MyBase.ObjectToWrite, IP2BacnetRemoteDeviceObjectsDiscoveryRequestParameters)
            End Get
            Set(value As IP2BacnetRemoteDeviceObjectsDiscoveryRequestParameters)
                ' Storing through the base keeps a single backing value, so base-class writing
                ' code sees the same object as this typed view.
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

#Region "IObjectJsonWriter Members"

        ''' <inheritdoc/>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            ' IsAssignableFrom accepts the exact type and any subclass, so derived parameter types
            ' also select this writer.
            Return GetType(IP2BacnetRemoteDeviceObjectsDiscoveryRequestParameters).IsAssignableFrom(objectType)
        End Function

#End Region

    End Class
End Namespace

Namespace Configuration.IP2
    ''' <summary>
    ''' Attribute provider for request parameters Json objects.
    ''' </summary>
    Public Class IP2RemoteDeviceObjectsDiscoveryRequestParametersJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

#Region "IObjectAttributeProvider Members"

        ''' <inheritdoc />
        Public Overrides Function CanProvide(ByVal objectType As Type) As Boolean
            ' Matches the same type family as the writer above, so this provider's attributes
            ' apply when that writer resolves names and visibility.
            Return GetType(IP2BacnetRemoteDeviceObjectsDiscoveryRequestParameters).IsAssignableFrom(objectType)
        End Function

        ''' <inheritdoc />
        Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' Do the basic task.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' Discard some irrelevant properties.
            Dim request As IP2BacnetRemoteDeviceObjectsDiscoveryRequestParameters = TryCast(container, IP2BacnetRemoteDeviceObjectsDiscoveryRequestParameters)

            ' TryCast yields Nothing for any other container, and then only the base attributes
            ' are in effect.
            If request IsNot Nothing Then
                ' Name is hidden from the JSON, and ForceUpdate is emitted under the key
                ' "clear-transients" rather than its own name.
                propertyAttributes.AddAttribute(CType(request.Name, ObjectProperty), New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(CType(request.ForceUpdate, ObjectProperty), New JsonPropertyNameAttribute("clear-transients"))
            End If
        End Sub

#End Region

    End Class
End Namespace

Namespace Configuration.IP2
    ''' <summary>
    ''' Attribute provider for discovery response Json objects.
    ''' </summary>
    Public Class IP2RemoteDeviceDiscoveryResponseJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

#Region "IObjectAttributeProvider Members"

        ''' <inheritdoc />
        Public Overrides Function CanProvide(ByVal objectType As Type) As Boolean
            ' Applies to the discovery response and its subclasses, which is the type family the
            ' reader below handles.
            Return GetType(IP2BacnetRemoteDeviceDiscoveryResponse).IsAssignableFrom(objectType)
        End Function

        ''' <inheritdoc />
        Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' Do the basic task.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' Setup specific names.
            Dim response As IP2BacnetRemoteDeviceDiscoveryResponse = TryCast(container, IP2BacnetRemoteDeviceDiscoveryResponse)

            ' For non-response containers, only the base attributes are kept.
            If response IsNot Nothing Then
                ' JobId is reached through the BacnetIPJobStartResponse view of the response, and
                ' its JSON key is set to "job".
                propertyAttributes.AddAttribute(CType(DirectCast(response, BacnetIPJobStartResponse).JobId, ObjectProperty), New JsonPropertyNameAttribute("job"))
            End If
        End Sub

#End Region

    End Class
End Namespace

Namespace Configuration.IP2
    ''' <summary>
    ''' Json reader for <see cref="IP2BacnetRemoteDeviceDiscoveryResponse"/> objects.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2RemoteDeviceDiscoveryResponseJsonAttributeProvider))>
    Public Class IP2RemoteDeviceDiscoveryResponseBacnetJsonReader
        Inherits ComponentJsonReader

#Region "Public properties"

        ''' <summary>
        ''' Gets or sets the object to read into.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetRemoteDeviceDiscoveryResponse
            Get
                ' Same cast rule as the writer's getter: Nothing passes through, and an
                ' incompatible type throws.
                Return CType(MyBase.ObjectToRead, IP2BacnetRemoteDeviceDiscoveryResponse)
            End Get
            Set(value As IP2BacnetRemoteDeviceDiscoveryResponse)
                ' Writes to the base property so the base reading logic fills this same instance.
                MyBase.ObjectToRead = value
            End Set
        End Property

#End Region

#Region "IObjectJsonReader Members"

        ''' <inheritdoc/>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            ' Selects this reader for the response type and its subclasses.
            Return GetType(IP2BacnetRemoteDeviceDiscoveryResponse).IsAssignableFrom(objectType)
        End Function

#End Region

    End Class

End Namespace

Namespace Configuration.IP2
    ''' <summary>
    ''' Json writer for <see cref="IP2BacnetRemoteDeviceDiscoveryRequestParameters"/> objects.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2RemoteDeviceDiscoveryRequestParametersJsonAttributeProvider))> _
    Public Class IP2RemoteDeviceDiscoveryRequestParametersBacnetJsonWriter
        Inherits ComponentJsonWriter

#Region "Public properties"

        ''' <summary>
        ''' Gets or sets the object to write into.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2BacnetRemoteDeviceDiscoveryRequestParameters
            Get
                ' Typed view over the base ObjectToWrite; an incompatible stored object makes this
                ' cast throw.
                Return CType(MyBase.ObjectToWrite, IP2BacnetRemoteDeviceDiscoveryRequestParameters)
            End Get
            Set(value As IP2BacnetRemoteDeviceDiscoveryRequestParameters)
                ' Kept in the base property so base write code and the overrides below share one
                ' instance.
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

#Region "IObjectJsonWriter Members"

        ''' <inheritdoc/>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            ' Matches the request type and its subclasses, the same family its attribute provider
            ' handles.
            Return GetType(IP2BacnetRemoteDeviceDiscoveryRequestParameters).IsAssignableFrom(objectType)
        End Function

#End Region

#Region "Base class overrides"

        ''' <inheritdoc/>
        Protected Overrides Sub WritePropertyToJObject(ByVal prop As ObjectProperty, ByVal node As JContainer)
            ' Properties are identified by reference (Is), not by name. If UseDeviceInstanceRange
            ' is False, both limits are skipped, so "low-limit" and "high-limit" are absent from
            ' the JSON. If it is True, both go through the base writer.
            If prop Is ObjectToWrite.DeviceInstanceRangeLowLimit Then
                If Not ObjectToWrite.UseDeviceInstanceRange.Value Then
                    Return
                End If
            ElseIf prop Is ObjectToWrite.DeviceInstanceRangeHighLimit Then
                If Not ObjectToWrite.UseDeviceInstanceRange.Value Then
                    Return
                End If
            ElseIf prop Is ObjectToWrite.NetworkAddress Then
                ' The key comes from the attribute resolver, which the provider maps to
                ' "network-addresses". DirectCast throws if the helper returns something other
                ' than a JProperty.
                Dim jsonProperty As JProperty = DirectCast(JsonTools.CreatePropertyFromPath(node, AttributeResolver.GetJsonPropertyName(prop)), JProperty)
                Dim array As JArray = New JArray
                ' The single address is converted with CLng and wrapped in an array; for example,
                ' a value of 5 is written as "network-addresses": [5].
                array.Add(New JValue(CLng(ObjectToWrite.NetworkAddress.Value)))
                jsonProperty.Value = array
                ' Returning here skips the base writer, so the property is not written a second
                ' time as a plain scalar.
                Return
            End If

            ' Write the property value.
            MyBase.WritePropertyToJObject(prop, node)
        End Sub
#End Region

    End Class
End Namespace

Namespace Configuration.IP2
    ''' <summary>
    ''' Attribute provider for request parameters Json objects.
    ''' </summary>
    Public Class IP2RemoteDeviceDiscoveryRequestParametersJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

#Region "IObjectAttributeProvider Members"

        ''' <inheritdoc />
        Public Overrides Function CanProvide(ByVal objectType As Type) As Boolean
            ' Applies to the request type and subclasses, matching the writer that names this
            ' provider.
            Return GetType(IP2BacnetRemoteDeviceDiscoveryRequestParameters).IsAssignableFrom(objectType)
        End Function

        ''' <inheritdoc />
        Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' Do the basic task.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' Setup specific names and discard some irrelevant properties.
            Dim request As IP2BacnetRemoteDeviceDiscoveryRequestParameters = TryCast(container, IP2BacnetRemoteDeviceDiscoveryRequestParameters)

            ' For any other container, only the base attributes remain.
            If request IsNot Nothing Then
                propertyAttributes.AddAttribute(CType(request.Name, ObjectProperty), New JsonVisibleAttribute(False))
                ' UseDeviceInstanceRange is hidden even though the writer reads it; its effect
                ' shows only as whether the limit keys appear.
                propertyAttributes.AddAttribute(CType(request.UseDeviceInstanceRange, ObjectProperty), New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(CType(request.DiscoveryNetworkMode, ObjectProperty), New JsonVisibleAttribute(False))

                ' These names are the keys the writer's range check controls; the writer resolves
                ' them through AttributeResolver.
                propertyAttributes.AddAttribute(CType(request.DeviceInstanceRangeLowLimit, ObjectProperty), New JsonPropertyNameAttribute("low-limit"))
                propertyAttributes.AddAttribute(CType(request.DeviceInstanceRangeHighLimit, ObjectProperty), New JsonPropertyNameAttribute("high-limit"))
                ' This name is also the key the writer creates for the one-element address array.
                propertyAttributes.AddAttribute(CType(request.NetworkAddress, ObjectProperty), New JsonPropertyNameAttribute("network-addresses"))
                propertyAttributes.AddAttribute(CType(request.Timeout, ObjectProperty), New JsonPropertyNameAttribute("timeout"))
                ' ClearCache uses the same "clear-transients" key that the objects-discovery
                ' provider gives to ForceUpdate.
                propertyAttributes.AddAttribute(CType(request.ClearCache, ObjectProperty), New JsonPropertyNameAttribute("clear-transients"))
            End If
        End Sub

#End Region

    End Class
End Namespace
