' Serializes IP2 generic extension resources, their points and control numeric variable resources
' to and from JSON, and maps each model property to its JSON name or hides it. The Gfx reader and
' writer classes each build one configuration request named "Read" or "Write". Their callback
' registers the plain JSON reader or writer below for the object's runtime type, so the request's
' resolver hands the object to that class. The plain readers and writers use the attribute
' providers attached through ObjectAttributeProvider for property names, visibility and enum maps.
' They also hand-code what attributes cannot express: translating ExtensionId to and from a
' module-type string through GenericExtensionManager, and virtual properties such as "key",
' "units" and "value-offset".
Imports Braretix.Network.Data.Common
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Components
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.Components
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq


Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' JSON reader for IP2Generic Extension resource.
    ''' </summary>
    Public Class IP2GenericExtensionResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader


        ''' <summary>
        ''' Gets or sets the IP2Generic extension resource to read.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2GenericExtensionResource
            Get
                ' CType fails with InvalidCastException when the base holds an object of an
                ' unrelated type; a Nothing base value comes back as Nothing.
                Return CType(MyBase.ObjectToRead, IP2GenericExtensionResource)
            End Get
            Set(value As IP2GenericExtensionResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <summary>
        ''' IsAssignableFrom accepts IP2GenericExtensionResource itself and any type derived from
        ''' it.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2GenericExtensionResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Read configuration for this resource consists of the single generic extension request
        ''' built below.
        ''' </summary>
        Protected Overrides Sub ReadConfigration(node As JToken)
            ReadGenericExtensionConfiguration(node)
        End Sub

        Private Sub ReadGenericExtensionConfiguration(node As JToken)
            ' The callback calls GetType on ObjectToRead, so ObjectToRead must be non-null when it
            ' runs. Registering the reader for the exact runtime type means that, within this
            ' request, IP2GenericExtensionResourceJsonReader handles the resource, including
            ' derived types.
            ReadRequestConfiguration(node, "Read", Sub(readerResolver)
                                                       readerResolver.RegisterObjectReader(ObjectToRead.[GetType](), GetType(IP2GenericExtensionResourceJsonReader))
                                                   End Sub,
                                     True)
        End Sub
    End Class

    ''' <summary>
    ''' JSON writer for IP2Generic Extension resource.
    ''' </summary>
    Public Class IP2GenericExtensionResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter


        ''' <summary>
        ''' Gets or sets the IP2Generic extension resource to write.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2GenericExtensionResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2GenericExtensionResource)
            End Get
            Set(value As IP2GenericExtensionResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2GenericExtensionResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The package holds exactly one request, so the resource is written as a single "Write"
        ''' configuration request.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Return New List(Of IP2ConfigurationRequest)() From {
                GetGenericExtensionWriteRequest()
            }
        End Function

        Private Function GetGenericExtensionWriteRequest() As IP2ConfigurationRequest
            ' This mirrors the reader side: inside the request,
            ' IP2GenericExtensionResourceJsonWriter is registered for ObjectToWrite's runtime
            ' type, which therefore must be set when the callback runs.
            Return CreateConfigurationWriteRequest("Write", Sub(writerResolver)
                                                                writerResolver.RegisterObjectWriter(ObjectToWrite.[GetType](), GetType(IP2GenericExtensionResourceJsonWriter))
                                                            End Sub)
        End Function
    End Class

    ''' <summary>
    ''' JSON writer for IP2 control numeric variable resource.
    ''' </summary>
    Public Class IP2ControlNumericVariableResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        ''' <summary>
        ''' Gets or sets the IP2 control numeric variable resource to write.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2ControlNumericVariableResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2ControlNumericVariableResource)
            End Get
            Set(value As IP2ControlNumericVariableResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            ' IsAssignableFrom also accepts subclasses of IP2ControlNumericVariableResource.
            Return GetType(IP2ControlNumericVariableResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' One request per resource, built by GetWriteRequest.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Return New List(Of IP2ConfigurationRequest)() From {
                GetWriteRequest()
            }
        End Function

        Private Function GetWriteRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("Write", Sub(writerResolver)
                                                                ' The registered writer carries
                                                                ' IP2ControlNumericVariableResourceJsonAttributeProvider
                                                                ' through its class attribute, so the names set
                                                                ' there apply to this request's output.
                                                                writerResolver.RegisterObjectWriter(ObjectToWrite.[GetType](), GetType(IP2ControlNumericVariableResourceJsonWriter))
                                                            End Sub)
        End Function
    End Class

    ''' <summary>
    ''' JSON attribute provider for <see cref="IP2ControlNumericVariableResource" />.
    ''' </summary>
    Public Class IP2ControlNumericVariableResourceJsonAttributeProvider
        Inherits AdvancedConfigurableResourceJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2ControlNumericVariableResource).IsAssignableFrom(objectType)
        End Function
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' The base attributes are added first, and the resource-specific ones below are
            ' layered on top of them.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim resource = TryCast(container, IP2ControlNumericVariableResource)
            If resource IsNot Nothing Then
                ' Value is kept out of the JSON entirely. The remaining properties get the short
                ' names "key", "description", "units" and "persist".
                propertyAttributes.AddAttribute(resource.Value, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("key"))
                propertyAttributes.AddAttribute(resource.ObjectDescription, New JsonPropertyNameAttribute("description"))
                propertyAttributes.AddAttribute(resource.ObjectUnit, New JsonPropertyNameAttribute("units"))
                propertyAttributes.AddAttribute(resource.Persist, New JsonPropertyNameAttribute("persist"))

                ' Requires resource.DevicePlatform to be set, because its default enum mapper
                ' supplies the platform-specific spelling of enum members.
                Dim mapper = resource.DevicePlatform.DefaultEnumMemberRepresentationMapper
                ' ObjectUnit receives a second attribute, besides its name, with the
                ' representation map for its enum value type. Unit members are then written in the
                ' platform's representation rather than as plain enum names.
                propertyAttributes.AddAttribute(resource.ObjectUnit, New JsonEnumMemberRepresentationMapAttribute(mapper.GetMap(resource.ObjectUnit.ValueType)))


            End If
        End Sub

    End Class
    ''' <summary>
    ''' JSON Writer for <see cref="IP2ControlNumericVariableResource" />.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2ControlNumericVariableResourceJsonAttributeProvider))>
    Public Class IP2ControlNumericVariableResourceJsonWriter
        Inherits AdvancedConfigurableResourceJsonWriter

        ''' <summary>
        ''' Shadows the base property with a typed view over the same underlying object, so setting
        ''' either one changes both.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2ControlNumericVariableResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2ControlNumericVariableResource)
            End Get
            Set(value As IP2ControlNumericVariableResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2ControlNumericVariableResource).IsAssignableFrom(objectType)
        End Function

    End Class
    ''' <summary>
    ''' Class representing a generic extension resource json reader.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2GenericExtensionResourceJsonAttributeProvider))>
    Public Class IP2GenericExtensionResourceJsonReader
        Inherits IPResourceJsonReader

        'Store indicator specifying whether the extension id property
        'has been read or not yet.
        Private m_ExtensionIdWasRead As Boolean = False

        ''' <summary>
        ''' Gets or sets the IP2 Generic extension resource to read.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2GenericExtensionResource
            Get
                Return CType(MyBase.ObjectToRead, IP2GenericExtensionResource)
            End Get
            Set(ByVal value As IP2GenericExtensionResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <summary>
        ''' Accepts IP2GenericExtensionResource and derived types.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2GenericExtensionResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base class can veto any property first. After that, ExtensionId is read at most once
        ''' per reader instance, because ReadPropertiesFromJObject reads it ahead of the base pass.
        ''' Points is never read by this reader, even though the attribute provider names it
        ''' "points".
        ''' </summary>
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            If MyBase.ShouldReadProperty(prop) = False Then
                Return False
            End If

            Select Case True
                Case prop Is ObjectToRead.ExtensionId
                    Return Not m_ExtensionIdWasRead

                Case prop Is ObjectToRead.Points
                    Return False

                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' ExtensionId is read explicitly before the base pass. The flag set in
        ''' ReadExtensionIdFromJObject then makes ShouldReadProperty skip it during that pass, so
        ''' the base loop does not read it a second time.
        ''' </summary>
        Protected Overrides Sub ReadPropertiesFromJObject(node As JContainer)
            ReadPropertyFromJObject(ObjectToRead.ExtensionId, node)
            MyBase.ReadPropertiesFromJObject(node)
        End Sub

        ''' <summary>
        ''' Only ExtensionId needs custom handling, because its JSON form is a module-type string
        ''' rather than the stored id.
        ''' </summary>
        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
            Select Case True
                Case prop Is ObjectToRead.ExtensionId
                    ReadExtensionIdFromJObject(node)

                Case Else
                    MyBase.ReadPropertyFromJObject(prop, node)
            End Select
        End Sub

        Private Sub ReadExtensionIdFromJObject(node As JContainer)
            ' The provider attached to this class names ExtensionId "configured-module-type", so
            ' the name is resolved through the attribute resolver instead of being hard-coded.
            Dim jsonPropertyName = AttributeResolver.GetJsonPropertyName(ObjectToRead.ExtensionId)
            Dim moduleTypeStr As String = String.Empty
            ' ReadIfAvailable returns False when the JSON property is missing. In that case
            ' ExtensionId keeps its current value.
            If [Shared].Json.JsonTools.ReadIfAvailable(Of String)(node, jsonPropertyName, moduleTypeStr) Then
                ' The lookup compares module types with an invariant, case-insensitive match, so a
                ' JSON value that differs only in letter case from a registered ModuleType still
                ' matches. When several entries match, the first one in GenericExtensions wins.
                Dim genericExtensionInfo As GenericExtensionInfo =
                    GenericExtensionManager.GenericExtensions.FirstOrDefault(
                        Function(e) String.Equals(e.ModuleType, moduleTypeStr, StringComparison.InvariantCultureIgnoreCase))
                ' An unrecognised module type raises no error and leaves ExtensionId unchanged.
                If genericExtensionInfo IsNot Nothing Then
                    ObjectToRead.ExtensionId.FastSetValue(genericExtensionInfo.ExtensionId)
                End If
            End If

            ' The flag is set whether or not a value was found, so the base pass never retries
            ' ExtensionId for this reader.
            m_ExtensionIdWasRead = True
        End Sub

    End Class

    ''' <summary>
    ''' Class representing a generic extension resource json writer.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2GenericExtensionResourceJsonAttributeProvider))>
    Public Class IP2GenericExtensionResourceJsonWriter
        Inherits IPResourceJsonWriter

        ''' <summary>
        ''' Gets or sets the extension resource to write.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2GenericExtensionResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2GenericExtensionResource)
            End Get
            Set(value As IP2GenericExtensionResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            ' Accepts IP2GenericExtensionResource and derived types.
            Return GetType(IP2GenericExtensionResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' ExtensionId is written as a module-type string. Every other property goes through the
        ''' base writer with the names and visibility from the attached provider.
        ''' </summary>
        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            Select Case True

                Case prop Is ObjectToWrite.ExtensionId
                    WriteExtensionIdToJObject(node)

                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select
        End Sub

        ''' <summary>
        ''' The base virtual properties are written first, then the computed "key" is added at the
        ''' root.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            WriteKeyToJObject(rootNode)
        End Sub

        Private Sub WriteKeyToJObject(node As JContainer)
            ' The key is one-based and written as a string, so a resource at Index 0 is written
            ' with key "1" and Index 4 with "5".
            Dim value As String = (ObjectToWrite.Index + 1).ToString()
            Dim jsonPropertyName = "key"
            [Shared].Json.JsonTools.WriteElementValueFromPath(node, jsonPropertyName, value)
        End Sub

        ''' <summary>
        ''' This reverses ReadExtensionIdFromJObject: the stored id is looked up to find its
        ''' ModuleType. When no registered extension has that id, an empty string is still written
        ''' under the property name instead of leaving the property out.
        ''' </summary>
        Private Sub WriteExtensionIdToJObject(ByVal node As JContainer)
            Dim value As String = String.Empty

            Dim jsonPropertyName = AttributeResolver.GetJsonPropertyName(ObjectToWrite.ExtensionId)
            Dim genericExtensionInfo As GenericExtensionInfo = GenericExtensionManager.GetGenericExtensionInfo(ObjectToWrite.ExtensionId.Value)
            If genericExtensionInfo IsNot Nothing Then
                value = genericExtensionInfo.ModuleType
            End If

            [Shared].Json.JsonTools.WriteElementValueFromPath(node, jsonPropertyName, value)
        End Sub

    End Class

    ''' <summary>
    ''' JSON attribute provider for <see cref="IP2GenericExtensionResource" />.
    ''' </summary>
    ''' <seealso cref="Braretix.Gpl.Model.Configuration.IP.IPResourceJsonAttributeProvider" />
    Public Class IP2GenericExtensionResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2GenericExtensionResource).IsAssignableFrom(objectType)
        End Function
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' The base IP resource attributes come first, so the hiding and renaming below are
            ' added on top of them.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim resource = TryCast(container, IP2GenericExtensionResource)
            If resource IsNot Nothing Then
                ' The cast binds the call to the ObjectDescription member that IPResource exposes,
                ' which matters if the derived type declares its own member with that name.
                propertyAttributes.AddAttribute(CType(resource, IPResource).ObjectDescription, New JsonVisibleAttribute(False))
                ' The reportable type and all five byte-ordering settings are hidden from the JSON
                ' for this resource type.
                propertyAttributes.AddAttribute(resource.ReportableType, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.Int16ByteOrdering, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.Int32ByteOrdering, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.Int64ByteOrdering, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.FloatByteOrdering, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.DoubleByteOrdering, New JsonVisibleAttribute(False))

                propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
                ' "configured-module-type" holds a module-type string, not the raw id. The custom
                ' reader and writer above do that conversion.
                propertyAttributes.AddAttribute(resource.ExtensionId, New JsonPropertyNameAttribute("configured-module-type"))
                propertyAttributes.AddAttribute(resource.MacAddress, New JsonPropertyNameAttribute("mac-address"))
                propertyAttributes.AddAttribute(resource.Points, New JsonPropertyNameAttribute("points"))
                ' Points gets both a name and a key-map collection representation. Only the writer
                ' side uses it, because the reader's ShouldReadProperty always returns False for
                ' Points.
                propertyAttributes.AddAttribute(resource.Points, New JsonCollectionRepresentationAttribute(JsonCollectionRepresentation.AsKeyMap))
            End If
        End Sub
    End Class
    ''' <summary>
    ''' JSON attribute provider for <see cref="IP2GenericExtensionPoint" />.
    ''' </summary>
    Public Class IP2GenericExtensionPointJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            ' Accepts IP2GenericExtensionPoint and derived types.
            Return GetType(IP2GenericExtensionPoint).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim resource = TryCast(container, IP2GenericExtensionPoint)
            If resource IsNot Nothing Then
                ' Name, Id, AddressType and RegisterType are hidden. The other point settings get
                ' kebab-case JSON names.
                propertyAttributes.AddAttribute(resource.Name, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.Id, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.AddressType, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.RegisterType, New JsonVisibleAttribute(False))

                propertyAttributes.AddAttribute(resource.Address, New JsonPropertyNameAttribute("address"))
                propertyAttributes.AddAttribute(resource.DataType, New JsonPropertyNameAttribute("data-type"))
                propertyAttributes.AddAttribute(resource.AccessType, New JsonPropertyNameAttribute("access-type"))
                propertyAttributes.AddAttribute(resource.DefaultValue, New JsonPropertyNameAttribute("default-value"))
                propertyAttributes.AddAttribute(resource.Offset, New JsonPropertyNameAttribute("offset"))
                propertyAttributes.AddAttribute(resource.Length, New JsonPropertyNameAttribute("length"))

                ' Enum maps for DataType and AccessType are added only when the point can find its
                ' owning extension resource. Otherwise these two keep whatever representation the
                ' base attributes give them.
                Dim genericExtensionResource As IP2GenericExtensionResource = resource.GetGenericExtensionResource()
                If genericExtensionResource IsNot Nothing Then
                    Dim mapper = genericExtensionResource.DevicePlatform.DefaultEnumMemberRepresentationMapper

                    propertyAttributes.AddAttribute(resource.DataType, New JsonEnumMemberRepresentationMapAttribute(mapper.GetMap(resource.DataType.ValueType)))
                    propertyAttributes.AddAttribute(resource.AccessType, New JsonEnumMemberRepresentationMapAttribute(mapper.GetMap(resource.AccessType.ValueType)))
                End If

            End If
        End Sub

    End Class
    ''' <summary>
    ''' JSON writer for <see cref="IP2GenericExtensionPoint" />.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2GenericExtensionPointJsonAttributeProvider))>
    Public Class IP2GenericExtensionPointJsonWriter
        Inherits ComponentJsonWriter

        ''' <summary>
        ''' Gets or sets the point resource to write.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2GenericExtensionPoint
            Get
                Return CType(MyBase.ObjectToWrite, IP2GenericExtensionPoint)
            End Get
            Set(ByVal value As IP2GenericExtensionPoint)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
            Return GetType(IP2GenericExtensionPoint).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base writer can veto a property first. Offset and Length appear in the output only
        ''' for Uint8Field and Uint16Field points. For example, a Float point omits both, while a
        ''' Uint16Field point writes "offset" and "length".
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(ByVal prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldWriteProperty(prop) Then
                Return False
            End If

            Select Case True
                Case prop Is ObjectToWrite.Offset
                    Return ObjectToWrite.DataType.Value = ModbusPointDataType.Uint8Field OrElse ObjectToWrite.DataType.Value = ModbusPointDataType.Uint16Field

                Case prop Is ObjectToWrite.Length
                    Return ObjectToWrite.DataType.Value = ModbusPointDataType.Uint8Field OrElse ObjectToWrite.DataType.Value = ModbusPointDataType.Uint16Field

                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' DefaultValue needs a custom writer so that its JSON type follows the point's data type.
        ''' Every other property uses the base writer.
        ''' </summary>
        Protected Overrides Sub WritePropertyToJObject(ByVal prop As ObjectProperty, ByVal node As JContainer)

            Select Case True
                Case prop Is ObjectToWrite.DefaultValue
                    WriteDefaultValueToJObject(node)

                Case Else
                    MyBase.WritePropertyToJObject(prop, node)

            End Select
        End Sub

        ''' <summary>
        ''' The JSON type of the default value depends on DataType. Bit becomes a boolean that is
        ''' True for any nonzero value (0 gives false, 3 gives true). Float and Double pass through
        ''' unchanged. Every other type goes through CInt, which rounds half to even (2.5 gives 2,
        ''' 3.5 gives 4) and throws OverflowException outside the Int32 range.
        ''' </summary>
        Private Sub WriteDefaultValueToJObject(ByVal node As JContainer)
            Dim value As Object = ObjectToWrite.DefaultValue.Value

            Dim jsonPropertyName = AttributeResolver.GetJsonPropertyName(ObjectToWrite.DefaultValue)

            Select Case ObjectToWrite.DataType.Value
                Case ModbusPointDataType.Bit
                    value = (ObjectToWrite.DefaultValue.Value <> 0)
                Case ModbusPointDataType.Float, ModbusPointDataType.Double
                    value = ObjectToWrite.DefaultValue.Value
                Case Else
                    value = CInt(ObjectToWrite.DefaultValue.Value)
            End Select

            [Shared].Json.JsonTools.WriteElementValueFromPath(node, jsonPropertyName, value)
        End Sub

        ''' <summary>
        ''' Adds three computed properties after the base ones, in this order: "key", "units" and
        ''' "value-offset". None of them is a stored property of the point.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(ByVal rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            WriteKeyToJObject(rootNode)
            WriteUnitsToJObject(rootNode)
            WriteEnumOffsetToJObject(rootNode)
        End Sub

        Private Sub WriteKeyToJObject(ByVal node As JContainer)
            ' The key comes from the point's own Key value, not from an index as in the extension
            ' resource writer.
            Dim value As String = ObjectToWrite.Key
            Dim jsonPropertyName = "key"
            [Shared].Json.JsonTools.WriteElementValueFromPath(node, jsonPropertyName, value)
        End Sub

        Private Sub WriteUnitsToJObject(ByVal node As JContainer)
            ' Starts from the unit enum's member name. That name is replaced below when a platform
            ' map is available.
            Dim value As String = ObjectToWrite.GetPointUnit().ToString()
            Dim jsonPropertyName = "units"

            ' The null-conditional chain yields Nothing when the point has no owning resource or
            ' that resource has no DevicePlatform. In that case the plain enum name is written.
            Dim map As [Shared].Tools.RepresentationMap = ObjectToWrite.GetGenericExtensionResource()?.DevicePlatform?.DefaultEnumMemberRepresentationMapper.GetMap(GetType(Network.Data.Units.EngineeringUnits))
            If (map IsNot Nothing) Then
                value = map.GetAlternateRepresentation(value)
            End If

            [Shared].Json.JsonTools.WriteElementValueFromPath(node, jsonPropertyName, value)
        End Sub

        Private Sub WriteEnumOffsetToJObject(ByVal node As JContainer)
            ' The offset is written as an integer under the fixed name "value-offset", taken from
            ' GetPointEnumOffset at the time of writing.
            Dim value As Integer = ObjectToWrite.GetPointEnumOffset()
            Dim jsonPropertyName = "value-offset"
            [Shared].Json.JsonTools.WriteElementValueFromPath(node, jsonPropertyName, value)
        End Sub
    End Class

End Namespace
