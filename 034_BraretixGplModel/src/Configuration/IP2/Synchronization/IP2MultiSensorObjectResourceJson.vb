' Connects multi-sensor resources to the Gfx configuration request pipeline and sets how their
' properties appear in JSON. For a multi-sensor BACnet object, the reader handles
' "ReadMultiSensorInput" and then "ReadBacnet". The writer packages "WriteMultiSensor",
' "WriteMultiSensorInput" and "WriteBacnet", followed by two binding requests. Each request
' registers its own reader or writer class for the object's runtime type, so the same resource is
' serialized differently for each request. The attribute provider adds common JSON names and
' visibility, then adjusts them by its context string; this is how the MultiSensorInput and Bacnet
' serializers see different property sets of one resource.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Configuration.IP2.Device.Common
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectWrite
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Json
Imports System.Configuration

Namespace Configuration.IP2.Synchronization
    Public Class IP2MultiSensorObjectResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        Public Overloads Property ObjectToRead As IP2MultiSensorBacnetObjectResource
            Set(value As IP2MultiSensorBacnetObjectResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return MyBase.ObjectToRead
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            ' Accepts IP2MultiSensorBacnetObjectResource and derived types, the same test used by
            ' the matching writer and the attribute provider.
            Return GetType(IP2MultiSensorBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Read the Multi-sensor multi-sensor variant MI, EI, FI, PI json configuration requests
        ''' and the bacnet an description configuration requests.
        ''' </summary>
        Protected Overrides Sub ReadConfigration(node As JToken)
            ' The multi-sensor input request is read before the BACnet request.
            ReadMultiSensorObjectConfiguration(node)
            ReadBacnetConfiguration(node)
        End Sub

        ''' <summary>
        ''' Read the Multi-sensor variant MI, EI, FI, PI json configuration requests.
        ''' </summary>
        Private Sub ReadMultiSensorObjectConfiguration(node As JToken)
            ' Only this request is given an extra New JsonAttributeResolver; the BACnet request
            ' uses the shorter call.
            ReadRequestConfiguration(node, "ReadMultiSensorInput", Sub(readerResolver As ObjectReaderResolver) readerResolver.RegisterObjectReader(ObjectToRead.GetType, GetType(IP2MultiSensorObjectResourceMultiSensorInputJsonReader)), True, New JsonAttributeResolver)
        End Sub

        ''' <summary>
        ''' Read the description and bacnet configuration requests.
        ''' </summary>
        Private Sub ReadBacnetConfiguration(node As JToken)
            ' Registers the BACnet reader for the runtime type, so the same object is read a
            ' second time with the Bacnet property set.
            ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver As ObjectReaderResolver) readerResolver.RegisterObjectReader(ObjectToRead.GetType, GetType(IP2MultiSensorObjectResourceBacnetJsonReader)), True)
        End Sub
    End Class

    Public Class IP2MultiSensorResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        Public Overloads Property ObjectToRead As IP2MultiSensorResource
            Set(value As IP2MultiSensorResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return MyBase.ObjectToRead
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2MultiSensorResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadConfigration(node As JToken)
            ' Read the MultiSensor
            ReadMultiSensorConfiguration(node)
        End Sub

        Private Sub ReadMultiSensorConfiguration(node As JToken)
            ' A plain multi-sensor resource has a single request, "Read", handled by
            ' IP2MultiSensorResourceJsonReader.
            ReadRequestConfiguration(node, "Read", Sub(readerResolver As ObjectReaderResolver) readerResolver.RegisterObjectReader(ObjectToRead.GetType, GetType(IP2MultiSensorResourceJsonReader)), True)
        End Sub
    End Class

    Public Class IP2MultiSensorObjectResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        Public Overloads Property ObjectToWrite As IP2MultiSensorBacnetObjectResource
            Set(value As IP2MultiSensorBacnetObjectResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return MyBase.ObjectToWrite
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2MultiSensorBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            ' List order is the order in which the requests are handed to the packager.
            Dim requests = New List(Of IP2ConfigurationRequest) From { ' Rule: Begin with WriteMultiSensor
                GetMultiSensorWriteRequest(), ' this should never be used, as the parent should handle that
                GetMultiSensorObjectWriteRequest(),
                GetBacnetWriteRequest()
            }
            ' Binding requests are appended after the three resource requests.
            requests.AddRange(GetBindingWriteRequests())
            Return requests
        End Function

        Private Function GetMultiSensorWriteRequest() As IP2ConfigurationRequest
            Dim req = CreateConfigurationWriteRequest("WriteMultiSensor", Sub(writerResolver As ObjectWriterResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2MultiSensorObjectResourceMultiSensorJsonWriter)))
            ' Only this request is registered with GfxPackager as transient before being returned;
            ' the other requests skip that call.
            GfxPackager.RegisterTransientRequest(req)
            Return req
        End Function

        Private Function GetMultiSensorObjectWriteRequest() As IP2ConfigurationRequest
            ' Like the matching read request, this one gets its own JsonAttributeResolver
            ' instance.
            Return CreateConfigurationWriteRequest("WriteMultiSensorInput", Sub(writerResolver As ObjectWriterResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2MultiSensorObjectResourceMultiSensorInputJsonWriter)), New JsonAttributeResolver)
        End Function

        Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("WriteBacnet", Sub(writerResolver As ObjectWriterResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2MultiSensorObjectResourceBacnetJsonWriter)))
        End Function

        Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)
            Dim requests = New List(Of IP2ConfigurationRequest)

            ' Bindings are fetched by name from the BindingManager, and the result is passed
            ' unchanged into the request.
            Dim binding = ObjectToWrite.BindingManager.GetBinding("BacnetMultiSensorInput")
            ' This overload takes a binding instead of a writer-registration callback, with
            ' Nothing for its last argument.
            requests.Add(MyBase.CreateConfigurationWriteRequest("WriteBacnetMultiSensorInputBinding", binding, Nothing))

            Dim bindingReliability = ObjectToWrite.BindingManager.GetBinding("BacnetMultiSensorInputReliability")
            ' The reliability binding follows the same pattern, so exactly two binding requests
            ' are returned.
            requests.Add(MyBase.CreateConfigurationWriteRequest("WriteBacnetMultiSensorInputReliabilityBinding", bindingReliability, Nothing))

            Return requests
        End Function
    End Class

    Public Class IP2MultiSensorResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        Public Overloads Property ObjectToWrite As IP2MultiSensorResource
            Set(value As IP2MultiSensorResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return MyBase.ObjectToWrite
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2MultiSensorResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            ' A plain multi-sensor resource produces one request, "Write", serialized by
            ' IP2MultiSensorResourceJsonWriter.
            Return New List(Of IP2ConfigurationRequest) From {
                GetMultiSensorWriteRequest()
            }
        End Function

        Private Function GetMultiSensorWriteRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("Write", Sub(writerResolver As ObjectWriterResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2MultiSensorResourceJsonWriter)))
        End Function
    End Class

    ''' <summary>
    ''' One provider class serves several serializers of multi-sensor BACnet objects, told apart by
    ''' the context given to the constructor.
    ''' </summary>
    Public Class IP2MultiSensorObjectResourceJsonAttributeProvider
        Inherits IP2ObjectResourceJsonAttributeProvider

        ''' <summary>
        ''' Provider context for <see cref="IP2MultiSensorBacnetObjectResource"/> involved in BACnet objects that represent MI, EI, FI and PI.
        ''' </summary>
        Public Const MultiSensorInputContext As String = "MultiSensorInput"

        ''' <summary>
        ''' Provider context for <see cref="IP2MultiSensorBacnetObjectResource"/> involved in configured BACnet objects.
        ''' </summary>
        Public Const BacnetContext As String = "Bacnet"

        ''' <summary>
        ''' The context for the provider.
        ''' </summary>
        Public ReadOnly Property ProviderContext As String

        Public Sub New()
            ' The parameterless constructor uses an empty context, which matches neither named
            ' context, so only the common attributes are added.
            Me.New(String.Empty)
        End Sub
        Public Sub New(context As String)
            ' ProviderContext is read-only, so the context stays fixed for the provider's
            ' lifetime.
            ProviderContext = context
        End Sub

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            ' Uses the same type test as the readers and writers above, so this provider applies
            ' to the resources they handle.
            Return GetType(IP2MultiSensorBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' Base attributes are gathered first, and the multi-sensor attributes below are added
            ' on top of them.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim mspResource = TryCast(container, IP2MultiSensorBacnetObjectResource)
            ' Containers of any other type keep only the base attributes.
            If mspResource IsNot Nothing Then
                ' When configuring 4 multisensor variants, the attributes to serialize are different than for reading (mostly in the name of backward compatibility on IM side)
                ' we handle this difference by hijacking the default AttributeProvider 
                ' when get/set multisensor variants AND handle bacnet separately 

                propertyAttributes.AddAttribute(mspResource.ObjectName, New JsonVisibleAttribute(True))
                ' ObjectUnit receives both this visibility attribute and the "units" name added
                ' further down.
                propertyAttributes.AddAttribute(mspResource.ObjectUnit, New JsonVisibleAttribute(True))
                propertyAttributes.AddAttribute(mspResource.InputType, New JsonPropertyNameAttribute("input-type"))
                propertyAttributes.AddAttribute(mspResource.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
                propertyAttributes.AddAttribute(mspResource.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
                ' CovPeriod is published as "cov-max-send-time".
                propertyAttributes.AddAttribute(mspResource.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))
                propertyAttributes.AddAttribute(mspResource.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))

                propertyAttributes.AddAttribute(mspResource.ObjectUnit, New JsonPropertyNameAttribute("units"))
                propertyAttributes.AddAttribute(mspResource.AlarmProperty, New JsonPropertyNameAttribute("alarm"))

                ' Context-specific attributes are added after the common ones; a context other
                ' than the two constants adds nothing more.
                Select Case ProviderContext
                    Case MultiSensorInputContext
                        ' Overrides the default configuration for reading; one way config (i.e. the properties are meaningless when reading)
                        GetMultiSensorInputPropertiesAttributes(mspResource, propertyAttributes)

                    Case BacnetContext
                        ' Print multisensor variants BACnet representations, that are handled by the bacnet reader/writers.
                        GetBacnetPropertiesAttributes(mspResource, propertyAttributes)

                End Select
            End If
        End Sub

        ''' <summary>
        ''' Updates the visibility of the individual properties of the multi sensor input
        ''' </summary>
        ''' <param name="resource">The multi-sensor variant MI</param>
        ''' <param name="propertyAttributes">The <see cref="ObjectProperty"/> keyed dictionary that holds the <see cref="Attribute"/> for each properties </param>
        Private Sub GetMultiSensorInputPropertiesAttributes(resource As IP2MultiSensorBacnetObjectResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' In the MultiSensorInput context, input type, broadcast mode, COV settings and alarm
            ' are hidden, leaving name and unit visible from the common set.
            propertyAttributes.AddAttribute(resource.InputType, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(False))

            ' ObjectName gets the JSON name "name" only in this context.
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
        End Sub

        ''' <summary>
        ''' Updates the visibility and the <see cref="JsonPropertyNameAttribute"/> for the multi-sensor variants
        ''' </summary>
        ''' <param name="resource">The multi-sensor variant MI</param>
        ''' <param name="propertyAttributes">The <see cref="ObjectProperty"/> keyed dictionary that holds the <see cref="Attribute"/> for each properties </param>
        Private Sub GetBacnetPropertiesAttributes(resource As IP2MultiSensorBacnetObjectResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' In the Bacnet context InputType stays hidden while broadcast mode, the COV settings
            ' and alarm are shown, the reverse of the MultiSensorInput context apart from
            ' InputType.
            propertyAttributes.AddAttribute(resource.InputType, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(True))

            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(True))
        End Sub
    End Class

End Namespace
