' Maps IP2 multi-sensor resources and IP2 BACnet network-policy resources to and from JSON by
' pairing attribute providers with readers and writers. Each provider attaches JSON names, paths
' and visibility to a resource's properties, and the ObjectAttributeProvider attribute on each
' reader or writer links it to the provider whose names it resolves. The readers and writers
' narrow the base ObjectToRead or ObjectToWrite to the concrete type and filter or reshape
' properties. The largest change is to the network policy's read method, which is folded together
' with ConfirmedCov into one text field under "read". The Gfx reader and writer for network
' policies wrap the Bacnet reader and writer into "ReadBacnet" and "WriteBacnet" configuration
' requests by registering them through a resolver callback.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Enums.IP
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite

Imports Newtonsoft.Json.Linq
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Supplies the JSON naming used by the multi-sensor reader and writer below. The base provider
    ''' registers its attributes first, and the ones added here follow.
    ''' </summary>
    Public Class IP2MultiSensorResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider

        ''' <summary>
        ''' Matches the resource type and any subtype of it.
        ''' </summary>
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2MultiSensorResource).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' TryCast yields Nothing for containers of other types, and then only the base
            ' attributes are registered.
            Dim resource = TryCast(container, IP2MultiSensorResource)

            If resource IsNot Nothing Then
                'Register attributes for all properties

                'Serialization Property (Bacnet)
                propertyAttributes.AddAttribute(resource.ObjectDescription, New JsonVisibleAttribute(False))

                'Json
                propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
                ' Offsets get kebab-case names. For example, LuxOffset appears in JSON as
                ' "lux-offset".
                propertyAttributes.AddAttribute(resource.LuxOffset, New JsonPropertyNameAttribute("lux-offset"))
                propertyAttributes.AddAttribute(resource.SensorTemperatureOffset, New JsonPropertyNameAttribute("sensor-temperature-offset"))
                propertyAttributes.AddAttribute(resource.RemoteTemperatureOffset, New JsonPropertyNameAttribute("remote-temperature-offset"))

                ' Motion sensitivity and both timeouts follow the same naming, so SensorTimeout is
                ' read and written as "sensor-timeout".
                propertyAttributes.AddAttribute(resource.MotionSensitivity, New JsonPropertyNameAttribute("motion-sensitivity"))
                propertyAttributes.AddAttribute(resource.SensorTimeout, New JsonPropertyNameAttribute("sensor-timeout"))
                propertyAttributes.AddAttribute(resource.RemoteTimeout, New JsonPropertyNameAttribute("remote-timeout"))


            End If

        End Sub

    End Class

    ''' <summary>
    ''' Links this reader to IP2MultiSensorObjectResourceJsonAttributeProvider, with "Bacnet" given
    ''' as the attribute's second argument.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2MultiSensorObjectResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2MultiSensorObjectResourceBacnetJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

