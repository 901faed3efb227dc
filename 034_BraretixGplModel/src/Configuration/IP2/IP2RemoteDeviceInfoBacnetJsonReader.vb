' Reads a BACnet remote-device description from JSON into an IP2BacnetRemoteDeviceInfo. Most
' properties go through the base reader. Network number, IP address and IP port come from the node
' found at "address" whose "type" matches, trying "Ip" first and then "Mstp". MacAddress is
' excluded from the per-property pass and filled after the base pass. For IP it is built from the
' IpAddress and IpPort values held at that point, and for MS/TP from the address node.
' BacnetObjects is cleared and rebuilt from nested JSON with ObjectJsonHelper, using the same
' reader resolver.
Imports System.Net
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq


Namespace Configuration.IP2
    ''' <summary>
    ''' Json reader for <see cref="IP2BacnetRemoteDeviceInfo"/> objects.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2RemoteDeviceInfoJsonAttributeProvider))> _
    Public Class IP2RemoteDeviceInfoBacnetJsonReader
        Inherits ComponentJsonReader


#Region "Public properties"

        ''' <summary>
        ''' Gets or sets the object to read into.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetRemoteDeviceInfo
            Get
                Return CType(MyBase.ObjectToRead, IP2BacnetRemoteDeviceInfo)
            End Get
            Set(ByVal value As IP2BacnetRemoteDeviceInfo)
                MyBase.ObjectToRead = value
            End Set
        End Property

#End Region


