' Two readers turn IP2 network configuration JSON into an IP2BacnetNetworkValueResource. The Gfx
' reader picks a remote-object reference node and the remote-property reference nodes by URI
' pattern. It clones the object node, replaces its managed-properties with one entry per property
' body, and passes the merged node to the reference reader through a resolver registration. The
' reference reader sends each property to its own parser: the target URI is split by regex into
' device instance, object type and object instance, and the operation depends on the number of
' managed properties and on the device instance. The policy key is only stored while reading; it
' is turned into an index when the root reader raises EndRead, so OnBeginRead must run first to
' subscribe.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.[Shared].Properties
Imports Braretix.[Shared].Json
Imports Braretix.[Shared].ObjectRead
Imports Braretix.[Shared].Identity

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Reads the Bacnet configuration of a NetworkValue from the configuration node built by <see cref="IP2NetworkValueResourceGfxJsonReader"/>
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2NetworkValueResourceJsonAttributeProvider), "Read")>
    Public Class IP2NetworkValueResourceBacnetReferenceJsonReader
        Inherits IPResourceJsonReader

        ''' <summary>
        ''' Root reader whose EndRead is subscribed; it is kept so the handler can be removed again,
        ''' and it is reset to Nothing once the event has fired.
        ''' </summary>
        Private m_RootReader As ObjectReader = Nothing
        ''' <summary>
        ''' Policy key read from the JSON and held until the root reader's EndRead; while Nothing,
        ''' the Policy property is left untouched.
        ''' </summary>
        Private m_NetworkPolicyKey As String = Nothing

        ''' <summary>
        ''' Gets/Sets the object to read.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetNetworkValueResource
            Get
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetNetworkValueResource)
            End Get
            Set(value As IP2BacnetNetworkValueResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <inheritdoc />
        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(IP2BacnetNetworkValueResource).IsAssignableFrom(objectType)
        End Function

        ''' <inheritdoc />
        Protected Overrides Sub OnBeginRead()
            MyBase.OnBeginRead()
            ' Subscribes to the root reader at the start of each read, so policy resolution
            ' happens at the end of the whole tree read rather than at the end of this node.
            SetRootReader(DirectCast(RootNode, ObjectReader))
        End Sub

        ''' <inheritdoc />
        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
            ' Dispatch is by property object identity, and the first matching case wins; any
            ' property not listed here is parsed by the base reader.
            Select Case True
                Case prop Is ObjectToRead.ObjectName
                    ReadObjectNameFromJObject(node)
                Case prop Is DirectCast(ObjectToRead, IPResource).ObjectDescription
                    ReadObjectDescriptionFromJObject(node)
                Case prop Is ObjectToRead.Operation
                    ReadOperationFromJObject(node)
                Case prop Is ObjectToRead.Target
                    ReadTargetFromJObject(node)
                Case prop Is ObjectToRead.Policy
                    ReadPolicyFromJObject(node)
                Case prop Is ObjectToRead.DefaultValue
                    ReadDefaultValueFromJObject(node)
                Case Else
                    MyBase.ReadPropertyFromJObject(prop, node)
            End Select
        End Sub

        ''' <summary>
        ''' A remote object node contains more than one managed property
        ''' </summary>
        Private Function IsReadingRemoteObject(node As JToken) As Boolean
            ' Example: a managed-properties object with two entries gives True; one entry, or no
            ' managed-properties path, gives False.
            Dim managedPropertiesNode = node.SelectToken("body.managed-properties")
            If managedPropertiesNode IsNot Nothing Then
                Return managedPropertiesNode.Children().Count() > 1
            Else
                Return False
            End If
        End Function

        Private Function GetFirstManagedPropertiesNode(node As JToken) As JContainer
            Dim managedPropertiesNode = node.SelectToken("body.managed-properties")
            If managedPropertiesNode IsNot Nothing AndAlso managedPropertiesNode.Children().Count() > 0 Then
                ' Returns the value of the first entry only when it is a JProperty holding a
                ' container; otherwise it returns Nothing. Because CreateConfigurationNode puts
                ' key 85 first, this is the key-85 body whenever one exists.
                Return TryCast(TryCast(managedPropertiesNode.First, JProperty)?.Value, JContainer)
            Else
                Return Nothing
            End If
        End Function

        Private Sub ReadObjectNameFromJObject(node As JContainer)
            ' Name is only read for multi-property (remote object) nodes; for a single-property
            ' node the current name is kept.
            If IsReadingRemoteObject(node) Then
                Dim path = String.Format("{0}.{1}", AttributeResolver.GetJsonPropertyPath(ObjectToRead.ObjectName), AttributeResolver.GetJsonPropertyName(ObjectToRead.ObjectName))
                Dim objectName As String = Nothing
                ' The value is assigned only when ReadIfAvailable reports success, so an absent
                ' entry keeps the existing name.
                If JsonTools.ReadIfAvailable(Of String)(node, path, objectName) Then
                    ObjectToRead.ObjectName.FastSetValue(objectName)
                End If
            End If
        End Sub

        Private Sub ReadObjectDescriptionFromJObject(node As JContainer)
            ' Same rule as the name: the description is only taken from remote object nodes.
            If IsReadingRemoteObject(node) Then
                Dim path = String.Format("{0}.{1}", AttributeResolver.GetJsonPropertyPath(DirectCast(ObjectToRead, IPResource).ObjectDescription), AttributeResolver.GetJsonPropertyName(DirectCast(ObjectToRead, IPResource).ObjectDescription))
                Dim objectDescription As String = Nothing
                If JsonTools.ReadIfAvailable(Of String)(node, path, objectDescription) Then
                    DirectCast(ObjectToRead, IPResource).ObjectDescription.FastSetValue(objectDescription)
                End If
            End If
        End Sub

        Private Sub ReadOperationFromJObject(node As JContainer)
            Dim deviceInstance As Integer
            ' A remote object node sets RemoteObject immediately, without looking at the device
            ' instance or the operation entry.
            If IsReadingRemoteObject(node) Then
                ObjectToRead.Operation.FastSetValue(BacnetIPNetworkValueOperation.RemoteObject)
                Return
            End If
            ' Device instance comes from the target URI; if it cannot be extracted, Operation
            ' keeps its value.
            If TryGetTargetDeviceInstanceFromJObject(node, deviceInstance) Then
                Dim managedPropertyNode = GetFirstManagedPropertiesNode(node)
                If managedPropertyNode IsNot Nothing Then
                    Dim operationName = AttributeResolver.GetJsonPropertyName(ObjectToRead.Operation)
                    Dim operation As String = Nothing
                    If JsonTools.ReadIfAvailable(Of String)(managedPropertyNode, operationName, operation) Then
                        ' Device instance 4194303 maps to the Local operations, and every other
                        ' value, 4194304 included, maps to the Remote ones. Any operation text
                        ' other than the three exact, case-sensitive strings leaves Operation
                        ' unchanged.
                        If deviceInstance = 4194303 Then
                            Select Case operation
                                Case "Read"
                                    ObjectToRead.Operation.FastSetValue(BacnetIPNetworkValueOperation.ReadLocalProperty)
                                Case "Write"
                                    ObjectToRead.Operation.FastSetValue(BacnetIPNetworkValueOperation.WriteLocalProperty)
                                Case "ReadWrite"
                                    ObjectToRead.Operation.FastSetValue(BacnetIPNetworkValueOperation.ReadWriteLocalProperty)
                            End Select
                        Else
                            Select Case operation
                                Case "Read"
                                    ObjectToRead.Operation.FastSetValue(BacnetIPNetworkValueOperation.ReadRemoteProperty)
                                Case "Write"
                                    ObjectToRead.Operation.FastSetValue(BacnetIPNetworkValueOperation.WriteRemoteProperty)
                                Case "ReadWrite"
                                    ObjectToRead.Operation.FastSetValue(BacnetIPNetworkValueOperation.ReadWriteRemoteProperty)
                            End Select
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub ReadTargetFromJObject(node As JContainer)
            Dim deviceInstance, objectTypeValue, objectInstance As Integer
            If TryGetTargetPropertiesFromJObject(node, deviceInstance, objectTypeValue, objectInstance) Then
                ' UseAnyDevices is true only for 4194304. For 4194303 and 4194304 the
                ' DeviceInstance member is not written, so it keeps its previous value.
                ObjectToRead.UseAnyDevices.FastSetValue(deviceInstance = 4194304)
                If deviceInstance <> 4194303 AndAlso deviceInstance <> 4194304 Then
                    ObjectToRead.Target.Value.DeviceInstance.FastSetValue(deviceInstance)
                End If
                ObjectToRead.Target.Value.ObjectType.FastSetValue(objectTypeValue)
                ObjectToRead.Target.Value.ObjectInstance.FastSetValue(objectInstance)
                ' The property identifier is taken only from a single-property node; remote object
                ' nodes leave it as it was.
                If Not IsReadingRemoteObject(node) Then
                    Dim managedPropertyNode = GetFirstManagedPropertiesNode(node)
                    If managedPropertyNode IsNot Nothing Then
                        Dim propertyIdentifierName = AttributeResolver.GetJsonPropertyName(ObjectToRead.Target.Value.PropertyIdentifier)
                        Dim propertyIdentifier As Integer
                        If JsonTools.ReadIfAvailable(Of Integer)(managedPropertyNode, propertyIdentifierName, propertyIdentifier) Then
                            ObjectToRead.Target.Value.PropertyIdentifier.FastSetValue(propertyIdentifier)
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Any failure gives False. This includes a JSonReadException from parsing, or a missing
        ''' key when the URI did not match and the dictionary is empty.
        ''' </summary>
        Private Function TryGetTargetDeviceInstanceFromJObject(node As JToken, ByRef deviceInstance As Integer) As Boolean
            Try
                Dim targetProperties = GetTargetPropertiesFromJObject(node)
                deviceInstance = targetProperties(DirectCast(ObjectToRead.Target.Value.DeviceInstance, ObjectMember).Name)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The three keys are always added together, so either all three ByRef values are assigned
        ''' or the first lookup throws before any assignment.
        ''' </summary>
        Private Function TryGetTargetPropertiesFromJObject(node As JToken, ByRef deviceInstance As Integer, ByRef objectType As Integer, ByRef objectInstance As Integer) As Boolean
            Try
                Dim targetProperties = GetTargetPropertiesFromJObject(node)
                deviceInstance = targetProperties(DirectCast(ObjectToRead.Target.Value.DeviceInstance, ObjectMember).Name)
                objectType = targetProperties(DirectCast(ObjectToRead.Target.Value.ObjectType, ObjectMember).Name)
                objectInstance = targetProperties(DirectCast(ObjectToRead.Target.Value.ObjectInstance, ObjectMember).Name)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Extracts the target members from the remote object URI
        ''' </summary>
        Private Function GetTargetPropertiesFromJObject(node As JToken) As Dictionary(Of String, Integer)
            ' Keyed by the target members' names so both Try functions can look values up by the
            ' same names.
            Dim targetProperties As New Dictionary(Of String, Integer)
            Dim targetPath = AttributeResolver.GetJsonPropertyPath(ObjectToRead.Target)
            ' Same request name the Gfx reader uses to pick this node, so the URI is expected to
            ' match. The pattern must define the groups deviceInstance, objectType and
            ' objectInstance.
            Dim uriPattern = IP2NetworkValueResourceJsonReaderHelper.GetUriPattern(ObjectToRead, "ReadBacnetRemoteObject")
            Try
                Dim targetUri As String = Nothing
                If JsonTools.ReadIfAvailable(Of String)(node, targetPath, targetUri) Then
                    Dim uriRegex As New Regex(uriPattern)
                    Dim uriMatch = uriRegex.Match(targetUri)
                    If uriMatch.Success Then
                        Dim memberName = DirectCast(ObjectToRead.Target.Value.DeviceInstance, ObjectMember).Name
                        Dim memberValue = ConvertDeviceInstance(uriMatch.Groups("deviceInstance").Value)
                        targetProperties(memberName) = memberValue
                        memberName = DirectCast(ObjectToRead.Target.Value.ObjectType, ObjectMember).Name
                        memberValue = ConvertObjectType(uriMatch.Groups("objectType").Value)
                        targetProperties(memberName) = memberValue
                        memberName = DirectCast(ObjectToRead.Target.Value.ObjectInstance, ObjectMember).Name
                        memberValue = ConvertObjectInstance(uriMatch.Groups("objectInstance").Value)
                        targetProperties(memberName) = memberValue
                    End If
                End If
            Catch ex As Exception
                ' Parse and conversion errors are wrapped with the node and path; the Try
                ' functions above turn them into a False result.
                Throw New JSonReadException(node, targetPath, ex.Message, ex)
            End Try
            ' Empty when the target path is absent or the URI does not match the pattern.
            Return targetProperties
        End Function

        Private Function ConvertDeviceInstance(deviceInstance As String) As Integer
            ' Integer.Parse throws on non-numeric text or on a value beyond the Int32 range.
            Return Integer.Parse(deviceInstance)
        End Function

        ''' <summary>
        ''' Object type may be given either as a number or as its URI parameter name
        ''' </summary>
        Private Function ConvertObjectType(objectType As String) As Integer
            Dim result As Integer
            ' Numeric text is used as it is; for example "8" gives 8. Any other text is looked up
            ' as a parameter name.
            If Not Integer.TryParse(objectType, result) Then
                ' The membership check uses default string equality, so the name must match
                ' exactly. The lookup then returns the key of the first entry, compared
                ' case-insensitively, converted with CInt.
                If IP2BacnetNetworkValueResource.RemoteObjectTypesParameters.Values.Contains(objectType) Then
                    result = CInt(IP2BacnetNetworkValueResource.RemoteObjectTypesParameters.FirstOrDefault(Function(p) String.Equals(p.Value, objectType, StringComparison.InvariantCultureIgnoreCase)).Key)
                Else
                    ' A null input is shown as "Nothing" in the message.
                    Throw New ArgumentException(String.Format("Invalid {0} parameter ({1})", NameOf(objectType), If(objectType, "Nothing")))
                End If
            End If
            Return result
        End Function

        Private Function ConvertObjectInstance(objectInstance As String) As Integer
            Return Integer.Parse(objectInstance)
        End Function

        ''' <summary>
        ''' The JSON references the Network Policy by its key, resolved once the whole tree has been read
        ''' </summary>
        Private Sub ReadPolicyFromJObject(node As JContainer)
            ' The key is only stored here; when the key is absent, any key stored earlier by this
            ' reader stays in place.
            Dim path = String.Format("{0}.{1}", AttributeResolver.GetJsonPropertyPath(ObjectToRead.Policy), AttributeResolver.GetJsonPropertyName(ObjectToRead.Policy))
            Dim networkPolicyKey As String = Nothing
            If JsonTools.ReadIfAvailable(Of String)(node, path, networkPolicyKey) Then
                m_NetworkPolicyKey = networkPolicyKey
            End If
        End Sub

        Private Sub ReadPolicyFromKey()
            If m_NetworkPolicyKey IsNot Nothing Then
                ' Searches the resource manager's IP2BacnetNetworkPolicyResource items for the
                ' first one whose key matches case-insensitively.
                Dim networkPolicy = DirectCast(ObjectToRead, ResourceUsageInfo).ResourceManager.GetResources(Of IP2BacnetNetworkPolicyResource)(True).FirstOrDefault(Function(r) String.Equals(DirectCast(r, IIdentityKeyProvider).GetKey(), m_NetworkPolicyKey, StringComparison.InvariantCultureIgnoreCase))
                If networkPolicy IsNot Nothing Then
                    ' Policy stores the resource index, not the key.
                    ObjectToRead.Policy.FastSetValue(DirectCast(networkPolicy, ResourceUsageInfo).Index)
                    Return
                End If
                ' A key that matches no resource sets Policy to -1; a Nothing key never reaches
                ' this point.
                ObjectToRead.Policy.FastSetValue(-1)
            End If
        End Sub

        Private Sub ReadDefaultValueFromJObject(node As JContainer)
            ' Read only when a remote device is used and bit 0 of Direction is set. For example,
            ' Direction 3 gives 3 And 1 = 1 and is read, while 2 gives 0 and is skipped.
            If ObjectToRead.IsUsingRemoteDevice AndAlso (CInt(ObjectToRead.Direction) And 1) = 1 Then
                Dim managedPropertyNode = GetFirstManagedPropertiesNode(node)
                If managedPropertyNode IsNot Nothing Then
                    Dim defaultValueName = AttributeResolver.GetJsonPropertyName(ObjectToRead.DefaultValue)
                    Dim defaultJValue As Object = Nothing
                    If JsonTools.ReadIfAvailable(Of Object)(managedPropertyNode, defaultValueName, defaultJValue) Then
                        Dim value As Single
                        Select Case True
                            ' JSON null becomes NaN, the same convention the remote-property
                            ' writer uses for its fallback value.
                            Case defaultJValue Is Nothing
                                value = Single.NaN
                            Case TypeOf defaultJValue Is Boolean
                                ' Boolean values map to 1 and 0 so they fit the Single property.
                                value = If(CBool(defaultJValue), 1, 0)
                            Case Else
                                ' Numbers and numeric strings are converted; any other value type
                                ' makes Convert.ToSingle throw.
                                value = Convert.ToSingle(defaultJValue)
                        End Select
                        ObjectToRead.DefaultValue.FastSetValue(value)
                    End If
                End If
            End If
        End Sub

        Private Sub SetRootReader(rootReader As ObjectReader)
            ' Setting the same reader again does nothing, which prevents adding the handler twice;
            ' a new reader is attached only after the old one is detached.
            If m_RootReader IsNot rootReader Then
                UnregisterRootReaderEventHandlers()
                m_RootReader = rootReader
                RegisterRootReaderEventHandlers()
            End If
        End Sub

        Private Sub RegisterRootReaderEventHandlers()
            If m_RootReader IsNot Nothing Then
                AddHandler m_RootReader.EndRead, AddressOf OnRootReaderEndRead
            End If
        End Sub

        Private Sub UnregisterRootReaderEventHandlers()
            If m_RootReader IsNot Nothing Then
                RemoveHandler m_RootReader.EndRead, AddressOf OnRootReaderEndRead
            End If
        End Sub

        ''' <summary>
        ''' After resolving the policy, the handler detaches, so it runs once per begin-read.
        ''' </summary>
        Private Sub OnRootReaderEndRead(sender As Object, e As EventArgs)
            ReadPolicyFromKey()
            SetRootReader(Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' Parse NetworkValue configuration from IP2 Network to Internal App JSON
    ''' </summary>
    Public Class IP2NetworkValueResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        ''' <summary>
        ''' Gets/Sets the object to read.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetNetworkValueResource
            Get
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetNetworkValueResource)
            End Get
            Set(value As IP2BacnetNetworkValueResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <inheritdoc />
        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(IP2BacnetNetworkValueResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Read possible Bacnet configuration from any matching reference node
        ''' </summary>
        ''' <param name="node">Json node containing Configuration View of a node</param>
        Protected Overrides Sub ReadConfigration(node As JToken)
            ' Only the first remote-object reference node is used; any further matches are
            ' ignored.
            Dim remoteObjectReferenceNode = GetRequestReferenceNodes(node, "ReadBacnetRemoteObject").FirstOrDefault
            If Not remoteObjectReferenceNode Is Nothing Then
                Dim remotePropertyReferenceNodes = GetRequestReferenceNodes(node, "ReadBacnetRemoteProperty")
                ' Without at least one remote-property node, no Bacnet configuration is read.
                If remotePropertyReferenceNodes.Count <> 0 Then
                    Dim bacnetConfigurationJsonNode = CreateConfigurationNode(remoteObjectReferenceNode, remotePropertyReferenceNodes)
                    If Not bacnetConfigurationJsonNode Is Nothing Then
                        ReadBacnetConfiguration(bacnetConfigurationJsonNode)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Read the Bacnet configuration node with <see cref="IP2NetworkValueResourceBacnetReferenceJsonReader"/>
        ''' </summary>
        Private Sub ReadBacnetConfiguration(node As JToken)
            ' Registers the reference reader for the resource's runtime type on the resolver used
            ' for this nested read, so the merged node is parsed with the Bacnet reference rules.
            ReadReferenceConfiguration(node, ObjectToRead, Sub(readerResolver As ObjectReaderResolver)
                                                               readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2NetworkValueResourceBacnetReferenceJsonReader))
                                                           End Sub)
        End Sub

        ''' <summary>
        ''' Get reference node matching the corresponding request
        ''' </summary>
        ''' <param name="requestName">The request key used as a reference to select the node</param>
        Private Function GetRequestReferenceNodes(node As JToken, requestName As String) As List(Of JToken)
            ' The pattern depends on both the resource and the request name; matching nodes are
            ' collected by the base class.
            Dim pattern = IP2NetworkValueResourceJsonReaderHelper.GetUriPattern(ObjectToRead, requestName)
            Return GetReferenceNodesFromUriPattern(node, pattern)
        End Function

        ''' <summary>
        ''' Create new node to contain the collection of properties
        ''' </summary>
        ''' <param name="remoteObjectReferenceNode">Node from which the Target is read</param>
        ''' <param name="remotePropertyReferenceNodes">Collection of nodes from which configuration properties are read</param>
        Private Function CreateConfigurationNode(remoteObjectReferenceNode As JToken, remotePropertyReferenceNodes As List(Of JToken)) As JToken
            ' Deep clone, so clearing and refilling managed-properties does not alter the source
            ' tree; a non-container node yields Nothing.
            Dim configurationNode = TryCast(remoteObjectReferenceNode.DeepClone(), JContainer)
            If configurationNode Is Nothing Then Return Nothing

            Dim managedPropertiesContainer = TryCast(configurationNode.SelectToken("body.managed-properties"), JContainer)
            ' Without a managed-properties container there is nothing to merge into, and the
            ' caller skips the read.
            If managedPropertiesContainer Is Nothing Then Return Nothing
            ' Remove current values, they are replaced by the remote property nodes
            managedPropertiesContainer.RemoveAll()

            For Each remotePropertyReferenceNode In remotePropertyReferenceNodes
                Dim body = TryCast(remotePropertyReferenceNode.SelectToken("body"), JContainer)
                ' Property nodes lacking a body or a key are skipped silently.
                If body Is Nothing Then Continue For
                Dim keyNode = TryCast(body.SelectToken("key"), JValue)
                If keyNode Is Nothing Then Continue For
                ' Value(Of Integer) converts the key and throws if it is not numeric.
                Dim key = keyNode.Value(Of Integer)
                ' Each entry is named by its key; adding a second entry with the same name to a
                ' JObject makes Json.NET throw.
                Dim managedPropertyNode = New JProperty(key.ToString, body.DeepClone)
                ' Key 85 is moved to the front so GetFirstManagedPropertiesNode reads operation,
                ' property identifier and default value from it; other keys keep their input
                ' order. Example: keys 77, 85, 103 become 85, 77, 103, which is three entries and
                ' so a remote object. A lone key-85 node gives one entry and a property-level
                ' operation.
                If key = 85 Then managedPropertiesContainer.AddFirst(managedPropertyNode) Else managedPropertiesContainer.Add(managedPropertyNode)
            Next
            Return configurationNode
        End Function

    End Class
End Namespace