#Region "Properties"
        ''' <summary>
        ''' The object read by the current instance.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2MultiSensorBacnetObjectResource
            Get
                ' DirectCast throws InvalidCastException if the base holds another type. CanRead
                ' admits only IP2MultiSensorBacnetObjectResource and its subtypes, which keeps the
                ' cast valid when the reader is chosen through CanRead.
                Return DirectCast(MyBase.ObjectToRead, IP2MultiSensorBacnetObjectResource)
            End Get
            Set(value As IP2MultiSensorBacnetObjectResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2MultiSensorBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base filter decides first, and its False is final. Only after that are the special
        ''' cases checked. Name and unit are never read from JSON, and CovIncrement is read only for
        ''' analog inputs. Every other property the base accepts is read. For example, a BinaryInput
        ''' object skips CovIncrement.
        ''' </summary>
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            If False = MyBase.ShouldReadProperty(prop) Then
                Return False
            End If

            ' Select Case True runs the first Case whose condition is True. The conditions compare
            ' by reference (Is), so they match this object's own property instances, not equal
            ' values.
            Select Case True
                Case prop Is ObjectToRead.ObjectName
                    Return False

                Case prop Is ObjectToRead.ObjectUnit
                    Return False

                Case prop Is ObjectToRead.CovIncrement
                    Return ObjectToRead.ObjectType = Braretix.Network.Data.Bacnet.ObjectType.AnalogInput

            End Select

            Return True

        End Function


#End Region

    End Class

    <ObjectAttributeProvider(GetType(IP2MultiSensorResourceJsonAttributeProvider))>
    Public Class IP2MultiSensorResourceJsonReader
        Inherits IPResourceJsonReader


#Region "Properties"
        ''' <summary>
        ''' The object read by the current instance.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2MultiSensorResource
            Get
                Return DirectCast(MyBase.ObjectToRead, IP2MultiSensorResource)
            End Get
            Set(value As IP2MultiSensorResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2MultiSensorResource).IsAssignableFrom(objectType)
        End Function

#End Region


    End Class

    <ObjectAttributeProvider(GetType(IP2MultiSensorObjectResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2MultiSensorObjectResourceBacnetJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter


#Region "Properties"
        ''' <summary>
        ''' The object written by the current instance.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2MultiSensorBacnetObjectResource
            Get
                ' Same narrowing as the reader's ObjectToRead; CanWrite admits only types for
                ' which this cast succeeds.
                Return DirectCast(MyBase.ObjectToWrite, IP2MultiSensorBacnetObjectResource)
            End Get
            Set(value As IP2MultiSensorBacnetObjectResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2MultiSensorBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Follows the reader's filter except for the name. ObjectName is not excluded here, so it
        ''' is written unless the base vetoes it, although the reader never reads it back. Unit and
        ''' CovIncrement are written only for AnalogInput; a BinaryInput object emits neither.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean

            If False = MyBase.ShouldWriteProperty(prop) Then
                Return False
            End If

            Select Case True
                Case prop Is ObjectToWrite.ObjectUnit
                    Return ObjectToWrite.ObjectType = Braretix.Network.Data.Bacnet.ObjectType.AnalogInput
                Case prop Is ObjectToWrite.CovIncrement
                    Return ObjectToWrite.ObjectType = Braretix.Network.Data.Bacnet.ObjectType.AnalogInput

            End Select

            Return True
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            ' The base virtual properties are written first, then the binary state texts are added
            ' to the same root node.
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            WriteTrueAndFalseTexts(rootNode)
        End Sub

        'Manage write duplicated value for output
        Private Sub WriteTrueAndFalseTexts(rootNode As JContainer)
            ' Only binary inputs get state texts, and other object types leave rootNode unchanged.
            ' The states come from the resource's format within its project. Element 0 becomes
            ' "inactive-text" and element 1 becomes "active-text", so the returned collection must
            ' hold at least two entries.
            If ObjectToWrite.ObjectType = Braretix.Network.Data.Bacnet.ObjectType.BinaryInput Then
                Dim trueAndFalseTexts = EnumStatesHelper.GetBinaryStatesFromFormat(ObjectToWrite.ResourceFormat, ObjectToWrite.Project)

                JsonTools.WriteElementValueFromPath(rootNode, "inactive-text", trueAndFalseTexts(0))
                JsonTools.WriteElementValueFromPath(rootNode, "active-text", trueAndFalseTexts(1))
            End If
        End Sub

#End Region

    End Class

    <ObjectAttributeProvider(GetType(IP2MultiSensorResourceJsonAttributeProvider))>
    Public Class IP2MultiSensorResourceJsonWriter
        Inherits IPResourceJsonWriter


#Region "Properties"
        ''' <summary>
        ''' The object written by the current instance.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2MultiSensorResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2MultiSensorResource)
            End Get
            Set(value As IP2MultiSensorResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2MultiSensorResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            ' The base virtual properties come first, then "key" is added beside them.
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            WriteKeyToJObject(rootNode)
        End Sub

        Private Sub WriteKeyToJObject(node As JContainer)
            ' "key" is the one-based form of Index: Index 0 gives "1" and Index 3 gives "4". It is
            ' written as text, not as a number.
            Dim key As String = (ObjectToWrite.Index + 1).ToString()
            Dim path As String = "key"
            JsonTools.WriteElementValueFromPath(node, path, key)
        End Sub

#End Region


    End Class
    ''' <summary>
    ''' Reads network-policy resources. It handles the read method itself and leaves every other
    ''' property to the base reader.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2NetworkPolicyResourceJsonAttributeProvider))>
    Public Class IP2NetworkPolicyResourceBacnetJsonReader
        Inherits IPResourceJsonReader

#Region "Properties"

        ''' <summary>
        ''' The object read by the current instance.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetNetworkPolicyResource
            Get
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetNetworkPolicyResource)
            End Get
            Set(value As IP2BacnetNetworkPolicyResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetNetworkPolicyResource).IsAssignableFrom(objectType)
        End Function
        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
            ' The reference comparison picks out this resource's own ReadMethod property instance.
            If prop Is ObjectToRead.ReadMethod Then
                ' The path and name come from the attribute provider, so ReadMethod is looked up
                ' as "read.method". SelectToken returns the value token, and its Parent is the
                ' JProperty that holds it. When the token is absent, ?. yields Nothing and nothing
                ' is read, which leaves ReadMethod and ConfirmedCov unchanged.
                Dim nodeProp = TryCast(node.SelectToken($"{AttributeResolver.GetJsonPropertyPath(prop)}.{AttributeResolver.GetJsonPropertyName(prop)}")?.Parent, JProperty)
                If nodeProp IsNot Nothing Then
                    ' Matching ignores case. Both "CovConfirmed" and "Cov" give Cov, and
                    ' ConfirmedCov tells them apart. Any other text assigns nothing and saves
                    ' nothing.
                    Select Case True
                        Case String.Equals("Poll", CStr(nodeProp.Value), StringComparison.OrdinalIgnoreCase)
                            ObjectToRead.ReadMethod.Value = BacnetIPNetworkValueReadMethod.Poll
                            ObjectToRead.ReadMethod.Save()
                        Case String.Equals("CovConfirmed", CStr(nodeProp.Value), StringComparison.OrdinalIgnoreCase),
                             String.Equals("Cov", CStr(nodeProp.Value), StringComparison.OrdinalIgnoreCase)
                            ObjectToRead.ReadMethod.Value = BacnetIPNetworkValueReadMethod.SubscribeCOV
                            ObjectToRead.ReadMethod.Save()
                            ' ConfirmedCov is set only in this branch. Poll and ReceiveBroadcast
                            ' leave its stored value as it was.
                            ObjectToRead.ConfirmedCov.Value = String.Equals("CovConfirmed", CStr(nodeProp.Value), StringComparison.OrdinalIgnoreCase)
                            ObjectToRead.ConfirmedCov.Save()
                        Case String.Equals("ReceiveBroadcast", CStr(nodeProp.Value), StringComparison.OrdinalIgnoreCase)
                            ObjectToRead.ReadMethod.Value = BacnetIPNetworkValueReadMethod.ReceiveBroadcast
                            ObjectToRead.ReadMethod.Save()
                    End Select
                End If
            Else
                ' Every property other than ReadMethod goes through the base reader's normal name
                ' and path lookup.
                MyBase.ReadPropertyFromJObject(prop, node)
            End If
        End Sub

#End Region

    End Class
    <ObjectAttributeProvider(GetType(IP2NetworkPolicyResourceJsonAttributeProvider))>
    Public Class IP2NetworkPolicyResourceBacnetJsonWriter
        Inherits IPResourceJsonWriter

#Region "Properties"

        ''' <summary>
        ''' The object written by the current instance.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2BacnetNetworkPolicyResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetNetworkPolicyResource)
            End Get
            Set(value As IP2BacnetNetworkPolicyResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetNetworkPolicyResource).IsAssignableFrom(objectType)

        End Function
        ''' <summary>
        ''' Writes the read method as one text built from ReadMethod and ConfirmedCov. All other
        ''' properties go through the base writer.
        ''' </summary>
        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            If prop Is ObjectToWrite.ReadMethod Then
                ' Because of this default, a ReadMethod outside the three handled values is
                ' written as an empty string.
                Dim value As String = String.Empty
                Select Case ObjectToWrite.ReadMethod.Value
                    Case BacnetIPNetworkValueReadMethod.Poll
                        value = "Poll"
                    Case BacnetIPNetworkValueReadMethod.SubscribeCOV
                        ' COV folds ConfirmedCov into the text: True gives "CovConfirmed" and
                        ' False gives "Cov". These are the same texts the reader accepts, so a
                        ' written value reads back to the same pair.
                        value = If(ObjectToWrite.ConfirmedCov.Value, "CovConfirmed", "Cov")
                    Case BacnetIPNetworkValueReadMethod.ReceiveBroadcast
                        value = "ReceiveBroadcast"
                End Select
                ' Joins the provider's path and name, "read" and "method", with a backslash as the
                ' path for JsonTools. The reader looks up the same element with a dot.
                JsonTools.WriteElementValueFromPath(node, $"{AttributeResolver.GetJsonPropertyPath(prop)}\{AttributeResolver.GetJsonPropertyName(prop)}", value)

            Else
                MyBase.WritePropertyToJObject(prop, node)

            End If

        End Sub
        ''' <summary>
        ''' The empty body keeps the base writer from emitting a description for network policies.
        ''' </summary>
        Protected Overrides Sub WriteDescriptionToJObject(node As JContainer)
            'No description field needed
        End Sub
#End Region
    End Class
    ''' <summary>
    ''' Reads a network policy's configuration by delegating its content to the Bacnet
    ''' network-policy reader.
    ''' </summary>
    Public Class IP2NetworkPolicyResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

#Region "Properties"

        ''' <summary>
        ''' The object read by the current instance.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetNetworkPolicyResource
            Get
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetNetworkPolicyResource)
            End Get
            Set(value As IP2BacnetNetworkPolicyResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetNetworkPolicyResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Reading the configuration consists of reading a single "ReadBacnet" request.
        ''' </summary>
        Protected Overrides Sub ReadConfigration(node As JToken)
            ReadBacnetConfiguration(node)
        End Sub
        Private Sub ReadBacnetConfiguration(node As JToken)
            ' The callback registers the Bacnet network-policy reader for the runtime type of
            ' ObjectToRead. The request's content is then parsed by that reader, including its
            ' read-method mapping.
            ReadRequestConfiguration(node,
                                       "ReadBacnet",
                                       Sub(readerResolver As ObjectReaderResolver)
                                           readerResolver.RegisterObjectReader(ObjectToRead.GetType(),
                                                                               GetType(IP2NetworkPolicyResourceBacnetJsonReader))

                                       End Sub,
                                      True
                                       )
        End Sub

#End Region

    End Class
    ''' <summary>
    ''' Packages a network policy for writing by delegating its content to the Bacnet network-policy
    ''' writer.
    ''' </summary>
    Public Class IP2NetworkPolicyResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter


#Region "Properties"

        ''' <summary>
        ''' The object written by the current instance.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2BacnetNetworkPolicyResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetNetworkPolicyResource)
            End Get
            Set(value As IP2BacnetNetworkPolicyResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetNetworkPolicyResource).IsAssignableFrom(objectType)

        End Function
        ''' <summary>
        ''' The package holds exactly one request, the Bacnet write.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As System.Collections.Generic.List(Of IP2ConfigurationRequest)
            Dim result = New List(Of IP2ConfigurationRequest)
            result.Add(GetBacnetWriteRequest())
            Return result
        End Function

#End Region

#Region "Methods"
        Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
            ' Counterpart of ReadBacnetConfiguration. The "WriteBacnet" request registers the
            ' Bacnet network-policy writer for the resource's runtime type, so its read-method
            ' text and hidden description apply.
            Return CreateConfigurationWriteRequest("WriteBacnet",
                                       Sub(writerResolver As ObjectWriterResolver)
                                           writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(),
                                                                               GetType(IP2NetworkPolicyResourceBacnetJsonWriter))

                                       End Sub
                                       )

        End Function
#End Region

    End Class
    ''' <summary>
    ''' Supplies the names and paths that both Bacnet network-policy serializers combine when
    ''' locating properties.
    ''' </summary>
    Public Class IP2NetworkPolicyResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider


#Region "Methods"

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2BacnetNetworkPolicyResource).IsAssignableFrom(objectType)

        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim resource = TryCast(container, IP2BacnetNetworkPolicyResource)
            If resource IsNot Nothing Then

                'Set attribute to all properties
                'Bacnet
                propertyAttributes.AddAttribute(resource.ObjectDescription, New JsonVisibleAttribute(False))
                ' ConfirmedCov has no JSON field of its own; its value travels inside the "method"
                ' text.
                propertyAttributes.AddAttribute(resource.ConfirmedCov, New JsonVisibleAttribute(False))

                'Json
                propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("key"))
                ' ObjectDescription is hidden and also given this name. The writer's empty
                ' WriteDescriptionToJObject likewise emits no description.
                propertyAttributes.AddAttribute(resource.ObjectDescription, New JsonPropertyNameAttribute("description"))
                propertyAttributes.AddAttribute(resource.ReadMethod, New JsonPropertyNameAttribute("method"))
                propertyAttributes.AddAttribute(resource.CovSubscriptionTime, New JsonPropertyNameAttribute("cov-subscription-time"))
                propertyAttributes.AddAttribute(resource.MaxReceiveTime, New JsonPropertyNameAttribute("max-receive-time"))
                propertyAttributes.AddAttribute(resource.PollInterval, New JsonPropertyNameAttribute("polling-interval"))
                propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonPropertyNameAttribute("min-send-time"))
                ' CovPeriod appears as "max-send-time", paired with CovMinSendTime as
                ' "min-send-time".
                propertyAttributes.AddAttribute(resource.CovPeriod, New JsonPropertyNameAttribute("max-send-time"))
                propertyAttributes.AddAttribute(resource.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))

                ' The paths group the settings. The read method, subscription time, maximum
                ' receive time and poll interval sit under "read". Minimum send time, maximum send
                ' time and COV increment sit under "write". The reader and writer join these with
                ' the names above, for example "read" with "method".
                propertyAttributes.AddAttribute(resource.ReadMethod, New JsonPropertyPathAttribute("read"))
                propertyAttributes.AddAttribute(resource.CovSubscriptionTime, New JsonPropertyPathAttribute("read"))
                propertyAttributes.AddAttribute(resource.MaxReceiveTime, New JsonPropertyPathAttribute("read"))
                propertyAttributes.AddAttribute(resource.PollInterval, New JsonPropertyPathAttribute("read"))
                propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonPropertyPathAttribute("write"))
                propertyAttributes.AddAttribute(resource.CovPeriod, New JsonPropertyPathAttribute("write"))
                propertyAttributes.AddAttribute(resource.CovIncrement, New JsonPropertyPathAttribute("write"))
            End If

        End Sub

#End Region

    End Class

End Namespace
