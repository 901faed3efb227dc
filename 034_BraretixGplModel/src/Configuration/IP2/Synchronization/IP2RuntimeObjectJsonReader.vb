' Maps IP2 configuration objects to and from JSON for synchronization. Attribute providers decide
' which properties are hidden or renamed, and reader and writer classes convert runtime objects,
' SmartVue modules and SmartVue BACnet objects. The Gfx readers and writers sit one level up: they
' split a resource into named requests and, for each request, register the concrete reader or
' writer class for the object's runtime type, so that request's JSON is handled only by that
' class. Readers and writers are tied to their provider through the ObjectAttributeProvider
' attribute, and for SmartVue objects a context string selects which extra attribute set applies.
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Supplies JSON attributes for any IP2RuntimeObject or subtype. It hides Name and Identifier
    ''' and exposes Path under the lowercase key "path".
    ''' </summary>
    Public Class IP2RuntimeObjectJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As System.Type) As Boolean
            Return GetType(IP2RuntimeObject).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base provider runs first, so the component-level attributes are in the dictionary
        ''' before these type-specific ones are added. A container that is not an IP2RuntimeObject
        ''' gets only the base attributes.
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim rtObject As IP2RuntimeObject = TryCast(container, IP2RuntimeObject)
            If rtObject IsNot Nothing Then
                propertyAttributes.AddAttribute(rtObject.Name, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(rtObject.Identifier, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(rtObject.Path, New JsonPropertyNameAttribute("path"))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Uses IP2RuntimeObjectJsonAttributeProvider, so Name and Identifier are left out of the
    ''' generic property pass. The identifier instead reaches the JSON through the virtual "key"
    ''' written below.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2RuntimeObjectJsonAttributeProvider))>
    Public Class IP2RuntimeObjectJsonWriter
        Inherits ComponentJsonWriter

        ''' <summary>
        ''' Narrows the base ObjectToWrite to IP2RuntimeObject. CType throws if the base holds an
        ''' object of an incompatible type, so CanWrite must have accepted the object's type first.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2RuntimeObject
            Get
                Return CType(MyBase.ObjectToWrite, IP2RuntimeObject)
            End Get
            Set(value As IP2RuntimeObject)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(IP2RuntimeObject).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Base virtual properties are written first, then "key" is added at the root. Because
        ''' Identifier itself is hidden by the provider, its Value.Id as a string is the only form
        ''' in which the identifier appears in the output.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            'Write key
            JsonTools.WriteElementValueFromPath(rootNode, "key", ObjectToWrite.Identifier.Value.Id.ToString())
        End Sub

    End Class

#Region "SMARTVUE"

    ''' <summary>
    ''' Reads the graphical configuration of a SmartVue module resource. It has a single request
    ''' named "Read", whose content is handed to IP2SmartVueModuleResourceJsonReader.
    ''' </summary>
    Public Class IP2SmartVueModuleResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        Public Shadows Property ObjectToRead As IP2SmartVueModuleResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As IP2SmartVueModuleResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(IP2SmartVueModuleResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Overrides the base hook, which keeps its name as spelled, so the module configuration is
        ''' read through one request only.
        ''' </summary>
        Protected Overrides Sub ReadConfigration(node As JToken)
            ReadSmartVueModuleConfiguration(node)
        End Sub

        ''' <summary>
        ''' The lambda registers IP2SmartVueModuleResourceJsonReader against the exact runtime type
        ''' of ObjectToRead. A subtype instance is therefore read with this reader too, because the
        ''' registration key is the instance's own type and not the declared one.
        ''' </summary>
        Private Sub ReadSmartVueModuleConfiguration(node As JToken)
            ReadRequestConfiguration(node, "Read", Sub(readerResolver As ObjectReaderResolver)
                                                       readerResolver.RegisterObjectReader(ObjectToRead.[GetType], GetType(IP2SmartVueModuleResourceJsonReader))
                                                   End Sub, True)
        End Sub

    End Class

    ''' <summary>
    ''' Writer counterpart of the Gfx reader above. It packages one "Write" request for the module
    ''' itself, followed by one request for each binding.
    ''' </summary>
    Public Class IP2SmartVueModuleResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        Public Shadows Property ObjectToWrite As IP2SmartVueModuleResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As IP2SmartVueModuleResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2SmartVueModuleResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The module request is always first in the list, and binding requests follow in the order
        ''' BindingManager.GetBindings returns them.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Dim requests As New List(Of IP2ConfigurationRequest) From {GetSmartVueWriteRequest()}
            requests.AddRange(GetBindingWriteRequests())
            Return requests
        End Function

        Private Function GetSmartVueWriteRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("Write", Sub(writerResolver As ObjectWriterResolver)
                                                                writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2SmartVueModuleResourceJsonWriter))
                                                            End Sub)
        End Function

        ''' <summary>
        ''' Binding requests are created only when TryRefreshBindings reports success. When it
        ''' returns False, the result is an empty list and only the module "Write" request is
        ''' packaged. Every binding uses the same request name,
        ''' "WriteBacnetSmartVueRegisterBinding", and passes Nothing as its resolver callback.
        ''' </summary>
        Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)
            Dim requests As New List(Of IP2ConfigurationRequest)
            If ObjectToWrite.TryRefreshBindings() Then
                For Each binding As Binding In ObjectToWrite.BindingManager.GetBindings()
                    requests.Add(CreateConfigurationWriteRequest("WriteBacnetSmartVueRegisterBinding", binding, Nothing))
                Next
            End If
            Return requests
        End Function
    End Class

    ''' <summary>
    ''' Attributes for SmartVue module resources, layered on the IP resource provider. It hides
    ''' BindingsXml and ReportableType and gives the name, description, MAC address and model type
    ''' the hyphenated JSON keys the module requests use.
    ''' </summary>
    Public Class IP2SmartVueModuleResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2SmartVueModuleResource).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim smartVueResource As IP2SmartVueModuleResource = TryCast(container, IP2SmartVueModuleResource)
            If smartVueResource IsNot Nothing Then
                propertyAttributes.AddAttribute(smartVueResource.BindingsXml, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(smartVueResource.ReportableType, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(smartVueResource.ObjectName, New JsonPropertyNameAttribute("name"))
                ' The cast to IP.IPResource makes the attribute target the ObjectDescription
                ' member as declared on that type, rather than whatever the concrete type exposes
                ' under the same name.
                propertyAttributes.AddAttribute(CType(smartVueResource, IP.IPResource).ObjectDescription, New JsonPropertyNameAttribute("description"))
                propertyAttributes.AddAttribute(smartVueResource.MacAddress, New JsonPropertyNameAttribute("mac-address"))
                propertyAttributes.AddAttribute(smartVueResource.ModelType, New JsonPropertyNameAttribute("module-type"))
            End If
        End Sub
    End Class

    'JSON to OBJECT
    <ObjectAttributeProvider(GetType(IP2SmartVueModuleResourceJsonAttributeProvider))>
    Public Class IP2SmartVueModuleResourceJsonReader
        Inherits IPResourceJsonReader

        ''' <summary>
        ''' Reader used inside the module "Read" request. It narrows ObjectToRead to
        ''' IP2SmartVueModuleResource, which the ModelType handling below depends on.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2SmartVueModuleResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As IP2SmartVueModuleResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2SmartVueModuleResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' ModelType is intercepted and parsed as an enum by name. The early Return prevents the
        ''' base reader from also processing it, and every other property goes to the base
        ''' implementation.
        ''' </summary>
        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
            If prop Is ObjectToRead.ModelType Then
                ReadModelTypeFromJObject(node)
                Return
            End If
            MyBase.ReadPropertyFromJObject(prop, node)
        End Sub

        ''' <summary>
        ''' The key comes from the attribute resolver, so with the provider above it is
        ''' "module-type". A missing key leaves ModelType unchanged. A present value such as "X"
        ''' that Enum.TryParse cannot match, case-sensitively, to a SmartVueModelType member raises
        ''' JSonReadException naming the node and key.
        ''' </summary>
        Private Sub ReadModelTypeFromJObject(node As JContainer)
            Dim modelKey As String = AttributeResolver.GetJsonPropertyName(ObjectToRead.ModelType)
            Dim typeName As String = Nothing
            If JsonTools.ReadIfAvailable(node, modelKey, typeName) Then
                Dim modelType As SmartVueModelType
                If Not [Enum].TryParse(typeName, modelType) Then
                    Throw New JSonReadException(node, modelKey, $"{typeName} is not a valid {GetType(SmartVueModelType).Name} enum member")
                End If
                ObjectToRead.ModelType.FastSetValue(modelType)
            End If
        End Sub
    End Class

    'OBJECT to json
    <ObjectAttributeProvider(GetType(IP2SmartVueModuleResourceJsonAttributeProvider))>
    Public Class IP2SmartVueModuleResourceJsonWriter
        Inherits IPResourceJsonWriter

        ''' <summary>
        ''' Writer used inside the module "Write" request, symmetric with the reader: ModelType goes
        ''' out as an enum member name, and a one-based "key" is added.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2SmartVueModuleResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As IP2SmartVueModuleResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(IP2SmartVueModuleResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' ModelType is written by name instead of through the base property writer, so the reader
        ''' above can parse it back with Enum.TryParse.
        ''' </summary>
        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            If prop Is ObjectToWrite.ModelType Then
                WriteModelTypeToJObject(node)
            Else
                MyBase.WritePropertyToJObject(prop, node)
            End If
        End Sub

        Private Sub WriteModelTypeToJObject(node As JContainer)
            Dim modelKey As String = AttributeResolver.GetJsonPropertyName(ObjectToWrite.ModelType)
            ' Value is cast to SmartVueModelType before ToString, which yields the member name
            ' rather than the underlying number.
            Dim typeName As String = CType(ObjectToWrite.ModelType.Value, SmartVueModelType).ToString()
            JsonTools.WriteElementValueFromPath(node, modelKey, typeName)
        End Sub

        ''' <summary>
        ''' The key is the resource's usage index plus one, so the resource at Index 0 is written
        ''' with key "1". It is written after the base virtual properties.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            'Write key
            JsonTools.WriteElementValueFromPath(rootNode, "key", (CType(ObjectToWrite, ResourceUsageInfo).Index + 1).ToString())
        End Sub
    End Class

#End Region

#Region "Smart Vue Object"


    ''' <summary>
    ''' Reads the graphical configuration of a SmartVue BACnet object. Two requests are read in
    ''' order, "ReadSmartVueInput" and then "ReadBacnet", and each has its own reader class
    ''' registered for the object's runtime type.
    ''' </summary>
    Public Class IP2SmartVueObjectResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        Public Shadows Property ObjectToRead As IP2SmartVueBacnetObjectResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As IP2SmartVueBacnetObjectResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(IP2SmartVueBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The SmartVue input request is read before the BACnet request, so the format derived from
        ''' the unit during the input read already exists when the BACnet reader runs.
        ''' </summary>
        Protected Overrides Sub ReadConfigration(node As JToken)
            ReadSmartVueObjectConfiguration(node)
            ReadBacnetConfiguration(node)
        End Sub

        ''' <summary>
        ''' Unlike the BACnet request, this one passes a fresh JsonAttributeResolver, so the input
        ''' request resolves attributes with its own resolver instance.
        ''' </summary>
        Private Sub ReadSmartVueObjectConfiguration(node As JToken)
            ReadRequestConfiguration(node, "ReadSmartVueInput", Sub(readerResolver As ObjectReaderResolver)
                                                                    readerResolver.RegisterObjectReader(ObjectToRead.[GetType], GetType(IP2SmartVueObjectResourceSmartVueInputJsonReader))
                                                                End Sub, True, New JsonAttributeResolver)
        End Sub

        Private Sub ReadBacnetConfiguration(node As JToken)
            ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver As ObjectReaderResolver)
                                                             readerResolver.RegisterObjectReader(ObjectToRead.[GetType], GetType(IP2SmartVueObjectResourceBacnetJsonReader))
                                                         End Sub, True)
        End Sub
    End Class

    ''' <summary>
    ''' Writes a SmartVue BACnet object as five requests: the SmartVue object, the SmartVue input,
    ''' the BACnet object, and two fixed binding requests.
    ''' </summary>
    Public Class IP2SmartVueObjectResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        Public Shadows Property ObjectToWrite As IP2SmartVueBacnetObjectResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As IP2SmartVueBacnetObjectResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(IP2SmartVueBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The collection initializer fixes the order: SmartVue, SmartVue input, BACnet, then the
        ''' two bindings. The binding requests are always appended last.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Dim requests = New List(Of IP2ConfigurationRequest) From {GetSmartVueWriteRequest(), GetSmartVueObjectWriteRequest(), GetBacnetWriteRequest()}
            requests.AddRange(GetBindingWriteRequests())
            Return requests
        End Function

        ''' <summary>
        ''' Only this request is also registered on GfxPackager as transient. It uses the
        ''' IP2SmartVueObjectResourceSmartVueJsonWriter class, unlike the input and BACnet requests.
        ''' </summary>
        Private Function GetSmartVueWriteRequest() As IP2ConfigurationRequest
            Dim req As IP2ConfigurationRequest = CreateConfigurationWriteRequest("WriteSmartVue", Sub(writerResolver As ObjectWriterResolver)
                                                                                                      writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2SmartVueObjectResourceSmartVueJsonWriter))
                                                                                                  End Sub)
            Me.GfxPackager.RegisterTransientRequest(req)
            Return req
        End Function

        ''' <summary>
        ''' As on the read side, the input request is given its own new JsonAttributeResolver.
        ''' </summary>
        Private Function GetSmartVueObjectWriteRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("WriteSmartVueInput", Sub(writerResolver As ObjectWriterResolver)
                                                                              writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2SmartVueObjectResourceSmartVueInputJsonWriter))
                                                                          End Sub, New JsonAttributeResolver())
        End Function

        Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("WriteBacnet", Sub(writerResolver As ObjectWriterResolver)
                                                                      writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2SmartVueObjectResourceBacnetJsonWriter))
                                                                  End Sub)
        End Function

        ''' <summary>
        ''' Unlike the module writer, bindings are not refreshed here. The two bindings are looked
        ''' up by the fixed names "BacnetSmartVueInput" and "BacnetSmartVueInputReliability", and a
        ''' request is added for each one, so the list always holds exactly two entries.
        ''' </summary>
        Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)
            Dim requests As New List(Of IP2ConfigurationRequest)
            Dim smarVueInputBinding As Binding = ObjectToWrite.BindingManager.GetBinding("BacnetSmartVueInput")
            requests.Add(CreateConfigurationWriteRequest("WriteBacnetSmartVueInputBinding", smarVueInputBinding, Nothing))

            Dim smarVueInputReliabilityBinding As Binding = ObjectToWrite.BindingManager.GetBinding("BacnetSmartVueInputReliability")
            requests.Add(CreateConfigurationWriteRequest("WriteBacnetSmartVueInputReliabilityBinding", smarVueInputReliabilityBinding, Nothing))
            Return requests
        End Function

    End Class

    ''' <summary>
    ''' Attribute provider for SmartVue BACnet objects whose result depends on a context string. A
    ''' common set is applied in every case, then the "SmartVueInput" or "Bacnet" context adds its
    ''' own attributes. The readers and writers below name that context in their
    ''' ObjectAttributeProvider attribute; the literal "Bacnet" used there equals BacnetContext.
    ''' </summary>
    Public Class IP2SmartVueObjectResourceJsonAttributeProvider
        Inherits IP2ObjectResourceJsonAttributeProvider

        Public Const SmartVueInputContext As String = "SmartVueInput"
        Public Const BacnetContext As String = "Bacnet"

        Private _ProviderContext As String
        Public ReadOnly Property ProviderContext As String
            Get
                Return _ProviderContext
            End Get
        End Property

        ''' <summary>
        ''' The parameterless form uses an empty context, which matches neither case in the Select,
        ''' so only the common attributes apply.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(providerContext As String)
            _ProviderContext = providerContext
        End Sub

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2SmartVueBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Base attributes first, then the common set, then the context set. ObjectUnit is both
        ''' made visible and renamed to "units", while InputType, BroadcastMode, the COV properties
        ''' and AlarmProperty get hyphenated or short names that the context sets later show or
        ''' hide.
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim smartVueObject As IP2SmartVueBacnetObjectResource = TryCast(container, IP2SmartVueBacnetObjectResource)
            If smartVueObject IsNot Nothing Then
                propertyAttributes.AddAttribute(smartVueObject.ObjectName, New JsonVisibleAttribute(True))
                propertyAttributes.AddAttribute(smartVueObject.ObjectUnit, New JsonVisibleAttribute(True))
                propertyAttributes.AddAttribute(smartVueObject.DefaultValue, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(smartVueObject.ReportablePresentValue, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(smartVueObject.ReportableFormat, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(smartVueObject.ReportableTrendLogImage, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(smartVueObject.ReportableAlarmImage, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(smartVueObject.InputType, New JsonPropertyNameAttribute("input-type"))
                propertyAttributes.AddAttribute(smartVueObject.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
                propertyAttributes.AddAttribute(smartVueObject.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
                propertyAttributes.AddAttribute(smartVueObject.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))
                propertyAttributes.AddAttribute(smartVueObject.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))
                propertyAttributes.AddAttribute(smartVueObject.ObjectUnit, New JsonPropertyNameAttribute("units"))
                propertyAttributes.AddAttribute(smartVueObject.AlarmProperty, New JsonPropertyNameAttribute("alarm"))

                ' Any context other than the two constants, including the empty default, adds
                ' nothing further.
                Select Case ProviderContext
                    Case SmartVueInputContext
                        GetSmartVueInputPropertiesAttributes(smartVueObject, propertyAttributes)
                    Case BacnetContext
                        GetBacnetPropertiesAttributes(smartVueObject, propertyAttributes)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' In the SmartVue input context, all BACnet transport settings (input type, broadcast
        ''' mode, COV timing and increment, alarm) are hidden. ObjectName is named "name", which the
        ''' common set does not do.
        ''' </summary>
        Private Sub GetSmartVueInputPropertiesAttributes(resource As IP2SmartVueBacnetObjectResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            propertyAttributes.AddAttribute(resource.InputType, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
        End Sub

        ''' <summary>
        ''' In the BACnet context, InputType stays hidden, while broadcast mode, COV settings and
        ''' alarm are explicitly made visible. ObjectName is not renamed here.
        ''' </summary>
        Private Sub GetBacnetPropertiesAttributes(resource As IP2SmartVueBacnetObjectResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            propertyAttributes.AddAttribute(resource.InputType, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(True))
        End Sub
    End Class

    'JSON to OBJECT
    <ObjectAttributeProvider(GetType(IP2SmartVueObjectResourceJsonAttributeProvider), IP2SmartVueObjectResourceJsonAttributeProvider.SmartVueInputContext)>
    Public Class IP2SmartVueObjectResourceSmartVueInputJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        ''' <summary>
        ''' Reader for the "ReadSmartVueInput" request, bound to the SmartVueInput provider context.
        ''' It reads ObjectUnit only for analog inputs and derives the resource format from that
        ''' unit.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2SmartVueBacnetObjectResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As IP2SmartVueBacnetObjectResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2SmartVueBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base reader can veto any property first. After that, ObjectUnit is read only when
        ''' ObjectType is AnalogInput; for a binary input it is skipped, and every other property is
        ''' read.
        ''' </summary>
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldReadProperty(prop) Then
                Return False
            End If

            ' Ne pas lire le format ici parce qu'il doit être lu dans suivant le bon context
            Select Case True
                Case prop Is ObjectToRead.ObjectUnit
                    Return ObjectToRead.ObjectType = ObjectType.AnalogInput

                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' The format comes from the unit value instead of a JSON format field. For an AnalogInput,
        ''' ReadFormatFromObjectUnit receives ObjectUnit.Value, and other object types read no
        ''' format at all.
        ''' </summary>
        Protected Overrides Sub ReadFormatFromJContainer(rootNode As JContainer)
            Select Case ObjectToRead.ObjectType
                Case ObjectType.AnalogInput
                    ReadFormatFromObjectUnit(ObjectToRead.ObjectUnit.Value)
            End Select
        End Sub

        ''' <summary>
        ''' A resource with no format always gets one read. If a format exists, it is replaced only
        ''' for an AnalogInput whose current format is an EngineeringUnitsFormat. For example, an
        ''' AnalogInput with a different format kind, or any BinaryInput with a format, keeps its
        ''' existing format.
        ''' </summary>
        Protected Overrides Function ShouldReadFormat() As Boolean
            If CType(ObjectToRead, ResourceUsageInfo).ResourceFormat Is Nothing Then
                Return True
            Else
                Select Case ObjectToRead.ObjectType
                    Case ObjectType.AnalogInput
                        Return TypeOf CType(ObjectToRead, ResourceUsageInfo).ResourceFormat Is EngineeringUnitsFormat

                    Case Else
                        Return False
                End Select
            End If
        End Function

    End Class

    'JSON to OBJECT
    <ObjectAttributeProvider(GetType(IP2SmartVueObjectResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2SmartVueObjectResourceBacnetJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        ''' <summary>
        ''' Reader for the "ReadBacnet" request, bound to the "Bacnet" provider context.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2SmartVueBacnetObjectResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As IP2SmartVueBacnetObjectResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2SmartVueBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' ObjectName and ObjectUnit are never read in this context, even though the provider marks
        ''' them visible. CovIncrement is read only for an AnalogInput, and everything the base
        ''' accepts is read.
        ''' </summary>
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldReadProperty(prop) Then
                Return False
            End If

            Select Case True
                Case prop Is ObjectToRead.ObjectName
                    'Not configurable variable
                    Return False
                Case prop Is ObjectToRead.ObjectUnit
                    'Not configurable variable
                    Return False
                Case prop Is ObjectToRead.CovIncrement
                    Return ObjectToRead.ObjectType = ObjectType.AnalogInput

                Case Else
                    Return True
            End Select
        End Function
    End Class

    'OBJECT to json
    <ObjectAttributeProvider(GetType(IP2SmartVueObjectResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2SmartVueObjectResourceBacnetJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

        ''' <summary>
        ''' Writer for the "WriteBacnet" request, bound to the "Bacnet" provider context. It also
        ''' writes the binary state texts for binary inputs.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2SmartVueBacnetObjectResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As IP2SmartVueBacnetObjectResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2SmartVueBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' After the base check, ObjectUnit and CovIncrement are written only for an AnalogInput,
        ''' so a binary input's JSON omits both.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldWriteProperty(prop) Then
                Return False
            End If

            Select Case True
                Case prop Is ObjectToWrite.ObjectUnit
                    Return ObjectToWrite.ObjectType = ObjectType.AnalogInput
                Case prop Is ObjectToWrite.CovIncrement
                    Return ObjectToWrite.ObjectType = ObjectType.AnalogInput

                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Base virtual properties come first, then the state texts are added at the root.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            WriteTrueAndFalseTexts(rootNode)
        End Sub

        ''' <summary>
        ''' Only a BinaryInput gets texts. The states come from the resource format in the context
        ''' of its project; entry 0 is written as "inactive-text" and entry 1 as "active-text", so
        ''' the returned list must hold at least two entries or the indexing throws.
        ''' </summary>
        Private Sub WriteTrueAndFalseTexts(rootNode As JContainer)
            If ObjectToWrite.ObjectType = ObjectType.BinaryInput Then
                Dim state As List(Of String) = EnumStatesHelper.GetBinaryStatesFromFormat(CType(ObjectToWrite, ResourceUsageInfo).ResourceFormat, CType(ObjectToWrite, ResourceUsageInfo).Project)
                JsonTools.WriteElementValueFromPath(rootNode, "inactive-text", state(0))
                JsonTools.WriteElementValueFromPath(rootNode, "active-text", state(1))
            End If
        End Sub
    End Class

#End Region

End Namespace
