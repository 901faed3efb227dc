' Serializes a Modbus device resource to JSON by adjusting the generic IP resource writer.
' Property filtering depends on AttachedNetwork.Value. When it is -1, the IP address and port are
' written and the attached network is left out; any other value does the reverse. The virtual
' "address\type" element reports TcpIp or Rs485 from the same test. WritePropertyToJObject sends
' the heartbeat point, the attached network and the five byte-ordering properties to their own
' writers, and every other property goes to the base class. Every writer reads ObjectToWrite, so
' it must be set before writing starts.
Imports Braretix.Gpl.Model.Configuration.IP2.Device.Common
Imports Braretix.Shared.Collections
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Identity
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' A specific <see cref="IPResourceJsonWriter">JsonWriter</see> for <see cref="IP2ModbusDeviceResource"/>.
    ''' <para>See also <see cref="M:IP2ModbusDeviceResourceJsonWriter.ShouldWriteProperty(ObjectProperty)"/>.</para>
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2ModbusDeviceResourceJsonAttributeProvider))>
    Public Class IP2ModbusDeviceResourceJsonWriter
        Inherits IPResourceJsonWriter

        ''' <summary>
        ''' Typed view over the base ObjectToWrite; both accessors go through MyBase, so the base
        ''' writer and these overrides work on the same instance.
        ''' </summary>
        Public Overloads Property ObjectToWrite As IP2ModbusDeviceResource
            Set(value As IP2ModbusDeviceResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return MyBase.ObjectToWrite
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            ' Accepts IP2ModbusDeviceResource and any type derived from it.
            Return GetType(IP2ModbusDeviceResource).IsAssignableFrom(objectType)
        End Function

        ''' <inheritdoc />
        ''' <remarks>
        ''' Do not write the <see cref="ObjectToWrite"/>.<see cref="IP2ModbusDeviceResource.IPPort">IPPort</see>
        ''' and <see cref="ObjectToWrite"/>.<see cref="IP2ModbusDeviceResource.IPAddress">IPAddress</see>
        ''' properties if <see cref="ObjectToWrite"/>.<see cref="IP2ModbusDeviceResource.GetAttachedNetwork">GetAttachedNetwork</see>
        ''' is defined,
        ''' except if the property denotes the attached network.
        ''' </remarks>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            ' Cases are tested in order by reference identity (Is), so only the property objects
            ' owned by ObjectToWrite match; the base rule is applied in every branch and can still
            ' reject a property.
            Select Case True
                Case prop Is ObjectToWrite.AttachedNetwork
                    ' The attached network is written only when its value is not -1; for example a
                    ' value of 2 keeps it and -1 drops it.
                    Return MyBase.ShouldWriteProperty(prop) AndAlso
                            Not ObjectToWrite.AttachedNetwork.Value = -1

                Case prop Is ObjectToWrite.IPPort OrElse
                    prop Is ObjectToWrite.IPAddress
                    ' Mirror of the previous case: address and port are written only when
                    ' AttachedNetwork.Value is -1, so the two conditions never let both the
                    ' address pair and the network reference through.
                    Return MyBase.ShouldWriteProperty(prop) AndAlso
                            ObjectToWrite.AttachedNetwork.Value = -1

                Case Else
                    Return MyBase.ShouldWriteProperty(prop)
            End Select
        End Function

        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            ' Same reference-identity dispatch as ShouldWriteProperty; any property not listed
            ' falls through to the base serialization.
            Select Case True
                Case prop Is ObjectToWrite.HeartbeatPoint
                    WriteHeartbeatPointToJObject(node)
                Case prop Is ObjectToWrite.AttachedNetwork
                    WriteAttachedNetworkToJObject(node)
                Case prop Is ObjectToWrite.Int16ByteOrdering
                    WriteInt16ByteOrderingToJObject(node)
                Case prop Is ObjectToWrite.Int32ByteOrdering
                    WriteInt32ByteOrderingToJObject(node)

                Case prop Is ObjectToWrite.Int64ByteOrdering
                    WriteInt64ByteOrderingToJObject(node)

                Case prop Is ObjectToWrite.FloatByteOrdering
                    WriteFloatByteOrderingToJObject(node)

                Case prop Is ObjectToWrite.DoubleByteOrdering
                    WriteDoubleByteOrderingToJObject(node)

                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            ' Base virtual properties are written first, then the address type is added at
            ' "address\type".
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            WriteAddressTypeToJObject(rootNode)
        End Sub

        Private Sub WriteAddressTypeToJObject(node As JContainer)
            ' Uses the same -1 test as ShouldWriteProperty, so the type matches the fields
            ' written: -1 gives "TcpIp" next to address and port, any other value gives "Rs485"
            ' next to the network key.
            Dim address_type = If(ObjectToWrite.AttachedNetwork.Value = -1, "TcpIp", "Rs485")

            Const address_path = "address\type"
            JsonTools.WriteElementValueFromPath(node, address_path, address_type)
        End Sub

        Private Sub WriteHeartbeatPointToJObject(node As JContainer)
            ' The heartbeat point is written as a key that the resource computes from its Points
            ' collection through ICollectionElementKeyProvider, not as the point object itself.
            Dim heartbeat_point_ref_name = CType(ObjectToWrite, ICollectionElementKeyProvider).GetElementKey(ObjectToWrite.Points.Value, ObjectToWrite.GetHeartbeatPoint)

            Dim json_property_name = AttributeResolver.GetJsonPropertyName(ObjectToWrite.HeartbeatPoint)
            ' A null key is replaced by an empty string, so the element is written even when no
            ' key is found.
            JsonTools.WriteElementValueFromPath(node, json_property_name, If(String.IsNullOrEmpty(heartbeat_point_ref_name), String.Empty, heartbeat_point_ref_name))
        End Sub

        Private Sub WriteAttachedNetworkToJObject(node As JContainer)
            ' The null-conditional call yields Nothing when GetAttachedNetwork returns Nothing;
            ' that case becomes an empty string below.
            Dim attachedNetworkKey = (CType(ObjectToWrite.GetAttachedNetwork(), IIdentityKeyProvider))?.GetKey()

            ' Unlike the heartbeat point, this value goes under the property's JSON path followed
            ' by its name, joined with a backslash.
            Dim json_property_path = $"{AttributeResolver.GetJsonPropertyPath(ObjectToWrite.AttachedNetwork)}\{AttributeResolver.GetJsonPropertyName(ObjectToWrite.AttachedNetwork)}"
            JsonTools.WriteElementValueFromPath(node, json_property_path, If(String.IsNullOrEmpty(attachedNetworkKey), String.Empty, attachedNetworkKey))
        End Sub

        Private Sub WriteInt16ByteOrderingToJObject(node As JContainer)
            ' Bit 0 of the ordering value is the byte-swap flag and Int16 uses no other bit; a
            ' value of 3 writes byte-swap true and the second bit is ignored.
            Dim isByteSwapped = (ObjectToWrite.Int16ByteOrdering.Value And 1) = 1
            Dim byteSwapPath = $"{AttributeResolver.GetJsonPropertyPath(ObjectToWrite.Int16ByteOrdering)}\byte-swap"
            JsonTools.WriteElementValueFromPath(node, byteSwapPath, isByteSwapped)
        End Sub

        Private Sub WriteInt32ByteOrderingToJObject(node As JContainer)
            ' Bit 0 gives byte-swap and bit 1 (mask 2) gives word-swap, each written as a boolean
            ' under the property's JSON path; a value of 2 yields byte-swap false and word-swap
            ' true.
            Dim isByteSwapped = (ObjectToWrite.Int32ByteOrdering.Value And 1) = 1
            Dim byteSwapPath = $"{AttributeResolver.GetJsonPropertyPath(ObjectToWrite.Int32ByteOrdering)}\byte-swap"
            JsonTools.WriteElementValueFromPath(node, byteSwapPath, isByteSwapped)

            Dim isWordSwapped = (ObjectToWrite.Int32ByteOrdering.Value And 2) = 2
            Dim wordSwapPath = $"{AttributeResolver.GetJsonPropertyPath(ObjectToWrite.Int32ByteOrdering)}\word-swap"
            JsonTools.WriteElementValueFromPath(node, wordSwapPath, isWordSwapped)
        End Sub

        Private Sub WriteInt64ByteOrderingToJObject(node As JContainer)
            ' Int64 adds bit 2 (mask 4) as double-word-swap; for example 5 (binary 101) gives
            ' byte-swap true, word-swap false and double-word-swap true.
            Dim isByteSwapped = (ObjectToWrite.Int64ByteOrdering.Value And 1) = 1
            Dim byteSwapPath = $"{AttributeResolver.GetJsonPropertyPath(ObjectToWrite.Int64ByteOrdering)}\byte-swap"
            JsonTools.WriteElementValueFromPath(node, byteSwapPath, isByteSwapped)

            Dim isWordSwapped = (ObjectToWrite.Int64ByteOrdering.Value And 2) = 2
            Dim wordSwapPath = $"{AttributeResolver.GetJsonPropertyPath(ObjectToWrite.Int64ByteOrdering)}\word-swap"
            JsonTools.WriteElementValueFromPath(node, wordSwapPath, isWordSwapped)

            Dim isDoubleWordSwapped = (ObjectToWrite.Int64ByteOrdering.Value And 4) = 4
            Dim doubleWordSwapPath = $"{AttributeResolver.GetJsonPropertyPath(ObjectToWrite.Int64ByteOrdering)}\double-word-swap"
            JsonTools.WriteElementValueFromPath(node, doubleWordSwapPath, isDoubleWordSwapped)
        End Sub

        Private Sub WriteFloatByteOrderingToJObject(node As JContainer)
            ' Float uses the same two flags as Int32: bit 0 for byte-swap and bit 1 for word-swap.
            Dim isByteSwapped = (ObjectToWrite.FloatByteOrdering.Value And 1) = 1
            Dim byteSwapPath = $"{AttributeResolver.GetJsonPropertyPath(ObjectToWrite.FloatByteOrdering)}\byte-swap"
            JsonTools.WriteElementValueFromPath(node, byteSwapPath, isByteSwapped)

            Dim isWordSwapped = (ObjectToWrite.FloatByteOrdering.Value And 2) = 2
            Dim wordSwapPath = $"{AttributeResolver.GetJsonPropertyPath(ObjectToWrite.FloatByteOrdering)}\word-swap"
            JsonTools.WriteElementValueFromPath(node, wordSwapPath, isWordSwapped)
        End Sub

        Private Sub WriteDoubleByteOrderingToJObject(node As JContainer)
            ' Double uses the same three flags as Int64; a value of 7 sets byte-swap, word-swap
            ' and double-word-swap all true.
            Dim isByteSwapped = (ObjectToWrite.DoubleByteOrdering.Value And 1) = 1
            Dim byteSwapPath = $"{AttributeResolver.GetJsonPropertyPath(ObjectToWrite.DoubleByteOrdering)}\byte-swap"
            JsonTools.WriteElementValueFromPath(node, byteSwapPath, isByteSwapped)

            Dim isWordSwapped = (ObjectToWrite.DoubleByteOrdering.Value And 2) = 2
            Dim wordSwapPath = $"{AttributeResolver.GetJsonPropertyPath(ObjectToWrite.DoubleByteOrdering)}\word-swap"
            JsonTools.WriteElementValueFromPath(node, wordSwapPath, isWordSwapped)

            Dim isDoubleWordSwapped = (ObjectToWrite.DoubleByteOrdering.Value And 4) = 4
            Dim doubleWordSwapPath = $"{AttributeResolver.GetJsonPropertyPath(ObjectToWrite.DoubleByteOrdering)}\double-word-swap"
            JsonTools.WriteElementValueFromPath(node, doubleWordSwapPath, isDoubleWordSwapped)
        End Sub
    End Class

End Namespace
