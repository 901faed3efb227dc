' Supplies the JSON layout for IP2 Modbus device resources by attaching serialization attributes
' to each property of a given resource. The base provider's attributes come first. This class then
' hides the description and gives the other properties kebab-case JSON names. It nests the network
' and address fields under an "address" object and the five byte-ordering fields under "encoding",
' and writes the points collection as an array. The reader in this document builds its JSON lookup
' paths from these same attributes, so a change here also changes what that reader looks for.
Namespace Configuration.IP2.Synchronization

    Public Class IP2ModbusDeviceResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Accepts the Modbus device resource type and any type derived from it, because
        ''' IsAssignableFrom also succeeds for subclasses.
        ''' </summary>
        Public Overrides Function CanProvide(objectType As System.Type) As Boolean
            Return GetType(Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As Global.Braretix.Shared.Properties.IObjectPropertyContainer, propertyAttributes As Global.Braretix.Shared.Properties.DynamicAttributesDictionary(Of Global.Braretix.Shared.Properties.ObjectProperty))
            ' The base attributes are added before the ones below, so both sets end up describing
            ' the same property instances.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' A container of any other type gives Nothing here, so it receives only the base
            ' attributes.
            Dim resource As Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource = TryCast(container, Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource)

            If resource IsNot Nothing Then
                ' The description is excluded from JSON, and it is reached through the object's
                ' IPResource view.
                propertyAttributes.AddAttribute(DirectCast(resource, Global.Braretix.Gpl.Model.Configuration.IP.IPResource).ObjectDescription, New Global.Braretix.Shared.Properties.JsonVisibleAttribute(False))
                ' The object name becomes "key", the identifier that other entries such as the
                ' heartbeat point and network fields refer to.
                propertyAttributes.AddAttribute(resource.ObjectName, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("key"))
                propertyAttributes.AddAttribute(resource.HeartbeatPoint, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("heartbeat-point"))
                propertyAttributes.AddAttribute(resource.AttachedNetwork, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("network"))
                propertyAttributes.AddAttribute(resource.IPAddress, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("ip"))
                propertyAttributes.AddAttribute(resource.IPPort, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("port"))
                ' The MacAddress property is written under the Modbus-specific name
                ' "modbus-address", not a MAC-style name.
                propertyAttributes.AddAttribute(resource.MacAddress, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("modbus-address"))
                propertyAttributes.AddAttribute(resource.SupportsWriteMultipleCoils, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("supports-write-multiple-coils"))
                propertyAttributes.AddAttribute(resource.SupportsWriteMultipleRegisters, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("supports-write-multiple-registers"))
                propertyAttributes.AddAttribute(resource.MaxReadCoils, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("max-read-coils"))
                propertyAttributes.AddAttribute(resource.MaxWriteCoils, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("max-write-coils"))
                propertyAttributes.AddAttribute(resource.MaxReadRegisters, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("max-read-registers"))
                propertyAttributes.AddAttribute(resource.MaxWriteRegisters, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("max-write-registers"))
                ' The JSON names here differ from the property names: RequestTimeout becomes
                ' "polling-timeout" and Throttle becomes "request-throttle".
                propertyAttributes.AddAttribute(resource.RequestTimeout, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("polling-timeout"))
                propertyAttributes.AddAttribute(resource.Throttle, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("request-throttle"))
                propertyAttributes.AddAttribute(resource.Points, New Global.Braretix.Shared.Properties.JsonPropertyNameAttribute("points"))

                ' Some properties should not be in the form "address.key" in the JSON file
                ' The IP in the Gateway/managers are represented this way to clean things up and reduce the amount of writing (ex: group all IP related values under one nested object)
                propertyAttributes.AddAttribute(resource.AttachedNetwork, New Global.Braretix.Shared.Properties.JsonPropertyPathAttribute("address"))
                ' The path and the name combine into a nested location. For example, IPAddress is
                ' stored at address then ip, and the reader joins AttachedNetwork's path and name
                ' with a dot to get "address.network".
                propertyAttributes.AddAttribute(resource.IPAddress, New Global.Braretix.Shared.Properties.JsonPropertyPathAttribute("address"))
                propertyAttributes.AddAttribute(resource.IPPort, New Global.Braretix.Shared.Properties.JsonPropertyPathAttribute("address"))
                propertyAttributes.AddAttribute(resource.MacAddress, New Global.Braretix.Shared.Properties.JsonPropertyPathAttribute("address"))

                ' The Int16, Int32, Int64, Float, Double byte ordering information must be grouped in a sub-object under the "encoding" sub-object
                propertyAttributes.AddAttribute(resource.Int16ByteOrdering, New Global.Braretix.Shared.Properties.JsonPropertyPathAttribute("encoding\" & "int16-byte-ordering"))
                ' The backslash separates nesting levels. The reader turns
                ' "encoding\int32-byte-ordering" into "encoding.int32-byte-ordering" and then
                ' appends ".byte-swap" or ".word-swap" to find the flags.
                propertyAttributes.AddAttribute(resource.Int32ByteOrdering, New Global.Braretix.Shared.Properties.JsonPropertyPathAttribute("encoding\" & "int32-byte-ordering"))
                propertyAttributes.AddAttribute(resource.Int64ByteOrdering, New Global.Braretix.Shared.Properties.JsonPropertyPathAttribute("encoding\" & "int64-byte-ordering"))
                propertyAttributes.AddAttribute(resource.FloatByteOrdering, New Global.Braretix.Shared.Properties.JsonPropertyPathAttribute("encoding\" & "float-byte-ordering"))
                ' The reader checks byte-swap for Int16. It also checks word-swap for Int32 and
                ' Float, and additionally double-word-swap for Int64 and Double.
                propertyAttributes.AddAttribute(resource.DoubleByteOrdering, New Global.Braretix.Shared.Properties.JsonPropertyPathAttribute("encoding\" & "double-byte-ordering"))

                ' Points in IP2 are represented as a key-value pairs object by default but the base class representation is a JSON array
                ' The array representation is more efficient to parse
                propertyAttributes.AddAttribute(resource.Points, New Global.Braretix.Shared.Properties.JsonCollectionRepresentationAttribute(Global.Braretix.Shared.Properties.JsonCollectionRepresentation.AsArray))

            End If

        End Sub

    End Class

End Namespace