#Region "IObjectJsonReader Members"

        ''' <inheritdoc/>
        Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
            Return GetType(IP2BacnetRemoteDeviceInfo).IsAssignableFrom(objectType)
        End Function

#End Region


#Region "Base class overrides"

        ''' <inheritdoc/>
        Protected Overrides Function ShouldReadProperty(ByVal prop As ObjectProperty) As Boolean
            ' MacAddress is not read directly, because ReadPropertiesFromJObject derives it once
            ' the base pass has finished.
            If prop Is ObjectToRead.MacAddress Then
                Return False
            End If

            Return MyBase.ShouldReadProperty(prop)
        End Function

        ''' <inheritdoc/>
        Protected Overrides Sub ReadPropertiesFromJObject(ByVal node As JContainer)
            ' The base pass must run first, so the IP form of the MAC address is built from the
            ' IpAddress and IpPort already read.
            MyBase.ReadPropertiesFromJObject(node)

            ReadMacAddressFromJObject(node)
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Sub ReadPropertyFromJObject(ByVal prop As ObjectProperty, ByVal node As JContainer)
            If prop Is ObjectToRead.BacnetObjects Then
                ' The parent of the matched token is its JProperty, or Nothing when the key is
                ' absent. In that case the helper still clears the list and adds nothing.
                ReadBacnetObjectsFromJObject(DirectCast(node, JToken).SelectToken(AttributeResolver.GetJsonPropertyName(prop))?.Parent)
            ElseIf prop Is ObjectToRead.NetworkNumber Then
                ReadNetworkNumberFromJObject(node)
            ElseIf prop Is ObjectToRead.IpAddress Then
                ReadIpAddressFromJObject(node)
            ElseIf prop Is ObjectToRead.IpPort Then
                ReadIpPortFromJObject(node)
            ElseIf prop Is ObjectToRead.DiscoveryStatus Then
                Dim discoveryStatus As IP2RemoteDiscoveryStatus
                ' A missing key gives Nothing, TryParse then fails, and DiscoveryStatus keeps its
                ' previous value. Enum names are matched ignoring case.
                Dim discoveryStatusText As String = CStr(DirectCast(node.SelectToken(AttributeResolver.GetJsonPropertyName(prop))?.Parent, JProperty)?.Value)

                If [Enum].TryParse(discoveryStatusText, True, discoveryStatus) Then
                    ObjectToRead.DiscoveryStatus.FastSetValue(discoveryStatus)
                End If
            Else
                MyBase.ReadPropertyFromJObject(prop, node)
            End If
        End Sub

#End Region


#Region "Helpers"

        ''' <summary>
        ''' Returns the token at "address" when its "type" value equals addressType ignoring case,
        ''' or Nothing otherwise. For example, "type": "IP" matches "Ip".
        ''' </summary>
        Private Function GetAddressNode(ByVal node As JContainer, ByVal addressType As String) As JContainer
            For Each children As JContainer In DirectCast(node, JToken).SelectTokens("address")
                Dim jProp As JProperty = DirectCast(children.SelectToken("type")?.Parent, JProperty)

                ' CStr of a missing type gives Nothing, and String.Equals then returns False
                ' instead of throwing.
                If String.Equals(CStr(jProp?.Value), addressType, StringComparison.InvariantCultureIgnoreCase) Then
                    Return children
                End If
            Next

            Return Nothing
        End Function

        Private Sub ReadNetworkNumberFromJObject(ByVal node As JContainer)
            ' The Ip address node is preferred; the Mstp node is used only when no Ip node
            ' matches.
            Dim networkNumberAddressNode As JContainer = GetAddressNode(node, "Ip")

            If networkNumberAddressNode Is Nothing Then
                networkNumberAddressNode = GetAddressNode(node, "Mstp")

                If networkNumberAddressNode Is Nothing Then
                    ' With neither node present, NetworkNumber is left unchanged.
                    Return
                End If
            End If

            Dim networkNumberProperty As ObjectProperty = ObjectToRead.NetworkNumber
            Dim jsonProperty As JProperty = DirectCast(networkNumberAddressNode.SelectToken(AttributeResolver.GetJsonPropertyName(networkNumberProperty))?.Parent, JProperty)

            If jsonProperty IsNot Nothing Then
                networkNumberProperty.FastSetValue(jsonProperty.Value)
            End If
        End Sub

        Private Sub ReadIpAddressFromJObject(ByVal node As JContainer)
            Dim ipAddressProperty As ObjectProperty = ObjectToRead.IpAddress
            Dim jsonProperty As JProperty = DirectCast(GetAddressNode(node, "Ip")?.SelectToken(AttributeResolver.GetJsonPropertyName(ipAddressProperty))?.Parent, JProperty)

            If jsonProperty IsNot Nothing Then
                ipAddressProperty.FastSetValue(jsonProperty.Value)
            Else
                ' Without an Ip node or key, the address is set to "N/A". That text fails
                ' IPAddress.TryParse later, so no IP-based MAC is produced.
                ipAddressProperty.FastSetValue("N/A")
            End If
        End Sub

        Private Sub ReadIpPortFromJObject(ByVal node As JContainer)
            Dim ipPortProperty As ObjectProperty = ObjectToRead.IpPort
            Dim jsonProperty As JProperty = DirectCast(GetAddressNode(node, "Ip")?.SelectToken(AttributeResolver.GetJsonPropertyName(ipPortProperty))?.Parent, JProperty)

            If jsonProperty IsNot Nothing Then
                ipPortProperty.FastSetValue(jsonProperty.Value)
            Else
                ' As with the address, a missing port becomes "N/A", which also makes
                ' Int32.TryParse fail during MAC derivation.
                ipPortProperty.FastSetValue("N/A")
            End If
        End Sub

        ''' <summary>
        ''' Ip wins over Mstp. If neither node exists, MacAddress is left untouched.
        ''' </summary>
        Private Sub ReadMacAddressFromJObject(ByVal node As JContainer)
            Dim addressNode As JContainer = GetAddressNode(node, "Ip")

            If addressNode IsNot Nothing Then
                ReadMacAddressFromIpAddress(addressNode)
            Else
                addressNode = GetAddressNode(node, "Mstp")

                If addressNode IsNot Nothing Then
                    ReadMacAddressFromMstpAddress(addressNode)
                End If
            End If
        End Sub

        Private Sub ReadMacAddressFromIpAddress(ByVal addressNode As JContainer)
            Dim macAddressProperty As ObjectProperty = ObjectToRead.MacAddress

            Dim macAddress As String = String.Empty
            Dim parsedAddress As IPAddress = Nothing

            ' A value that does not parse, such as "N/A", leaves MacAddress unchanged.
            If IPAddress.TryParse(ObjectToRead.IpAddress.Value, parsedAddress) Then
                Dim addressBytes() As Byte = parsedAddress.GetAddressBytes

                For i As Integer = 0 To addressBytes.Length - 1
                    macAddress &= String.Format("{0},", addressBytes(i).ToString("X2"))
                Next

                Dim portNumber As Integer

                ' The property is only set when the port also parses, so a valid address with a
                ' non-numeric port writes nothing.
                If Int32.TryParse(ObjectToRead.IpPort.Value, portNumber) Then
                    Dim portHexa As String = portNumber.ToString("X4")

                    macAddress &= String.Format("{0},{1}", portHexa.Substring(0, 2), portHexa.Substring(2, 2))

                    macAddressProperty.FastSetValue($"[{macAddress}]")
                End If
            End If


        End Sub

        ''' <summary>
        ''' The MS/TP MAC is a decimal integer rendered as two hex digits; for example, 5 gives
        ''' "[05]" and 200 gives "[C8]". A non-numeric or missing value leaves the property
        ''' unchanged.
        ''' </summary>
        Private Sub ReadMacAddressFromMstpAddress(ByVal addressNode As JContainer)
            Dim macAddressProperty As ObjectProperty = ObjectToRead.MacAddress
            Dim prop As JProperty = DirectCast(addressNode.SelectToken(AttributeResolver.GetJsonPropertyName(macAddressProperty))?.Parent, JProperty)

            Dim macValue As Integer
            If Int32.TryParse(CStr(prop?.Value), macValue) Then
                Dim macAddress As String = macValue.ToString("X2")

                macAddressProperty.FastSetValue($"[{macAddress}]")
            End If
        End Sub


        ''' <summary>
        ''' The list is cleared first, so an absent or empty objects node yields an empty list
        ''' rather than stale entries.
        ''' </summary>
        Private Sub ReadBacnetObjectsFromJObject(ByVal node As JContainer)
            Me.ObjectToRead.BacnetObjects.Value.Clear()
            Dim objectsNode As JToken = TryCast(node, JProperty)?.Value
            If objectsNode IsNot Nothing Then
                ' The value is walked on two levels: each child property holds a group, and each
                ' property inside a group holds one object description.
                For Each children As JContainer In objectsNode.Children(Of JContainer)()
                    Dim jValue As JToken = DirectCast(children, JProperty)?.Value
                    If jValue IsNot Nothing Then
                        For Each toJProperty As JProperty In jValue.Children(Of JProperty)()
                            Dim bacnetDevice As New IP2BacnetRemoteDeviceObjectInfo()
                            ' Passing ReaderResolver lets each nested object use the same reader
                            ' lookup as this device.
                            ObjectJsonHelper.ReadFromJToken(bacnetDevice, DirectCast(toJProperty.Value, JContainer), ReaderResolver)
                            Me.ObjectToRead.BacnetObjects.Value.Add(bacnetDevice)
                        Next
                    End If
                Next
            End If
        End Sub

#End Region

    End Class
End Namespace
